// The program's settings: the URLs of the ITS web services, cert (test) and production (app.config holds the values).
namespace NeicItsClient.Properties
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
        [DefaultSettingValue("http://127.0.0.1:18041/its/cert/ITSWS.asmx")]
        public string NeicItsClient_evleza_com_changehealthcare_its_cert_ITSWS
        {
            get { return (string)this["NeicItsClient_evleza_com_changehealthcare_its_cert_ITSWS"]; }
        }

        [ApplicationScopedSetting]
        [SpecialSetting(SpecialSetting.WebServiceUrl)]
        [DefaultSettingValue("http://127.0.0.1:18041/its/ITSWS.asmx")]
        public string NeicItsClient_evleza_com_changehealthcare_its_ITSWS
        {
            get { return (string)this["NeicItsClient_evleza_com_changehealthcare_its_ITSWS"]; }
        }
    }
}
