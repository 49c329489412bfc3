// Client proxy for the clearing house's test eligibility web service, in the shape the wsdl tool generates.
// Its URL is the setting EMDEON_zennovan_com_gatewayedi_testservices_Eligibility (app.config).
namespace zennovan.com.gatewayedi.testservices
{
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [WebServiceBinding(Name = "EligibilitySoap", Namespace = "http://services.gatewayedi.zennovan.com/")]
    public partial class Eligibility : SoapHttpClientProtocol
    {
        public AuthSOAPHeader AuthSOAPHeaderValue;

        public Eligibility()
        {
            this.Url = global::QUATEZO.NET.EMDEON.Properties.Settings.Default.EMDEON_zennovan_com_gatewayedi_testservices_Eligibility;
        }

        [SoapHeader("AuthSOAPHeaderValue")]
        [SoapDocumentMethod("http://services.gatewayedi.zennovan.com/DoInquiryByX12Data", RequestNamespace = "http://services.gatewayedi.zennovan.com/", ResponseNamespace = "http://services.gatewayedi.zennovan.com/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public WSX12EligibilityResponse DoInquiryByX12Data(WSX12EligibilityInquiry inquiry)
        {
            object[] results = this.Invoke("DoInquiryByX12Data", new object[] { inquiry });
            return (WSX12EligibilityResponse)results[0];
        }
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    [XmlRoot(Namespace = "http://services.gatewayedi.zennovan.com/", IsNullable = false)]
    public partial class AuthSOAPHeader : SoapHeader
    {
        public string User;
        public string Password;
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    public partial class WSX12EligibilityInquiry
    {
        public string GediPayerID;
        public string X12Input;
        public WSResponseDataType ResponseDataType;
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    public enum WSResponseDataType
    {
        RawPayerData,
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    public partial class WSX12EligibilityResponse
    {
        public SuccessCode SuccessCode;
        public string ResponseAsRawString;
        public WSExtraProcessingInfo ExtraProcessingInfo;
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    public enum SuccessCode
    {
        Success,
        Failure,
    }

    [XmlType(Namespace = "http://services.gatewayedi.zennovan.com/")]
    public partial class WSExtraProcessingInfo
    {
        public string[] AllMessages;
    }
}
