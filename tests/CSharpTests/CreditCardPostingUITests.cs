using System;
using System.Data;
using System.IO;
using CreditCardPostingUI;
using InterSystems.Data.CacheClient;
using Quatezo.CreditCardProcess;
using Quatezo.Data;
using Xunit;

namespace CSharpTests
{
    [Collection("Payment gateway")]
    public class CreditCardPostingUITests
    {
        readonly string _nsp = "T" + Guid.NewGuid().ToString("N");

        string ArgsFile(string user)
        {
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "<CCTransArgs><GATEWAY><MerchantCode>M1</MerchantCode><MerchantId>7777</MerchantId>" +
                "<RegKey>KEY</RegKey></GATEWAY><NSP>" + _nsp + "</NSP>" + user + "<ENT>3</ENT><ACCT>1234</ACCT>" +
                "<AMT>25.00</AMT><RTYPE>Sale</RTYPE><ADD>1 Main St</ADD><ZIP>12345</ZIP><ELITEMODE>false</ELITEMODE></CCTransArgs>");
            return path;
        }

        [Fact]
        public void SaleOfTheArgsFileIsApprovedAndPostedForItsEntity()
        {
            using (CacheConnection conn = new Database("127.0.0.1", 1972, _nsp, "", "").GetConnection())
            using (CacheCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                cmd.CommandText = "INSERT INTO MedicsElite.Account(account, name) VALUES(1234, 'DOE')";
                cmd.ExecuteNonQuery();
            }
            CreditCardPostingBL bl = Program.CreateBusinessObject(Program.ReadArgs(ArgsFile("<USER>bob</USER>")));
            Assert.True(bl.ExtractCardData("%B4111111111111111^DOE/JOHN^3012101?;4111111111111111=3012101?"));
            Assert.Equal(ProcessStatus.Success, bl.ProcessTransaction());
            DataRow row = bl.GetTransactionSummary("MedicsElite.CreditCardTransactionQueue", DateTime.Today, DateTime.Today).TransactionQueue.Rows[0];
            Assert.Equal(3, row["Entity"]);
            Assert.Equal(25.00m, row["Amount"]);
            Assert.Equal(1, row["Posted"]);
        }

        [Fact]
        public void ArgsWithoutUserAreRejectedWithTheCodesMessage()
        {
            ArgumentException error = Assert.Throws<ArgumentException>(() => Program.ReadArgs(ArgsFile("")));
            Assert.Equal("Username cannot be empty\n", error.Message);
        }
    }
}
