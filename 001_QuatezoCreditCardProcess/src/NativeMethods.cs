/*
 * Declares platform-invoke entry points into one native library: connecting to and disconnecting
 * from a server for an entity, then queueing, posting, voiding and refunding card transactions.
 * Methods with a StringBuilder let the native side write a message into it, so its capacity must
 * cover whatever the native code writes.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace Quatezo.MedicsElite
{
    /// <summary>
    /// Entry points of the native Medics Elite library used in integrated mode. Dates are yyyyMMdd;
    /// messages come back in a 1024 character buffer.
    /// </summary>
    internal static class NativeMethods
    {
        private const string EliteLibrary = "MedicsElite.dll";

        /// <summary>
        /// The bool return marshals as a four-byte Win32 BOOL by default, so any nonzero value
        /// reads as true.
        /// </summary>
        [DllImport(EliteLibrary)]
        internal static extern bool ConnectEliteServer(string server, string user, string nsp, int entity);

        [DllImport(EliteLibrary)]
        internal static extern void DisconnectEliteServer();

        [DllImport(EliteLibrary)]
        internal static extern int SaveCCTransactionQueue(int entity, int account, string postDate, string settleDate,
            string amount, string authCode, string transId, string last4, string cardType, string time, string name,
            string merchantCode, StringBuilder msg);

        [DllImport(EliteLibrary)]
        internal static extern int PostCreditTransInElite(int id, StringBuilder msg);

        [DllImport(EliteLibrary)]
        internal static extern int VoidCreditTransInElite(int id, string voidTime, StringBuilder msg);

        [DllImport(EliteLibrary)]
        internal static extern int RefundCreditTransInElite(int id, string date, string amount, string creditId,
            string time, StringBuilder msg);
    }
}
