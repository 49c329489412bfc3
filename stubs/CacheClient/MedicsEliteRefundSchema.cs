// Stand-in for the Caché server's refund check part of the MedicsElite schema: credit codes (type 'R' for refunds;
// payTo limits a code to checks payable to that code, isDefault marks the code given to records without one), the
// entities' form codes (formType 'R' for refund check forms), posted refund checks with their allocations against
// charges and their prints, and the MedicsElite.* stored procedures 003 calls over them.
using System;
using System.Collections.Generic;

namespace InterSystems.Data.CacheClient
{
    internal static class MedicsEliteRefundSchema
    {
        private const string Refund = "MedicsElite.RefundCheck";

        internal const string Tables =
            "CREATE TABLE IF NOT EXISTS MedicsElite.CreditCode (code VARCHAR(10) PRIMARY KEY, codeType CHAR(1)," +
            " description VARCHAR(40), payTo VARCHAR(10) DEFAULT '', isDefault INTEGER DEFAULT 0, inactive INTEGER DEFAULT 0);" +
            "CREATE TABLE IF NOT EXISTS MedicsElite.FormCode (entity INTEGER, code VARCHAR(10), formType CHAR(1)," +
            " description VARCHAR(60), fileName VARCHAR(120), PRIMARY KEY (entity, code));" +
            "CREATE TABLE IF NOT EXISTS " + Refund + " (refundNumber INTEGER PRIMARY KEY AUTOINCREMENT, entity INTEGER," +
            " account INTEGER, refundCode VARCHAR(10), refundDate DATE, checkNumber VARCHAR(20), payTo VARCHAR(10)," +
            " amount NUMERIC, printedDate DATE, reprintCount INTEGER DEFAULT 0);" +
            "CREATE TABLE IF NOT EXISTS MedicsElite.RefundAllocation (refundNumber INTEGER, chargeLink INTEGER, amount NUMERIC);";

        internal static readonly Dictionary<string, string> Procedures = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "MedicsElite.CreditCode_GetByType",
                "SELECT code AS Code, description AS Description, payTo AS PayTo, isDefault AS IsDefault" +
                " FROM MedicsElite.CreditCode WHERE codeType = @codeType AND (@includeInactive = 1 OR inactive = 0) ORDER BY code" },
            { "MedicsElite.FormCode_GetRefundCheckForms",
                "SELECT code AS Code, description AS Description, fileName AS FileName FROM MedicsElite.FormCode" +
                " WHERE entity = @entity AND formType = 'R' ORDER BY code" },
            { "MedicsElite.RefundCheck_PostRecord",
                "INSERT INTO " + Refund + " (entity, account, refundCode, refundDate, checkNumber, payTo, amount)" +
                " VALUES (@entity, @account, @refundCode, @refundDate, @checkNumber, @payTo, @amount);" +
                " SELECT last_insert_rowid() AS RefundNumber" },
            { "MedicsElite.RefundCheck_PostAllocation",
                "INSERT INTO MedicsElite.RefundAllocation (refundNumber, chargeLink, amount) VALUES (@refundNumber, @chargeLink, @amount)" },
            { "MedicsElite.RefundCheck_RecordPrint",
                "UPDATE " + Refund + " SET checkNumber = @checkNumber, printedDate = @printedDate," +
                " reprintCount = reprintCount + @reprint WHERE refundNumber = @refundNumber" },
        };
    }
}
