// The program's settings: the URLs of the clearing house's web services (app.config holds the values).
namespace QUATEZO.NET.EMDEON.Properties
{
    using System.Configuration;

    internal sealed partial class Settings : ApplicationSettingsBase
    {
        private static Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [ApplicationScopedSetting]
        [SpecialSetting(SpecialSetting.WebServiceUrl)]
        [DefaultSettingValue("http://127.0.0.1:18041/gatewayedi/services/Eligibility.asmx")]
        public string EMDEON_zennovan_com_gatewayedi_services_Eligibility
        {
            get { return (string)this["EMDEON_zennovan_com_gatewayedi_services_Eligibility"]; }
        }

        [ApplicationScopedSetting]
        [SpecialSetting(SpecialSetting.WebServiceUrl)]
        [DefaultSettingValue("http://127.0.0.1:18041/gatewayedi/testservices/Eligibility.asmx")]
        public string EMDEON_zennovan_com_gatewayedi_testservices_Eligibility
        {
            get { return (string)this["EMDEON_zennovan_com_gatewayedi_testservices_Eligibility"]; }
        }

        [ApplicationScopedSetting]
        [SpecialSetting(SpecialSetting.WebServiceUrl)]
        [DefaultSettingValue("http://127.0.0.1:18041/gatewayedi/payorservices/PayerList.asmx")]
        public string EMDEON_zennovan_com_gatewayedi_payorservices_PayerList
        {
            get { return (string)this["EMDEON_zennovan_com_gatewayedi_payorservices_PayerList"]; }
        }
    }
}
