using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using InterSystems.Data.CacheClient;

using Quatezo.Data;

namespace Quatezo.MedicsElite.BusinessLayer
{
    /// <summary>
    /// Refund check business logic: the refund credit codes and check forms of an entity, pay-to
    /// validation, posting refund checks and recording their prints in the Medics Elite database.
    /// </summary>
    public class RefundCheckManager
    {
        // Credit code type of refunds.
        private const string RefundCreditType = "R";

        // Where the Medics Elite database is; the defaults until UpdateDbConnection.
        private Database database = new Database();

        /// <summary>
        /// The entity given to UpdateDbConnection (1 by default).
        /// </summary>
        public int CurrentEntity
        {
            get { return this.database.Entity; }
        }

        /// <summary>
        /// Points the manager at a Medics Elite database. An empty value or zero keeps the current
        /// setting (at first the Database defaults), so one field can change alone.
        /// </summary>
        public void UpdateDbConnection(string server, int port, string directory, string dbuser, string dbpassword, string appuser, int entity)
        {
            Database db = this.database;
            db.Server = String.IsNullOrEmpty(server) ? db.Server : server;
            db.Port = port == 0 ? db.Port : port;
            db.Directory = String.IsNullOrEmpty(directory) ? db.Directory : directory;
            db.UserName = String.IsNullOrEmpty(dbuser) ? db.UserName : dbuser;
            db.Password = String.IsNullOrEmpty(dbpassword) ? db.Password : dbpassword;
            db.AppUser = String.IsNullOrEmpty(appuser) ? db.AppUser : appuser;
            db.Entity = entity == 0 ? db.Entity : entity;
        }

        /// <summary>
        /// The credit codes of a type ("R": refunds), by code; inactive ones only when asked for.
        /// </summary>
        public IList<CreditCodeInfo> GetCreditCodeByType(string codeType, bool includeInactive)
        {
            return this.Run(connection =>
            {
                using (CacheCommand command = Procedure(connection, "MedicsElite.CreditCode_GetByType"))
                {
                    command.Parameters.Add("codeType", CacheDbType.VarChar).Value = codeType;
                    command.Parameters.Add("includeInactive", CacheDbType.Int).Value = includeInactive ? 1 : 0;
                    return Read(command, reader => new CreditCodeInfo
                    {
                        Code = Convert.ToString(reader["Code"]),
                        Description = Convert.ToString(reader["Description"]),
                        PayToCode = Convert.ToString(reader["PayTo"]),
                        IsDefault = Convert.ToInt32(reader["IsDefault"]) != 0
                    });
                }
            });
        }

        /// <summary>
        /// The refund check forms set up for an entity in the Form Codes, by code.
        /// </summary>
        public IList<FormCode> GetRefundCheckForms(int entity)
        {
            return this.Run(connection =>
            {
                using (CacheCommand command = Procedure(connection, "MedicsElite.FormCode_GetRefundCheckForms"))
                {
                    command.Parameters.Add("entity", CacheDbType.Int).Value = entity;
                    return Read(command, reader => new FormCode
                    {
                        Code = Convert.ToString(reader["Code"]),
                        Description = Convert.ToString(reader["Description"]),
                        FileName = Convert.ToString(reader["FileName"])
                    });
                }
            });
        }

        /// <summary>
        /// Throws InvalidOperationException, with the reason as its message, unless the account exists
        /// and code is an active refund credit code for checks payable to payTo.
        /// </summary>
        public void ValidateRefundPayToCode(int account, string code, PayToInfo payTo)
        {
            bool accountExists = this.Run(connection =>
            {
                using (CacheCommand command = Procedure(connection, "MedicsElite.Utility_IsAccountExists"))
                {
                    command.Parameters.Add("Account", CacheDbType.VarChar).Value = account.ToString();
                    return command.ExecuteNonQuery() != 0;
                }
            });
            if (!accountExists)
            {
                throw new InvalidOperationException(string.Format("Account {0} does not exist", account));
            }
            CreditCodeInfo credit = this.GetCreditCodeByType(RefundCreditType, false).FirstOrDefault(c => c.Code == code);
            if (credit == null)
            {
                throw new InvalidOperationException(string.Format("{0} is not a refund credit code", code));
            }
            if (!PaysTo(credit, payTo))
            {
                throw new InvalidOperationException(string.Format(
                    "Refund code {0} is for checks payable to {1} only", code, credit.PayToCode));
            }
        }

        /// <summary>
        /// Gives each record without a refund code the default refund credit code for its pay-to.
        /// </summary>
        public void UpdateDefaultRefundCode(IList<RefundRecord> records)
        {
            IList<CreditCodeInfo> codes = this.GetCreditCodeByType(RefundCreditType, false);
            foreach (RefundRecord record in records)
            {
                CreditCodeInfo credit = codes.FirstOrDefault(c => c.IsDefault && PaysTo(c, record.PayTo));
                if (string.IsNullOrEmpty(record.RefundCode) && credit != null)
                {
                    record.RefundCode = credit.Code;
                }
            }
        }

