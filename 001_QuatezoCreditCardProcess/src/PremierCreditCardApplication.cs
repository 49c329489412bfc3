using System;
using System.Data;
using System.Text;
using System.Security.Permissions;
using Quatezo.Data;
using InterSystems.Data.CacheClient;
using Quatezo.MedicsElite;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Providing operation functions based on Premier wrapper.
    /// </summary>
    [SecurityPermission(SecurityAction.InheritanceDemand, UnmanagedCode = true)]
    public class PremierCreditCardApplication : ICreditCard, IDisposable
    {
        //the main Elite's entity
        private int _entity = 1;
        //boolean indicates if connected is be established
        private bool connected;

        //Quatezo.Data.Database instance using to connect with back end database,
        //such as ADO .NET and Comm interface
        private Database _database;
        //boolean indicates current access is directed to DB or local Comm Server
        private bool _useComm;
        //DLL wrapper based on the CommServer.dll mainly used for data access 
        //from Output DBAccess Server
        private PremierCommServer _premcomm;

        //constructor is used to create an application
        public PremierCreditCardApplication(
            Database db, int entity, bool useComm, PremierCommServer premcomm)
        {
            // No connection is opened here. Each call below either goes to the comm server or
            // opens its own database connection.
            _database = db;
            _entity = entity;
            _useComm = useComm;
            _premcomm = premcomm;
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
            if (connected)
                NativeMethods.DisconnectEliteServer();

            // Drops only this reference. The comm server object is not closed here.
            if (_premcomm != null)
                _premcomm = null;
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
            StringBuilder sb = new StringBuilder(1024);
            string sbResults = string.Empty; //Comm interface output return results             

            //Fetch the patient's account and Id
            string[] accountId = src.Account.Split(new char[3] { '\\', '-', '/' });

            //transaction time
            string transactionTime = src.CardTransactionStatus.PostedDate.ToLocalTime().ToString("t");

            //If using Comm Access technology, making a string with splitter as 0x09,
            //the wrap the string into Comm Access method
            if (this._useComm)
            {
                // Twelve tab-separated fields, in the order numbered in the trailing comments, are
                // sent as one string. With entity 1 and account "1234-2" the string starts
                // "1\t1234\t" and ends "\t2".
                try
                {
                    sb.Append(_entity.ToString());//1
                    sb.Append("\t");
                    // Sent as raw text here. Unlike the native variant, it is not converted to int
                    // first.
                    sb.Append(accountId[0].ToString());//2
                    sb.Append("\t");
                    // The comm path sends the date with dashes (yyyy-MM-dd). The native variant
                    // uses yyyyMMdd.
                    sb.Append(src.DateOfPost.ToString("yyyy-MM-dd"));//3
                    sb.Append("\t");
                    sb.Append((src.Amount).ToString());//4
                    sb.Append("\t");
                    sb.Append(src.AuthCode == null ? string.Empty : src.AuthCode.ToString());//5
                    sb.Append("\t");
                    sb.Append(src.TransactionId.ToString());//6
                    sb.Append("\t");
                    sb.Append(src.Last4DigitsCardNo.ToString());//7
                    sb.Append("\t");
                    sb.Append(src.CardType.ToString());//8
                    sb.Append("\t");
                    sb.Append(src.CardTransactionStatus.PostedDate.ToLocalTime().ToString("t"));//9
                    sb.Append("\t");
                    sb.Append(src.CardHolderName.ToString());//10
                    sb.Append("\t");
                    sb.Append(src.GatewayInfo.MerchantCode.ToString());//11
                    sb.Append("\t");
                    // The patient number is the second part of the account only when the split
                    // gives exactly two parts. "1234-2" sends "2". "1234" and "1-2-3" both send
                    // "1".
                    sb.Append(accountId.Length == 2 ? accountId[1].ToString() : "1"); //12

                    //Invoke the Comm access
                    sbResults = PremierCommDataManager.CommGetDataAsString(
                       PremierCommDataManager.OperationType.D_CCADDRECORD,
                       _premcomm,
                       string.Empty,
                       sb.ToString()
                       );

                    //Handle the results more than 1
                    if (PremierCommDataManager.CharOccurs(sbResults, '|') > 0
                        && sbResults.IndexOf("ERROR") == 1
                        || PremierCommDataManager.TryParseToInt(sbResults) < 1)
                    {
                        // && binds before ||, so this fails when the reply holds a '|' with
                        // "ERROR" starting at index 1 (e.g. "|ERROR..."), or when TryParseToInt
                        // gives less than 1.
                        result = false;
                    }
                    else
                    {
                        // A reply such as "57" succeeds, and 57 is stored as DBInternalId for the
                        // later post, void or refund.
                        result = true;

                        //Recored the saved transaction record Id using as the
                        //later activation function call parameter
                        src.DBInternalId = PremierCommDataManager.TryParseToInt(sbResults);
                    }
                }
                catch (Exception e)
                {
                    // Only the message of the caught exception is carried over. It is not attached
                    // as the inner exception.
                    throw new EliteRecordException(string.Format("Saving credit card transaction record failed\nError : {0}", e.Message));
                }
            }
            else
            {
                //Making a simple transaction query for saving the credit card transaction record
                //and reset the current record Id into the transaction information

                string commandStr = "MedicsElite.CreditCardTransaction_AddRecord";

                // A fresh connection is opened per call and disposed by the using block.
                using (CacheConnection connection = _database.GetConnection())
                {
                    using (CacheCommand command = ((CacheADOConnection)connection).CreateCommand())
                    {
                        command.CommandText = commandStr;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(
                            "entity", CacheDbType.Int
                            ).Value = _entity;
                        command.Parameters.Add(
                            "account", CacheDbType.Int
                            ).Value = accountId[0];
                        command.Parameters.Add(
                            "payDate", CacheDbType.Date
                            ).Value = src.DateOfPost;
                        command.Parameters.Add(
                            "payAmt", CacheDbType.Currency
                            ).Value = src.Amount;
                        command.Parameters.Add(
                            "authCode", CacheDbType.VarChar
                            ).Value = src.AuthCode == null ? string.Empty : src.AuthCode;
                        command.Parameters.Add(
                            "transId", CacheDbType.VarChar
                            ).Value = src.TransactionId.ToString();
                        command.Parameters.Add(
                            "cardNo", CacheDbType.VarChar
                            ).Value = src.Last4DigitsCardNo;
                        command.Parameters.Add(
                            "cardType", CacheDbType.VarChar
                            ).Value = src.CardType.ToString();
                        command.Parameters.Add(
                            "saleTime", CacheDbType.VarChar
                            ).Value = transactionTime;
                        command.Parameters.Add(
                            "name", CacheDbType.VarChar
                            ).Value = src.CardHolderName;
                        command.Parameters.Add(
                            "merCode", CacheDbType.VarChar
                            ).Value = src.GatewayInfo.MerchantCode;
                        // Convert.ToInt32 runs here, outside the try below. A non-numeric patient
                        // part therefore surfaces as FormatException, not EliteRecordException.
                        command.Parameters.Add(
                            "patient", CacheDbType.Int
                            ).Value = accountId.Length == 2 ? Convert.ToInt32(accountId[1]) : 1;
                        
                        //Using the return result
                        command.Parameters.Add(
                                "Id",
                                CacheDbType.Int
                                ).Direction = ParameterDirection.Output;

                        // The procedure returns the new record id through the "Id" output
                        // parameter.
                        try
                        {
                            connection.Open();

                            int saveRetVal = command.ExecuteNonQuery();
                            // A zero from ExecuteNonQuery is treated as not saved. The output Id
                            // is still read and stored.
                            result = saveRetVal == 0 ? false : true;

                            //Remember this returned transaction Id
                            src.DBInternalId = (int)(command.Parameters["Id"].Value);
                        }
                        catch (Exception e)
                        {
                            throw new EliteRecordException(string.Format("Saving credit card transaction record failed\nError : {0}", e.Message));
                        }
                        finally
                        {
                            // Runs on both the success and the throw path, before the using block
                            // disposes the connection.
                            connection.Close();
                        }
                    }
                }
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
            string sbResults = string.Empty; //Comm interface output return results     

            //If using Comm Access technology, making a string with splitter as 0x09,
            //the wrap the string into Comm Access method
            if (this._useComm)
            {
                try
                {
                    //Invoke the Comm access
                    sbResults = PremierCommDataManager.CommGetDataAsString(
                       PremierCommDataManager.OperationType.D_CCPROCESSRECORD,
                       _premcomm,
                       string.Empty,
                       src.DBInternalId.ToString()
                       );

                    //Handle the results more than 1
                    if (PremierCommDataManager.CharOccurs(sbResults, '|') > 0
                        && sbResults.IndexOf("ERROR") == 1
                        || PremierCommDataManager.TryParseToInt(sbResults) < 1)
                    {
                        // Same reply rule as Save: an "ERROR" reply or a value below 1 means not
                        // posted.
                        result = false;
                    }
                    else
                    {
                        result = true;                   
                    }
                }
                catch (Exception e)
                {
                    throw new EliteRecordException(string.Format("Processing credit card transaction record failed\nError : {0}", e.Message));
                }
            }
            else
            {
                //Making a post transaction query for posting the credit card transaction record

                string commandStr = "MedicsElite.CreditCardTransaction_ProcessRecord";

                using (CacheConnection connection = _database.GetConnection())
                {
                    using (CacheCommand command = ((CacheADOConnection)connection).CreateCommand())
                    {
                        command.CommandText = commandStr;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(
                            "Id", CacheDbType.Int
                            ).Value = src.DBInternalId;

                        try
                        {
                            connection.Open();

                            // The procedure takes just the record id. A zero count is reported as
                            // false, not thrown.
                            int processRetVal = command.ExecuteNonQuery();

                            result = processRetVal == 0 ? false : true;
                        }
                        catch (Exception e)
                        {
                            throw new EliteRecordException(string.Format("Processing credit card transaction record failed\nError : {0}", e.Message));
                        }
                        finally
                        {
                            connection.Close();
                        }
                    }
                }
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
            StringBuilder sb = new StringBuilder(1024);
            string sbResults = string.Empty; //Comm interface output return results    

            // Computed once here and used by both the comm and the stored procedure paths.
            string voidTime = src.CardTransactionStatus.PostedDate.ToLocalTime().ToString("t");

            StringBuilder parms = new StringBuilder();

            //If using Comm Access technology, making a string with splitter as 0x09,
            //the wrap the string into Comm Access method
            if (this._useComm)
            {
                try
                {
                    // Two tab-separated fields: record id, then short time, e.g. "57\t2:05 PM".
                    parms.Append(src.DBInternalId.ToString());//1
                    parms.Append("\t");
                    parms.Append(voidTime.ToString());//2

                    //Invoke the Comm access
                    sbResults = PremierCommDataManager.CommGetDataAsString(
                       PremierCommDataManager.OperationType.D_CCVOID,
                       _premcomm,
                       string.Empty,
                       parms.ToString()
                       );

                    //Handle the results more than 1
                    if (PremierCommDataManager.CharOccurs(sbResults, '|') > 0
                        && sbResults.IndexOf("ERROR") == 1
                        || PremierCommDataManager.TryParseToInt(sbResults) < 1)
                    {
                        result = false;
                    }
                    else
                    {
                        result = true;
                    }
                }
                catch (Exception e)
                {
                    throw new EliteRecordException(string.Format("Voiding credit card transaction record failed\nError : {0}", e.Message));
                }
            }
            else
            {
                //Making a void transaction query for voiding the credit card transaction record

                string commandStr = "MedicsElite.CreditCardTransaction_VoidRecord";

                using (CacheConnection connection = _database.GetConnection())
                {
                    using (CacheCommand command = ((CacheADOConnection)connection).CreateCommand())
                    {
                        command.CommandText = commandStr;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(
                            "Id", CacheDbType.Int
                            ).Value = src.DBInternalId;
                        command.Parameters.Add(
                            "voidTime", CacheDbType.VarChar
                            ).Value = voidTime;

                        try
                        {
                            connection.Open();

                            int voidRetVal = command.ExecuteNonQuery();
                            result = voidRetVal == 0 ? false : true;
                        }
                        catch (Exception e)
                        {
                            throw new EliteRecordException(string.Format("Voiding credit card transaction record failed\nError : {0}", e.Message));
                        }
                        finally
                        {
                            connection.Close();
                        }
                    }
                }
            }
            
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
            StringBuilder sb = new StringBuilder(1024);
            string sbResults = string.Empty; //Comm interface output return results

            string refundTime = src.CreditTransactionStatus.PostedDate.ToString("t");

            StringBuilder parms = new StringBuilder();

            //If using Comm Access technology, making a string with splitter as 0x09,
            //the wrap the string into Comm Access method
            if (this._useComm)
            {
                try
                {
                    // Five tab-separated fields in numbered order: id, refund date with dashes,
                    // refund amount, credit id, short time.
                    parms.Append(src.DBInternalId.ToString());//1
                    parms.Append("\t");
                    parms.Append(src.CreditTransactionStatus.PostedDate.ToString("yyyy-MM-dd"));//2
                    parms.Append("\t");
                    parms.Append(src.RefundAmount.ToString());//3
                    parms.Append("\t");
                    parms.Append(src.CreditTransactionStatus.CreditID.ToString());//4
                    parms.Append("\t");
                    parms.Append(refundTime.ToString());//5

                    //Invoke the Comm access
                    sbResults = PremierCommDataManager.CommGetDataAsString(
                       PremierCommDataManager.OperationType.D_CCREFUND,
                       _premcomm,
                       string.Empty,
                       parms.ToString()
                       );

                    //Handle the results more than 1
                    if (PremierCommDataManager.CharOccurs(sbResults, '|') > 0
                        && sbResults.IndexOf("ERROR") == 1
                        || PremierCommDataManager.TryParseToInt(sbResults) < 1)
                    {
                        result = false;
                    }
                    else
                    {
                        result = true;
                    }
                }
                catch (Exception e)
                {
                    throw new EliteRecordException(string.Format("Refunding credit card transaction record failed\nError : {0}", e.Message));
                }
            }
            else
            {
                //Making a refund query for refunding the input credit card transaction record

                string commandStr = "MedicsElite.CreditCardTransaction_RefundRecord";

                using (CacheConnection connection = _database.GetConnection())
                {
                    using (CacheCommand command = ((CacheADOConnection)connection).CreateCommand())
                    {
                        command.CommandText = commandStr;
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add(
                            "id", CacheDbType.Int
                            ).Value = src.DBInternalId;
                        command.Parameters.Add(
                            "refundDate", CacheDbType.Date
                            ).Value = src.CreditTransactionStatus.PostedDate;
                        command.Parameters.Add(
                            "refundAmount", CacheDbType.Currency
                            ).Value = src.RefundAmount;
                        command.Parameters.Add(
                            "refundTransId", CacheDbType.VarChar
                            ).Value = src.CreditTransactionStatus.CreditID;
                        command.Parameters.Add(
                            "refundTime", CacheDbType.VarChar
                            ).Value = refundTime;

                        // Stays null if Open throws, so the rollback below is skipped in that
                        // case.
                        CacheTransaction transaction = null;

                        try
                        {
                            connection.Open();

                            // Only refund runs inside an explicit transaction. The command must be
                            // enlisted before it executes.
                            transaction = ((CacheADOConnection)connection).BeginTransaction();
                            command.Transaction = transaction;

                            int refundRetVal = command.ExecuteNonQuery();
                            result = refundRetVal == 0 ? false : true;

                            // The commit happens even when refundRetVal is zero. A false result
                            // does not roll back.
                            if (transaction != null) transaction.Commit();
                        }
                        catch (Exception e)
                        {
                            // Rolls back on any failure after BeginTransaction, including a failed
                            // Commit. If Rollback itself throws, that exception escapes instead of
                            // EliteRecordException.
                            if (transaction != null) transaction.Rollback();

                            throw new EliteRecordException(string.Format("Refunding credit card transaction record failed\nError : {0}", e.Message));
                        }
                        finally
                        {
                            connection.Close();
                        }
                    }
                }
            }


            return result;
        }

    }
}
