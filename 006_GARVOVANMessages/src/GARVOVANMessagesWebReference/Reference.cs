//------------------------------------------------------------------------------
// Web reference to the MessageUpdates SOAP service, in the form the .NET web
// reference generator gives (SoapHttpClientProtocol, document/literal, wrapped).
// The service URL comes from appSetting "GARVOVANMessages.MessageUpdates".
//------------------------------------------------------------------------------

namespace GARVOVANMessages.GARVOVANMessagesWebReference
{
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [DebuggerStepThrough()]
    [DesignerCategory("code")]
    [WebServiceBinding(Name = "MessageUpdatesSoap", Namespace = "http://tempuri.org/")]
    public partial class MessageUpdates : SoapHttpClientProtocol
    {
        /// <summary>
        /// Url is set only when the appSettings key exists. Without it the base class default stays
        /// and no address is configured, so the caller must set Url before any call.
        /// </summary>
        public MessageUpdates()
        {
            string urlSetting = System.Configuration.ConfigurationManager.AppSettings["GARVOVANMessages.MessageUpdates"];
            if ((urlSetting != null))
            {
                this.Url = urlSetting;
            }
        }

        /// <summary>
        /// The request object goes out as one element. Its null string fields are left out of the
        /// XML rather than sent empty, so the service sees them as absent.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetLatestMessage", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public MessageResponse GetLatestMessage(MessageRequest req)
        {
            object[] results = this.Invoke("GetLatestMessage", new object[] { req });
            return ((MessageResponse)(results[0]));
        }

        [SoapDocumentMethod("http://tempuri.org/GetMessageById", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public MessageResponse GetMessageById(MessageRequest req)
        {
            object[] results = this.Invoke("GetMessageById", new object[] { req });
            return ((MessageResponse)(results[0]));
        }

        /// <summary>
        /// The bool result is optional on the wire, so it comes back as two values: results[0] is
        /// the value and results[1] is whether the element was present. When the flag is false, the
        /// value is just the default false and carries no answer.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/ReadMessagebyId", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void ReadMessagebyId(MessageRequest req, out bool ReadMessagebyIdResult, [XmlIgnore()] out bool ReadMessagebyIdResultSpecified)
        {
            object[] results = this.Invoke("ReadMessagebyId", new object[] { req });
            ReadMessagebyIdResult = ((bool)(results[0]));
            ReadMessagebyIdResultSpecified = ((bool)(results[1]));
        }

        /// <summary>
        /// Same two-value pattern as ReadMessagebyId; check UnReadMessagebyIdResultSpecified before
        /// trusting the result.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/UnReadMessagebyId", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void UnReadMessagebyId(MessageRequest req, out bool UnReadMessagebyIdResult, [XmlIgnore()] out bool UnReadMessagebyIdResultSpecified)
        {
            object[] results = this.Invoke("UnReadMessagebyId", new object[] { req });
            UnReadMessagebyIdResult = ((bool)(results[0]));
            UnReadMessagebyIdResultSpecified = ((bool)(results[1]));
        }

        /// <summary>
        /// No result comes back, so a SOAP fault thrown by Invoke is the only sign of failure.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/UploadContent", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void UploadContent(MessageContentPublish content)
        {
            this.Invoke("UploadContent", new object[] { content });
        }
    }

    [XmlType(Namespace = "http://tempuri.org/")]
    public partial class MessageRequest
    {
        /// <summary>
        /// Each public field is written as a child element of the same name, in declaration order.
        /// Renaming or reordering fields changes the XML the service receives.
        /// </summary>
        public string Authentication;
        public string ClientCode;
        public string ClientName;
        public string Comments;
        public string Parameters;
        public string ID;
    }

    [XmlType(Namespace = "http://tempuri.org/")]
    public partial class MessageResponse
    {
        /// <summary>
        /// Any element missing from the reply leaves its field null, so check ID and Content before
        /// use.
        /// </summary>
        public string ID;
        public string MessageType;
        public string Comments;
        public string Content;
        public string ClientCode;
    }

    [XmlType(Namespace = "http://tempuri.org/")]
    public partial class MessageContentPublish
    {
        /// <summary>
        /// This type has its own element order, with Authentication last, unlike MessageRequest
        /// where it comes first.
        /// </summary>
        public string ClientCode;
        public string ID;
        public string Comments;
        public string ContentType;
        public string Content;
        public string Authentication;
    }
}
