// Stand-in for the Caché server's MedicsElite schema: the tables the credit-card code reads and writes and the
// MedicsElite.* stored procedures it calls, as SQLite text. A merchant's ID is "code||merchant id" (its two key
// fields, as Caché forms a composite ID); a sale is transType 'S', a voided sale 'V', a refund 'C'.
using System;
using System.Collections.Generic;

namespace InterSystems.Data.CacheClient
{
    internal static class MedicsEliteSchema
    {
        private const string Queue = "MedicsElite.CreditCardTransactionQueue";
        private const string Selection = "MedicsElite.PaymentGatewaySelection";

        internal const string Tables =
            "CREATE TABLE IF NOT EXISTS MedicsElite.Account (account INTEGER PRIMARY KEY, name VARCHAR(60));" +
            "CREATE TABLE IF NOT EXISTS " + Queue + " (internalId INTEGER PRIMARY KEY AUTOINCREMENT," +
            " entity INTEGER, account INTEGER, patient INTEGER, paymentDate DATE, paymentAmount NUMERIC," +
            " effectiveAmount NUMERIC, authCode VARCHAR(20), transId VARCHAR(20), cardNo VARCHAR(4)," +
            " cardType VARCHAR(20), saleTime VARCHAR(10), name VARCHAR(60), merchantCode VARCHAR(20)," +
            " transType CHAR(1), posted INTEGER DEFAULT 0, voidTime VARCHAR(10), saleId INTEGER);" +
            "CREATE TABLE IF NOT EXISTS MedicsElite.PaymentGateway (" +
            " ID VARCHAR(50) GENERATED ALWAYS AS (MERCHANTCODE || '||' || MERCHANTID) STORED," +
            " MERCHANTID VARCHAR(20) NOT NULL, REGKEY VARCHAR(40), MERCHANTNAME VARCHAR(60)," +
            " MERCHANTADDRESS1 VARCHAR(60), MERCHANTADDRESS2 VARCHAR(60), MERCHANTCITY VARCHAR(40)," +
            " MERCHANTSTATE VARCHAR(20), MERCHANTZIP VARCHAR(10), MERCHANTPHONE VARCHAR(20)," +
            " MERCHANTCODE VARCHAR(20) NOT NULL, PRIMARY KEY (MERCHANTCODE, MERCHANTID));" +
            "CREATE TABLE IF NOT EXISTS " + Selection + " (ID INTEGER PRIMARY KEY AUTOINCREMENT," +
            " INTERNALID INTEGER, ENTITY INTEGER, USERNAME VARCHAR(40), SYSTEMID VARCHAR(40), MERCHANTCODE VARCHAR(20));";

        private const string QueueColumns =
            "internalId AS ID, entity AS Entity, account AS Acct, patient AS Patient, name AS Name," +
            " cardNo AS CardNo, cardType AS CardType, merchantCode AS MerchantCode, transId AS AuthTransNo, ";

        private static readonly Dictionary<string, string> Procedures = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "MedicsElite.Utility_IsAccountExists",
                "SELECT 1 FROM MedicsElite.Account WHERE account = CAST(@Account AS INTEGER)" },
            { "MedicsElite.CreditCardTransaction_AddRecord",
                "INSERT INTO " + Queue + " (entity, account, patient, paymentDate, paymentAmount, effectiveAmount," +
                " authCode, transId, cardNo, cardType, saleTime, name, merchantCode, transType)" +
                " VALUES (@entity, @account, @patient, @payDate, @payAmt, @payAmt, @authCode, @transId, @cardNo," +
                " @cardType, @saleTime, @name, @merCode, 'S');" +
                " SELECT last_insert_rowid() AS Id" },
            { "MedicsElite.CreditCardTransaction_ProcessRecord",
                "UPDATE " + Queue + " SET posted = 1 WHERE internalId = @Id AND posted = 0 AND transType = 'S'" +
                " AND account IN (SELECT account FROM MedicsElite.Account)" },
            { "MedicsElite.CreditCardTransaction_VoidRecord",
                "UPDATE " + Queue + " SET transType = 'V', voidTime = @voidTime, effectiveAmount = 0" +
                " WHERE internalId = @Id AND transType = 'S'" },
            { "MedicsElite.CreditCardTransaction_RefundRecord",
                "INSERT INTO " + Queue + " (entity, account, patient, paymentDate, paymentAmount, effectiveAmount," +
                " authCode, transId, cardNo, cardType, saleTime, name, merchantCode, transType, posted, saleId)" +
                " SELECT entity, account, patient, @refundDate, @refundAmount, 0, @refundTransId, transId, cardNo," +
                " cardType, @refundTime, name, merchantCode, 'C', posted, internalId FROM " + Queue +
                " WHERE internalId = @id AND transType = 'S' AND effectiveAmount >= @refundAmount;" +
                " UPDATE " + Queue + " SET effectiveAmount = effectiveAmount - @refundAmount" +
                " WHERE internalId = @id AND transType = 'S' AND effectiveAmount >= @refundAmount" },
            { "MedicsElite.CreditCardTransactionQueue_ByDate",
                "SELECT " + QueueColumns + "paymentDate AS DateOfPost, paymentAmount AS Amount," +
                " effectiveAmount AS EffAmt, authCode AS AuthCode, saleTime AS SaleTime, transType AS TransType," +
                " posted AS Posted, voidTime AS VoidTime FROM " + Queue +
                " WHERE paymentDate BETWEEN @startDate AND @endDate ORDER BY internalId" },
            { "MedicsElite.CreditCardTransactionQueue_GetCreditTransByDate",
                "SELECT " + QueueColumns + "paymentDate AS RefundDate, paymentAmount AS RefundAmount," +
                " authCode AS CreditTransNo, saleTime AS RefundTime, saleId AS SaleID FROM " + Queue +
                " WHERE transType = 'C' AND paymentDate BETWEEN @startDate AND @endDate ORDER BY internalId" },
            { "MedicsElite.PaymentGatewaySelection_UpdateRecord",
                "INSERT INTO " + Selection + " (INTERNALID, ENTITY, USERNAME, SYSTEMID, MERCHANTCODE)" +
                " SELECT (SELECT IFNULL(MAX(INTERNALID), 0) + 1 FROM " + Selection + "), @Entity, @UserName," +
                " @SystemId, @MerchantCode WHERE NOT EXISTS (SELECT 1 FROM " + Selection + " WHERE INTERNALID = @InternalId);" +
                " UPDATE " + Selection + " SET ENTITY = @Entity, USERNAME = @UserName, SYSTEMID = @SystemId," +
                " MERCHANTCODE = @MerchantCode WHERE INTERNALID = @InternalId;" +
                " SELECT IFNULL((SELECT INTERNALID FROM " + Selection + " WHERE INTERNALID = @InternalId)," +
                " (SELECT MAX(INTERNALID) FROM " + Selection + ")) AS InternalId" },
        };

        internal static string Procedure(string name)
        {
            string text;
            if (!Procedures.TryGetValue(name, out text) && !MedicsEliteRefundSchema.Procedures.TryGetValue(name, out text))
            {
                throw new CacheException("Unknown stored procedure " + name);
            }
            return text;
        }
    }
}
