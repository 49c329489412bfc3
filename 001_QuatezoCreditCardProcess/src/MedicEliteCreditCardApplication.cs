using System;
using System.Text;
using System.Security.Permissions;
using Quatezo.MedicsElite;


namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Providing operation functions based on Medics Elite wrapper.
    ///     Arguments:
    ///         server  the connected database server
    ///         user    the connected database user
    ///         nsp the connected database nsp which the Elite database inside of
    ///         entity  the connected Elite's entity id   
    /// </summary>
    [SecurityPermission(SecurityAction.InheritanceDemand, UnmanagedCode = true)]
    public class MedicEliteCreditCardApplication : ICreditCard, IDisposable
    { 
        //boolean indicates if connected is be established
        private bool connected; 
        //constructor is used to create an application and to
        //establish connection between the Elite's database
        public MedicEliteCreditCardApplication(string server, string user, string nsp, int entity)
        {
            //invoke the native function to connect to specific Elite's database
            if (!NativeMethods.ConnectEliteServer(server, user, nsp, entity))
                throw new InvalidRecordException("Could not connect to Elite database using the connection information");

            // Set only after the native connect succeeds. A failed connect throws first, so
            // Dispose never disconnects a connection that was not made.
            connected = true;
        }

        /// <summary>
        /// implements the Dispose method in IDisposable interface
        /// </summary>
        public void Dispose() 
        { 
            Dispose(true); 
            GC.SuppressFinalize(this); 
        }

        /// <summary>
        /// implements the Dispose method in IDisposable interface
        /// </summary>
        /// <param name="disposing" />
        protected virtual void Dispose(bool disposing) 
        { 
            // Disconnects only when the constructor connected.
            if (connected) 
                NativeMethods.DisconnectEliteServer(); 
        }

        /// <summary>
        /// Save the credit card transaction record into
        /// Medics Elite credit card transaction queue
        /// </summary>
        /// <param name="src">the specific credit transaction information</param>
        /// <returns>boolean, true if success otherwise false</returns>
        public bool SaveCreditCardTransactionQueue(CreditTransactionInfo src)
        {
            if (src == null)
                return false;

            bool result = false;
            // The native call writes its message text into this 1024-character buffer. Text left
            // in it after a zero result becomes the exception message.
            StringBuilder sb = new StringBuilder(1024);

            // A settle date is sent only when it is later than today, as eight digits year first.
            // Today or earlier sends an empty string.
            string dateOfSettle = string.Empty;
            if (src.DateOfSettle > DateTime.Today)
                dateOfSettle = src.DateOfSettle.ToString("yyyyMMdd");

            //Fetch the patient's account and Id        
            string[] accountId = src.Account.Split(new char[3] { '\\', '-', '/' });

            // Convert.ToInt32 throws on non-numeric account text, and that is wrapped as CCT 998
            // below. For example "1234-2" or "1234/2" gives 1234.
            try
            {
                //Execute Medics Elite native function to save
                //related credit cards transaction info      
                int dbInternalId = NativeMethods.SaveCCTransactionQueue(
                        src.Entity,
                        Convert.ToInt32(accountId[0]),
                        src.DateOfPost.ToString("yyyyMMdd"),
                        dateOfSettle,
                        src.Amount.ToString(),
                        src.AuthCode == null ? string.Empty : src.AuthCode,
                        src.TransactionId.ToString(),
                        src.Last4DigitsCardNo,
                        src.CardType.ToString(),
                        src.CardTransactionStatus.PostedDate.ToLocalTime().ToString("t"),
                        src.CardHolderName,
                        src.GatewayInfo.MerchantCode,
                        sb
                        );
                // Any non-zero id counts as saved. A zero id is still written to DBInternalId.
                result = dbInternalId == 0 ? false : true;
                
                //record the saved transaction record Id
                //using as the later activation function call parameter
                src.DBInternalId = dbInternalId;
            }
            catch (Exception e)
            {
                // Any failure from the conversions or the native call is reported as CCT 998, with
                // the original kept as the inner exception.
                throw new EliteRecordException("Saving credit card transaction record failed\nError Id: [CCT 998]", e);
            }

            //Wrap the msg into the exception, and throw it
            if (!result && sb.Length > 0)
            {
                // A false result with an empty buffer returns false instead of throwing.
                throw new EliteRecordException(sb.ToString());
            }

            return result;
        }

        /// <summary>
        /// Post a valid transaction record in credit card transaction queue to
        /// a specific referenced accoutn in Medics Elite
        /// </summary>
        /// <param name="src">the specific credit transaction information</param>
        /// <returns>boolean, true if success otherwise false</returns>
        public bool PostCreditTransaction(CreditTransactionInfo src)
        {
            if (src == null)
                return false;

            bool result = false;
            StringBuilder sb = new StringBuilder(1024);

            try
            {
                // Needs the DBInternalId from an earlier successful save. Nothing else from src is
                // sent.
                int postResult = NativeMethods.PostCreditTransInElite(
                        src.DBInternalId,
                        sb
                        );
                result = postResult == 0 ? false : true;
            }
            catch (Exception e)
            {
                throw new EliteRecordException("Posting credit card transaction in Medics Elite failed\nError Id: [CCT 999]", e);
            }

            //Wrap the msg into the exception, and throw it
            if (sb.Length > 0)
            {
                // Unlike Save, any text in the buffer throws, even when the native call returned
                // non-zero.
                throw new EliteRecordException(sb.ToString());
            }

            return result;
        }

        /// <summary>
        /// void the credit card transaction record in Medics Elite
        /// </summary>
        /// <remarks>
        /// Void operation should be performed within posted date
        /// </remarks>
        /// <param name="src">the credit card transaction information</param>
        /// <returns>boolean, true if success otherwise false</returns>
        public bool VoidCreditTransaction(CreditTransactionInfo src)
        {
            if (src == null)
                return false;

            bool result = false;
            string voidTime = string.Empty;

            StringBuilder sb = new StringBuilder(1024);

            try
            {
                //Invoke Medics Elite void function to perform the void
                //operation to a specific transaction record
                //with the target internal Id
                voidTime = src.CardTransactionStatus.PostedDate.ToLocalTime().ToString("t");
                // The void time is the posted date in local short-time form, which depends on
                // culture (for example "2:05 PM").
                int voidResult = NativeMethods.VoidCreditTransInElite(
                    src.DBInternalId,
                    voidTime,
                    sb
                    );
                result = voidResult == 0 ? false : true;
            }
            catch (Exception e)
            {
                throw new EliteRecordException("Voiding credit card transaction in Medics Elite failed\nError Id: [CCT 997]", e);
            }
            // As in Post, buffer text throws whatever voidResult was.
            if (sb.Length > 0)
                throw new EliteRecordException(sb.ToString());

            return result;
        }

        /// <summary>
        /// refund the credit card transaction record in Medics Elite
        /// </summary>
        /// <param name="src">the credit card transaction information</param>
        /// <returns>boolean, true if success otherwise false</returns>
        public bool RefundCreditTransaction(CreditTransactionInfo src)
        {
            if (src == null)
                return false;

            bool result = false;
            string refundTime = string.Empty;

            StringBuilder sb = new StringBuilder(1024);

            try
            {
                //Invoke Medics Elite refund function to perform the refund
                //operation to a specific transaction record
                //with the target internal Id
                refundTime = src.CreditTransactionStatus.PostedDate.ToString("t");
                // Passes the refund date as eight digits year first, along with the refund amount,
                // the credit id and the short time, all as text.
                int refundResult = NativeMethods.RefundCreditTransInElite(
                    src.DBInternalId,
                    src.CreditTransactionStatus.PostedDate.ToString("yyyyMMdd"),
                    src.RefundAmount.ToString(),
                    src.CreditTransactionStatus.CreditID.ToString(),
                    refundTime,
                    sb);
                result = refundResult == 0 ? false : true;
            }
            catch (Exception e)
            {
                // Failures here are reported as CCT 996.
                throw new EliteRecordException("Refunding credit card transaction into Medics Elite failed\nError Id: [CCT 996]", e);
            }
            if (sb.Length > 0)
                throw new EliteRecordException(sb.ToString());

            return result;
        }
 
    }
}
