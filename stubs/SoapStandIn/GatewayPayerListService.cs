// Stand-in for the clearing house's payer list web service that 004 calls (AUT, LISTPAYORS): checks the
// AuthSOAPHeader against the accounts it knows, answers Ping and returns its payer list as XML text.
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SoapStandIn
{
    public class GatewayPayerListService : ISoapService
    {
        internal static readonly XNamespace Ns = "http://services.gatewayedi.zennovan.com/";

        static readonly Dictionary<string, string> Accounts = new Dictionary<string, string> { { "practice", "secret" } };

        internal static readonly XElement Payers = new XElement("payers",
            Payer("Commercial", "BVHP1", "Blue Valley Health Plan", "2016-03-01"),
            Payer("Medicaid", "NWMCD", "Northwind Medicaid", "2016-05-12"),
            Payer("Medicare", "CTMCR", "Contoso Medicare Part B", "2015-11-20"));

        static XElement Payer(string type, string id, string name, string lastModified) =>
            new XElement("payer", new XAttribute("type", type), new XElement("payer-name", name),
                new XElement("payer-id", id), new XElement("last-modified-date", lastModified));

        public string Path => "/gatewayedi/payorservices/PayerList.asmx";

        public XElement Invoke(string operation, XElement request, XElement header)
        {
            Authenticate(header);
            switch (operation)
            {
                case "Ping":
                    return new XElement(Ns + "PingResponse", new XElement(Ns + "PingResult", "Pong"));
                case "GetXMLPayerList":
                    return new XElement(Ns + "GetXMLPayerListResponse", new XElement(Ns + "GetXMLPayerListResult", Payers.ToString()));
                default:
                    throw new NotSupportedException("Unknown operation " + operation);
            }
        }

        /// <summary>Throws unless the AuthSOAPHeader names a known user with the right password.</summary>
        internal static void Authenticate(XElement header)
        {
            XElement auth = header?.Element(Ns + "AuthSOAPHeader");
            if (!IsKnown((string)auth?.Element(Ns + "User"), (string)auth?.Element(Ns + "Password")))
                throw new UnauthorizedAccessException("Unauthorized: unknown user name or wrong password");
        }

        /// <summary>True for a user name and password of an account the stand-in knows (004's and 005's services).</summary>
        internal static bool IsKnown(string user, string password) =>
            user != null && Accounts.TryGetValue(user, out string known) && known == password;
    }
}
