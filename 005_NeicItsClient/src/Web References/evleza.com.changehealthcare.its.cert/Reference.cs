// Client proxy for the ITS web service (cert, the test site), in the shape the wsdl tool generates.
// Its URL is the setting NeicItsClient_evleza_com_changehealthcare_its_cert_ITSWS (app.config).
namespace evleza.com.changehealthcare.its.cert
{
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [WebServiceBinding(Name = "ITSWSSoap", Namespace = "http://its.changehealthcare.evleza.com/")]
    public partial class ITSWS : SoapHttpClientProtocol
    {
        public ITSWS()
        {
            this.Url = global::NeicItsClient.Properties.Settings.Default.NeicItsClient_evleza_com_changehealthcare_its_cert_ITSWS;
        }

        [SoapDocumentMethod("http://its.changehealthcare.evleza.com/Authenticate", RequestNamespace = "http://its.changehealthcare.evleza.com/", ResponseNamespace = "http://its.changehealthcare.evleza.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ITSReturn Authenticate(string userID, string password)
        {
            object[] results = this.Invoke("Authenticate", new object[] { userID, password });
            return (ITSReturn)results[0];
        }

        [SoapDocumentMethod("http://its.changehealthcare.evleza.com/SendRequest", RequestNamespace = "http://its.changehealthcare.evleza.com/", ResponseNamespace = "http://its.changehealthcare.evleza.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ITSReturn SendRequest(string userID, string password, string messageType, string payload)
        {
            object[] results = this.Invoke("SendRequest", new object[] { userID, password, messageType, payload });
            return (ITSReturn)results[0];
        }

        [SoapDocumentMethod("http://its.changehealthcare.evleza.com/PutFile", RequestNamespace = "http://its.changehealthcare.evleza.com/", ResponseNamespace = "http://its.changehealthcare.evleza.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ITSReturn PutFile(string userID, string password, string messageType, string payload)
        {
            object[] results = this.Invoke("PutFile", new object[] { userID, password, messageType, payload });
            return (ITSReturn)results[0];
        }

        [SoapDocumentMethod("http://its.changehealthcare.evleza.com/GetFile", RequestNamespace = "http://its.changehealthcare.evleza.com/", ResponseNamespace = "http://its.changehealthcare.evleza.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public ITSReturn GetFile(string userID, string password, string messageType)
        {
            object[] results = this.Invoke("GetFile", new object[] { userID, password, messageType });
            return (ITSReturn)results[0];
        }
    }

    [XmlType(Namespace = "http://its.changehealthcare.evleza.com/")]
    public partial class ITSReturn
    {
        public int ErrorCode;
        public string Response;
    }
}
