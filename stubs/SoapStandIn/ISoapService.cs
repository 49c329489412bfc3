// Stand-in for the outside SOAP web services: one service of the stand-in program, found by the request URL's path.
using System.Xml.Linq;

namespace SoapStandIn
{
    public interface ISoapService
    {
        /// <summary>The URL path the service answers, e.g. "/eligibility/service.asmx" (compared case-insensitively).</summary>
        string Path { get; }

        /// <summary>Runs the operation on the body's request element (header: the SOAP Header element or null) and
        /// returns the operation's response element; an exception becomes a SOAP Fault.</summary>
        XElement Invoke(string operation, XElement request, XElement header);
    }
}
