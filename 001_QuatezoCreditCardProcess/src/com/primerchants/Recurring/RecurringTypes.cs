/*
 * Declares the data and event types of a SOAP client for a recurring-billing service. These are
 * response and profile classes that XmlSerializer fills from public fields, a status enum, and the
 * argument and delegate types of the asynchronous calls' Completed events. Each operation-specific
 * args class passes the call's result array, exception, cancelled flag and user state to
 * RecurringCompletedEventArgs. That base class keeps the array and exposes its first element
 * through the protected Result. The subclasses add no members, so outside code reaches only the
 * Error, Cancelled and UserState members inherited from AsyncCompletedEventArgs.
 */
namespace Quatezo.CreditCardProcess.com.primerchants.Recurring {
    using System;
    using System.ComponentModel;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public enum StatusCode {
        /// <summary>
        /// Same member names as the card service's StatusCode but a separate type bound to this
        /// service's XML namespace, so values move between the two only by converting through name
        /// or number.
        /// </summary>
        Settled, Authorized, Declined, Voided, Canceled, Qued, NotAuthorized
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public class RecurringResponse {
        /// <summary>
        /// A missing element leaves RecurringID at 0 and Notes null.
        /// </summary>
        public int RecurringID;
        public string Notes;
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public class GetRecurringIDResponse {
        public int RecurringID;
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public class RecurringProfile {
        /// <summary>
        /// Every profile field, the expiration date and status included, is a string, so the
        /// service's formats pass through unparsed.
        /// </summary>
        public string AccountNumber, NameOnAccount, ExpirationDate, ZipCode, BillingAddress, RefID, ProfileType, Status;
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public class CCSaleDebitResponse {
        /// <summary>
        /// Mirrors the card service's debit status without RefID, and uses this namespace's
        /// StatusCode.
        /// </summary>
        public string AuthCode, AVSCode, CVV2Code, Message;
        public StatusCode Status;
        public System.DateTime PostedDate, SettledDate;
        public int TransID;
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public class RecurringCheckStatus {
    }
    
    /// <summary>
    /// Holds the results of an asynchronous call for the Completed events below.
    /// </summary>
    public class RecurringCompletedEventArgs : AsyncCompletedEventArgs {
        
        /// <summary>
        /// The call's out values as received; only index 0 is read.
        /// </summary>
        private object[] results;
        
        /// <summary>
        /// Internal, so only code in this assembly creates these arguments.
        /// </summary>
        internal RecurringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        protected object Result {
            get {
                // Throws TargetInvocationException wrapping Error when the call failed, or
                // InvalidOperationException when it was cancelled, before any result is returned.
                this.RaiseExceptionIfNecessary();
                // The caller still has to cast this object to the operation's response type.
                return this.results[0];
            }
        }
    }
    
    // The Completed events of the asynchronous calls.
    public delegate void AddAutoOrManualRecurringCompletedEventHandler(object sender, AddAutoOrManualRecurringCompletedEventArgs e);
    /// <summary>
    /// Each delegate takes the args class with the same name prefix, so every Completed event has
    /// its own handler type.
    /// </summary>
    public delegate void AddRecurringWithShippingCompletedEventHandler(object sender, AddRecurringWithShippingCompletedEventArgs e);
    public delegate void EditAutoOrManualRecurringCompletedEventHandler(object sender, EditAutoOrManualRecurringCompletedEventArgs e);
    public delegate void EditRecurringWithShippingCompletedEventHandler(object sender, EditRecurringWithShippingCompletedEventArgs e);
    public delegate void GetRecurringProfileInfoCompletedEventHandler(object sender, GetRecurringProfileInfoCompletedEventArgs e);
    public delegate void GetRecurringIDByRefIDCompletedEventHandler(object sender, GetRecurringIDByRefIDCompletedEventArgs e);
    public delegate void ProcessCreditCardManualRecurringCompletedEventHandler(object sender, ProcessCreditCardManualRecurringCompletedEventArgs e);
    public delegate void ProcessPurchaseCardManualRecurringCompletedEventHandler(object sender, ProcessPurchaseCardManualRecurringCompletedEventArgs e);
    public delegate void ProcessPurchaseCardManualRecurringWithShippingCompletedEventHandler(object sender, ProcessPurchaseCardManualRecurringWithShippingCompletedEventArgs e);
    public delegate void ProcessACHManualRecurringCompletedEventHandler(object sender, ProcessACHManualRecurringCompletedEventArgs e);
    /// <summary>
    /// Each args subclass only forwards its four values to the base constructor; the classes differ
    /// from one another in type alone.
    /// </summary>
    public class AddAutoOrManualRecurringCompletedEventArgs : RecurringCompletedEventArgs { internal AddAutoOrManualRecurringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class AddRecurringWithShippingCompletedEventArgs : RecurringCompletedEventArgs { internal AddRecurringWithShippingCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class EditAutoOrManualRecurringCompletedEventArgs : RecurringCompletedEventArgs { internal EditAutoOrManualRecurringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class EditRecurringWithShippingCompletedEventArgs : RecurringCompletedEventArgs { internal EditRecurringWithShippingCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class GetRecurringProfileInfoCompletedEventArgs : RecurringCompletedEventArgs { internal GetRecurringProfileInfoCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class GetRecurringIDByRefIDCompletedEventArgs : RecurringCompletedEventArgs { internal GetRecurringIDByRefIDCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class ProcessCreditCardManualRecurringCompletedEventArgs : RecurringCompletedEventArgs { internal ProcessCreditCardManualRecurringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class ProcessPurchaseCardManualRecurringCompletedEventArgs : RecurringCompletedEventArgs { internal ProcessPurchaseCardManualRecurringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class ProcessPurchaseCardManualRecurringWithShippingCompletedEventArgs : RecurringCompletedEventArgs { internal ProcessPurchaseCardManualRecurringWithShippingCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
    public class ProcessACHManualRecurringCompletedEventArgs : RecurringCompletedEventArgs { internal ProcessACHManualRecurringCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(results, exception, cancelled, userState) { } }
}
