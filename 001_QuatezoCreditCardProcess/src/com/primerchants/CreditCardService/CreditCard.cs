/*
 * Defines a SOAP client for a card-processing web service and the types its answers deserialize
 * into. CreditCard sends sale, void and credit requests synchronously through Invoke, each
 * carrying the merchant ID and registration key, and casts the first result to a status object.
 * The status classes are public-field types that XmlSerializer fills, and they share one
 * StatusCode enum. BankCardDebitStatus lives in the outer namespace but declares the same XML
 * namespace, so it binds the same way.
 */
namespace Quatezo.CreditCardProcess.com.primerchants.CreditCardService {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="CreditCardSoap", Namespace="http://webservices.primerchants.com/CreditCard.asmx")]
    public class CreditCard : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public CreditCard() {
            // The endpoint comes from application settings; assigning Url later overrides it for
            // this instance.
            this.Url = global::Quatezo.CreditCardProcess.Properties.Settings.Default.Quatezo_CreditCardProcess_com_primerchants_CreditCardService_CreditCard;
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/CreditCard.asmx/CreditCardSale", RequestNamespace="http://webservices.primerchants.com/CreditCard.asmx", ResponseNamespace="http://webservices.primerchants.com/CreditCard.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BankCardDebitStatus CreditCardSale(string MerchantID, string RegKey, decimal Amount, string CardNumber, string NameOnAccount, string CardExpirationDate, string RefID, string BillingAddress, string BillingZipCode, string Track1Data) {
            // Values go in the order of the method's parameters, whose names become the request
            // elements; a service fault surfaces from Invoke as a SoapException.
            object[] results = this.Invoke("CreditCardSale", new object[] {
                        MerchantID,
                        RegKey,
                        Amount,
                        CardNumber,
                        NameOnAccount,
                        CardExpirationDate,
                        RefID,
                        BillingAddress,
                        BillingZipCode,
                        Track1Data});
            // Invoke returns the response's out values as an array; index 0 is the operation's
            // return element.
            return ((BankCardDebitStatus)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/CreditCard.asmx/VoidCreditCardSale", RequestNamespace="http://webservices.primerchants.com/CreditCard.asmx", ResponseNamespace="http://webservices.primerchants.com/CreditCard.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BankCardDebitStatus VoidCreditCardSale(string MerchantID, string RegKey, string TransID) {
            // A void sends only a gateway transaction id, with no amount.
            object[] results = this.Invoke("VoidCreditCardSale", new object[] {
                        MerchantID,
                        RegKey,
                        TransID});
            return ((BankCardDebitStatus)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/CreditCard.asmx/CreditCardCredit", RequestNamespace="http://webservices.primerchants.com/CreditCard.asmx", ResponseNamespace="http://webservices.primerchants.com/CreditCard.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BankCardCreditStatus CreditCardCredit(string MerchantID, string RegKey, decimal Amount, string TransID, string RefID) {
            // A credit names a prior transaction by TransID and carries its own amount and
            // reference.
            object[] results = this.Invoke("CreditCardCredit", new object[] {
                        MerchantID,
                        RegKey,
                        Amount,
                        TransID,
                        RefID});
            return ((BankCardCreditStatus)(results[0]));
        }
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/CreditCard.asmx")]
    public enum StatusCode {
        /// <summary>
        /// Members map to XML text by name, so renaming one, spelling included, stops that status
        /// from deserializing.
        /// </summary>
        Settled, Authorized, Declined, Voided, Canceled, Qued, NotAuthorized
    }
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/CreditCard.asmx")]
    public class BankCardCreditStatus {
        /// <summary>
        /// XmlSerializer maps these public fields; an element missing from the response leaves its
        /// field at 0 or null.
        /// </summary>
        public int CreditID, TransID;
        public string Message;
        public StatusCode Status;
        /// <summary>
        /// Absent dates deserialize as DateTime.MinValue.
        /// </summary>
        public System.DateTime PostedDate, SettledDate;
        public string RefID;
    }
}

namespace Quatezo.CreditCardProcess {
    using Quatezo.CreditCardProcess.com.primerchants.CreditCardService;
    
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://webservices.primerchants.com/CreditCard.asmx")]
    public class BankCardDebitStatus {
        /// <summary>
        /// Same mapping as the credit status: missing strings stay null, TransID stays 0 and absent
        /// dates are DateTime.MinValue.
        /// </summary>
        public string AuthCode, AVSCode, CVV2Code, Message;
        public StatusCode Status;
        public System.DateTime PostedDate, SettledDate;
        public string RefID;
        public int TransID;
    }
}
