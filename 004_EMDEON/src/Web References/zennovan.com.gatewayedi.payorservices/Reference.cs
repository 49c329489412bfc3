// Client proxy for the clearing house's payer list web service, in the shape the wsdl tool generates.
// Its URL is the setting EMDEON_zennovan_com_gatewayedi_payorservices_PayerList (app.config).
namespace zennovan.com.gatewayedi.payorservices
{
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [WebServiceBinding(Name = "PayerListSoap", Namespace = "http://services.gatewayedi.zennovan.com/")]
    public partial class PayerList : SoapHttpClientProtocol
    {
        public AuthSOAPHeader AuthSOAPHeaderValue;

        public PayerList()
        {
            this.Url = global::QUATEZO.NET.EMDEON.Properties.Settings.Default.EMDEON_zennovan_com_gatewayedi_payorservices_PayerList;
        }

        [SoapHeader("AuthSOAPHeaderValue")]
        [SoapDocumentMethod("http://services.gatewayedi.zennovan.com/Ping", RequestNamespace = "http://services.gatewayedi.zennovan.com/", ResponseNamespace = "http://services.gatewayedi.zennovan.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string Ping()
        {
            object[] results = this.Invoke("Ping", new object[0]);
            return (string)results[0];
        }

        [SoapHeader("AuthSOAPHeaderValue")]
        [SoapDocumentMethod("http://services.gatewayedi.zennovan.com/GetXMLPayerList", RequestNamespace = "http://services.gatewayedi.zennovan.com/", ResponseNamespace = "http://services.gatewayedi.zennovan.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetXMLPayerList()
        {
            object[] results = this.Invoke("GetXMLPayerList", new object[0]);
            return (string)results[0];
        }
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    [XmlRoot(Namespace = "http://services.gatewayedi.zennovan.com/", IsNullable = false)]
    public partial class AuthSOAPHeader : SoapHeader
    {
        public string User;
        public string Password;
    }
}
