// Stand-in for the clearing house's eligibility web services (test and production) that 004's X12 calls: checks the
// AuthSOAPHeader and answers a 270 inquiry for a payer on its payer list with a 271 built from that 270.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SoapStandIn
{
    public class GatewayEligibilityService : ISoapService
    {
        static readonly XNamespace Ns = GatewayPayerListService.Ns;

        public GatewayEligibilityService(string path) { Path = path; }

        public string Path { get; }

        public XElement Invoke(string operation, XElement request, XElement header)
        {
            if (operation != "DoInquiryByX12Data")
                throw new NotSupportedException("Unknown operation " + operation);
            GatewayPayerListService.Authenticate(header);
            XElement inquiry = request.Element(Ns + "inquiry");
            string payerId = (string)inquiry?.Element(Ns + "GediPayerID");
            string reply = "", error = null;
            if (!GatewayPayerListService.Payers.Elements("payer").Any(p => (string)p.Element("payer-id") == payerId))
                error = "Unknown payer id '" + payerId + "'";
            else
            {
                try { reply = Reply271((string)inquiry.Element(Ns + "X12Input") ?? ""); }
                catch (Exception ex) { error = "The X12 input is not a valid 270: " + ex.Message; }
            }
            return new XElement(Ns + "DoInquiryByX12DataResponse", new XElement(Ns + "DoInquiryByX12DataResult",
                new XElement(Ns + "SuccessCode", error == null ? "Success" : "Failure"),
                new XElement(Ns + "ResponseAsRawString", reply),
                new XElement(Ns + "ExtraProcessingInfo",
                    new XElement(Ns + "AllMessages", error == null ? null : new XElement(Ns + "string", error)))));
        }

        /// <summary>
        /// The 271 reply to a 270: sender and receiver swapped in ISA and GS, ST 271, BHT answering (11), the 270's
        /// hierarchy, names and dates kept, and each EQ inquiry answered with active coverage for its service type.
        /// </summary>
        internal static string Reply271(string x12)
        {
            x12 = x12.Trim();
            if (!x12.StartsWith("ISA") || x12.Length < 106)
                throw new FormatException("no ISA header");
            char separator = x12[3], terminator = x12[105];
            List<string[]> segments = x12.Split(terminator).Select(s => s.Trim()).Where(s => s.Length > 0)
                .Select(s => s.Split(separator)).ToList();
            if (!segments.Any(s => s[0] == "ST" && s[1] == "270"))
                throw new FormatException("no 270 transaction");
            var reply = new List<string[]>();
            int start = 0;
            foreach (string[] s in segments)
            {
                string[] r = (string[])s.Clone();
                switch (s[0])
                {
                    case "ISA": Swap(r, 5, 7); Swap(r, 6, 8); break;
                    case "GS": r[1] = "HB"; Swap(r, 2, 3); break;
                    case "ST": r[1] = "271"; start = reply.Count; break;
                    case "BHT": r[2] = "11"; break;
                    case "EQ": r = new[] { "EB", "1", "", s[1] }; break;
                    case "SE": r[1] = (reply.Count - start + 1).ToString(); break;
                }
                reply.Add(r);
            }
            return string.Concat(reply.Select(r => string.Join(separator.ToString(), r) + terminator));
        }

        static void Swap(string[] r, int a, int b)
        {
            string t = r[a];
            r[a] = r[b];
            r[b] = t;
        }
    }
}
