/*
 * Defines an exception type with no state of its own; each constructor passes its arguments
 * unchanged to the matching base Exception constructor.
 */
using System;
using System.Runtime.Serialization;

namespace Quatezo.CreditCardProcess
{
    [Serializable]
    public class InvalidRecordException : Exception
    {
        public InvalidRecordException()
            : base()
        { }

        public InvalidRecordException(String message)
            : base(message)
        { }

        public InvalidRecordException(String message, Exception inner)
            : base(message, inner)
        { }

        /// <summary>
        /// Runtime serialization calls this constructor when deserializing, and the base class
        /// restores the stored message and inner exception from info.
        /// </summary>
        protected InvalidRecordException(SerializationInfo info,
                StreamingContext context)
            : base(info, context)
        { }
    }
}
