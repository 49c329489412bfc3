// Stand-in for the ITS web service (cert and production) that 005 calls: authenticates each call, keeps what PutFile
// sends per user and file code, answers GetFile with what is kept for that code, and answers SendRequest X12 with the
// 271 reply built from the 270 it is sent. Files travel in Base64; ErrorCode 0 is success.
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Linq;

namespace SoapStandIn
{
    public class ItsService : ISoapService
    {
        static readonly XNamespace Ns = "http://its.changehealthcare.evleza.com/";

        const int NotAuthenticated = 1, NoFile = 2, BadRequest = 3;

        readonly Dictionary<string, string> files = new Dictionary<string, string>();

        public ItsService(string path) { Path = path; }

        public string Path { get; }

        public XElement Invoke(string operation, XElement request, XElement header)
        {
            string Arg(string name) => (string)request.Element(Ns + name);
            string user = Arg("userID"), code = Arg("messageType"), payload = Arg("payload");
            int error = 0;
            string response;
            if (!GatewayPayerListService.IsKnown(user, Arg("password")))
            {
                error = NotAuthenticated;
                response = "Invalid user name or password";
            }
            else if (operation == "Authenticate")
                response = "User " + user + " authenticated";
            else if (operation == "PutFile")
            {
                try
                {
                    files[user + "/" + code] = Convert.ToBase64String(Convert.FromBase64String(payload ?? ""));
                    response = Encode("Received " + code + " file for " + user);
                }
                catch (FormatException)
                {
                    error = BadRequest;
                    response = "The file is not Base64";
                }
            }
            else if (operation == "GetFile")
            {
                if (!files.TryGetValue(user + "/" + code, out response))
                {
                    error = NoFile;
                    response = "No " + code + " file available";
                }
            }
            else if (operation == "SendRequest" && code == "X12")
            {
                try { response = Encode(GatewayEligibilityService.Reply271(Encoding.UTF8.GetString(Convert.FromBase64String(payload ?? "")))); }
                catch (Exception ex)
                {
                    error = BadRequest;
                    response = "The request is not a Base64 270: " + ex.Message;
                }
            }
            else
                throw new NotSupportedException("Unknown operation " + operation + " " + code);
            return new XElement(Ns + operation + "Response", new XElement(Ns + operation + "Result",
                new XElement(Ns + "ErrorCode", error), new XElement(Ns + "Response", response)));
        }

        static string Encode(string text) => Convert.ToBase64String(Encoding.UTF8.GetBytes(text));
    }
}
