/*
 * Builds an untyped DataSet of two tables, a transaction queue and a refund report. AddTable
 * creates each one with nine shared columns (ID, entity, account, patient, name, card number, card
 * type, merchant code, authorization number), followed by that table's own columns. The properties
 * return the same instances the constructor made, and callers fill the rows.
 */
using System;
using System.Data;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// The credit card transaction queue (TransactionQueue) and the refunds made from it
    /// (TransCreditReport) for a date range.
    /// </summary>
    [Serializable]
    public class TransactionQueueDataSet : DataSet
    {
        private readonly DataTable _transactionQueue;
        private readonly DataTable _transCreditReport;

        public TransactionQueueDataSet()
        {
            DataSetName = "TransactionQueueDataSet";
            // Posted is typed int and the times are strings, so values put in these columns must
            // convert to those types or the row assignment throws.
            _transactionQueue = AddTable("TransactionQueue",
                "DateOfPost", typeof(DateTime), "Amount", typeof(decimal), "EffAmt", typeof(decimal),
                "AuthCode", typeof(string), "SaleTime", typeof(string), "TransType", typeof(string),
                "Posted", typeof(int), "VoidTime", typeof(string));
            _transCreditReport = AddTable("TransCreditReport",
                "RefundDate", typeof(DateTime), "RefundAmount", typeof(decimal), "CreditTransNo", typeof(string),
                "RefundTime", typeof(string), "SaleID", typeof(int));
        }

        public DataTable TransactionQueue
        {
            get { return _transactionQueue; }
        }

        public DataTable TransCreditReport
        {
            get { return _transCreditReport; }
        }

        // Both tables start with the columns of the queued transaction, then their own ones.
        private DataTable AddTable(string name, params object[] columns)
        {
            // Tables.Add throws DuplicateNameException if the name is already in the set.
            DataTable table = Tables.Add(name);
            table.Columns.Add("ID", typeof(int));
            table.Columns.Add("Entity", typeof(int));
            table.Columns.Add("Acct", typeof(int));
            table.Columns.Add("Patient", typeof(int));
            table.Columns.Add("Name", typeof(string));
            table.Columns.Add("CardNo", typeof(string));
            table.Columns.Add("CardType", typeof(string));
            table.Columns.Add("MerchantCode", typeof(string));
            table.Columns.Add("AuthTransNo", typeof(string));
            // Columns come as name and type pairs: an odd-length array throws
            // IndexOutOfRangeException, and a misplaced entry throws InvalidCastException.
            for (int i = 0; i < columns.Length; i += 2)
            {
                table.Columns.Add((string)columns[i], (Type)columns[i + 1]);
            }
            return table;
        }
    }
}
