/*
 * Wraps one communication client for card requests. The constructor sets host, port and timeout
 * and initializes the client for a user, password and entity. Every request first logs on, unless
 * a logon has already succeeded. GetDataString hands back the raw answer, while GetDataArray
 * cleans the rows for the table builder.
 */
using System;
using System.Collections.Generic;
using MedicsCommunicationLibrary;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// The connection to the practice server's communication port for one user and entity; it logs on
    /// with the first request.
    /// </summary>
    public class PremierCommServer
    {
        private readonly MUMPSCommunication _communication;
        /// <summary>
        /// Set only after a successful logon, so a failed logon is tried again on the next request.
        /// </summary>
        private bool _loggedOn;

        public PremierCommServer(string server, string port, string user, string pw, string entity, int timeout)
        {
            // A port that is not a number becomes 0 here instead of throwing.
            _communication = new MUMPSCommunication(server, PremierCommDataManager.TryParseToInt(port), timeout);
            _communication.ClientInitialize(user, pw, entity);
        }

        internal string GetDataString(string request)
        {
            LogOn();
            return _communication.GetDataString(request);
        }

        /// <summary>
        /// The data of each "|OK||" row before the "|END|" row; an "ERROR:" row throws.
        /// </summary>
        internal List<string> GetDataArray(string request)
        {
            LogOn();
            List<string> rows = new List<string>();
            foreach (string row in _communication.GetDataArray(request))
            {
                if (row == "|END|")
                {
                    break;
                }
                // For example "|OK||Code\tName" becomes "Code\tName"; rows without the prefix are
                // kept whole.
                string data = row.StartsWith("|OK||") ? row.Substring(5) : row;
                if (data.StartsWith("ERROR"))
                {
                    // The check runs after the prefix is removed, so "|OK||ERROR" rows throw too,
                    // and the rows already read are dropped with the exception.
                    throw new InvalidOperationException(data);
                }
                rows.Add(data);
            }
            return rows;
        }

        private void LogOn()
        {
            if (!_loggedOn)
            {
                LogonStatusClass status = _communication.ServerLogon("CC", GetType().Assembly.GetName().Version,
                    MUMPSCommunication.VersionModeEnum.NoVersionCheck, false);
                if (!status.LogonSuccess)
                {
                    throw new InvalidOperationException(status.LogonMessage);
                }
                _loggedOn = true;
            }
        }
    }
}
