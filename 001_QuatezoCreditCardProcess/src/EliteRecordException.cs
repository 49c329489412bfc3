/*
 * Exception type the credit card applications throw when saving, posting, voiding or refunding a
 * transaction fails, carrying the backend message and sometimes the original exception.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace Quatezo.CreditCardProcess
{
    [Serializable()]
    public class EliteRecordException: Exception
    {
        public EliteRecordException() : base() { }
        public EliteRecordException(string message) : base(message) { }
        public EliteRecordException(string message, Exception inner) : base(message, inner) { }
        /// <summary>
        /// Serialization constructor that goes with the Serializable attribute, letting the
        /// exception be rebuilt from serialized data.
        /// </summary>
        protected EliteRecordException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }
}
