using System;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// The connection to the practice server's communication port for one user and entity.
    /// </summary>
    public class PremierCommServer
    {
        public PremierCommServer(string server, string port, string user, string pw, string entity, int timeout)
        {
        }

        // Waits on 016's MUMPSCommunication.
        internal string GetDataString(string request)
        {
            throw new NotSupportedException("PremierCommServer: " + request);
        }

        internal string[] GetDataArray(string request)
        {
            throw new NotSupportedException("PremierCommServer: " + request);
        }
    }
}