        /// <summary>
        /// Posts the refund check and its allocations to the account in one transaction and gives the
        /// record its refund number. A database error throws InvalidOperationException.
        /// </summary>
        public void PostRefundCheckTransaction(RefundRecord record)
        {
            record.RefundNumber = this.Run(connection =>
            {
                CacheTransaction transaction = connection.BeginTransaction();
                try
                {
                    int refundNumber;
                    using (CacheCommand command = Procedure(connection, "MedicsElite.RefundCheck_PostRecord"))
                    {
                        command.Transaction = transaction;
                        command.Parameters.Add("entity", CacheDbType.Int).Value = record.Entity;
                        command.Parameters.Add("account", CacheDbType.Int).Value = record.Account;
                        command.Parameters.Add("refundCode", CacheDbType.VarChar).Value = record.RefundCode;
                        command.Parameters.Add("refundDate", CacheDbType.Date).Value = record.RefundDate;
                        command.Parameters.Add("checkNumber", CacheDbType.VarChar).Value = record.CheckNumber.ToString();
                        command.Parameters.Add("payTo", CacheDbType.VarChar).Value = record.DisplayPayToCode;
                        command.Parameters.Add("amount", CacheDbType.Currency).Value = record.TotalRefundAmount;
                        command.Parameters.Add("RefundNumber", CacheDbType.Int).Direction = ParameterDirection.Output;
                        command.ExecuteNonQuery();
                        refundNumber = (int)command.Parameters["RefundNumber"].Value;
                    }
                    foreach (RefundAllocation allocation in record.Allocation)
                    {
                        using (CacheCommand command = Procedure(connection, "MedicsElite.RefundCheck_PostAllocation"))
                        {
                            command.Transaction = transaction;
                            command.Parameters.Add("refundNumber", CacheDbType.Int).Value = refundNumber;
                            command.Parameters.Add("chargeLink", CacheDbType.Int).Value = allocation.ChargeLink;
                            command.Parameters.Add("amount", CacheDbType.Currency).Value = allocation.Amount;
                            command.ExecuteNonQuery();
                        }
                    }
                    transaction.Commit();
                    return refundNumber;
                }
                catch (CacheException)
                {
                    transaction.Rollback();
                    throw;
                }
            });
        }

        /// <summary>
        /// Records that the posted refund's check was printed today under its check number, counting
        /// it as a reprint when reprint is true. An unposted refund throws InvalidOperationException.
        /// </summary>
        public void PostRefundCheckReprint(RefundRecord record, bool reprint)
        {
            DateTime printed = DateTime.Today;
            int rows = this.Run(connection =>
            {
                using (CacheCommand command = Procedure(connection, "MedicsElite.RefundCheck_RecordPrint"))
                {
                    command.Parameters.Add("refundNumber", CacheDbType.Int).Value = record.RefundNumber;
                    command.Parameters.Add("checkNumber", CacheDbType.VarChar).Value = record.CheckNumber.ToString();
                    command.Parameters.Add("printedDate", CacheDbType.Date).Value = printed;
                    command.Parameters.Add("reprint", CacheDbType.Int).Value = reprint ? 1 : 0;
                    return command.ExecuteNonQuery();
                }
            });
            if (rows == 0)
            {
                throw new InvalidOperationException(string.Format("Refund {0} has not been posted", record.RefundNumber));
            }
            record.PrintedDate = printed;
        }

        // True when the credit code may be used for a check payable to payTo.
        private static bool PaysTo(CreditCodeInfo credit, PayToInfo payTo)
        {
            return string.IsNullOrEmpty(credit.PayToCode) || (payTo != null && credit.PayToCode == payTo.Code);
        }

        // Runs work on a new open connection to the database; a Caché error becomes InvalidOperationException.
        private T Run<T>(Func<CacheConnection, T> work)
        {
            using (CacheConnection connection = this.database.GetConnection())
            {
                try
                {
                    connection.Open();
                    return work(connection);
                }
                catch (CacheException e)
                {
                    throw new InvalidOperationException(string.Format("Medics Elite database error\nError : {0}", e.Message), e);
                }
                finally
                {
                    connection.Close();
                }
            }
        }

        private static CacheCommand Procedure(CacheConnection connection, string name)
        {
            CacheCommand command = connection.CreateCommand();
            command.CommandText = name;
            command.CommandType = CommandType.StoredProcedure;
            return command;
        }

        private static IList<T> Read<T>(CacheCommand command, Func<CacheDataReader, T> row)
        {
            List<T> list = new List<T>();
            using (CacheDataReader reader = command.ExecuteReader(CommandBehavior.Default))
            {
                while (reader.Read())
                {
                    list.Add(row(reader));
                }
            }
            return list;
        }
    }
}
