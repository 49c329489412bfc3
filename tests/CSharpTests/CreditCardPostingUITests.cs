using System;
using System.Data;
using System.IO;
using System.Linq;
using CreditCardPostingUI;
using InterSystems.Data.CacheClient;
using Quatezo.CreditCardProcess;
using Quatezo.Data;
using Xunit;

namespace CSharpTests
{
    /// <summary>
    /// xUnit runs the tests of one collection one at a time, so these never overlap other "Payment
    /// gateway" tests.
    /// </summary>
    [Collection("Payment gateway")]
    public class CreditCardPostingUITests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own namespace and sees
        /// none of the other tests' rows.
        /// </summary>
        readonly string _nsp = "T" + Guid.NewGuid().ToString("N");

        /// <summary>
        /// The user is spliced in as raw XML, so passing "" leaves the USER element out altogether;
        /// the args always name entity 3, account 1234 and a 25.00 sale.
        /// </summary>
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
                // Account 1234 is the ACCT the args file names, so the sale has an account to post
                // to.
                cmd.CommandText = "INSERT INTO MedicsElite.Account(account, name) VALUES(1234, 'DOE')";
                cmd.ExecuteNonQuery();
            }
            CreditCardPostingBL bl = Program.CreateBusinessObject(Program.ReadArgs(ArgsFile("<USER>bob</USER>")));
            Assert.True(bl.ExtractCardData("%B4111111111111111^DOE/JOHN^3012101?;4111111111111111=3012101?"));
            Assert.Equal(ProcessStatus.Success, bl.ProcessTransaction());
            // The summary covers today only, since the transaction was just written, and row 0 is
            // the one this test created.
            DataRow row = bl.GetTransactionSummary("MedicsElite.CreditCardTransactionQueue", DateTime.Today, DateTime.Today).TransactionQueue.Rows[0];
            // Entity 3 and amount 25.00 come straight from the ENT and AMT of the args file.
            Assert.Equal(3, row["Entity"]);
            Assert.Equal(25.00m, row["Amount"]);
            Assert.Equal(1, row["Posted"]);
        }

        [Fact]
        public void SetupShowsTheChosenMerchantsOwnRule()
        {
            Database db = new Database("127.0.0.1", 1972, _nsp, "", "");
            PaymentGatewayManager manager = new PaymentGatewayManager(db, "MedicsElite.PaymentGateway", "MedicsElite.PaymentGatewaySelection");
            foreach (string code in new[] { "M1", "M2" })
            {
                PaymentGatewayInfo merchant = manager.CreateNewGatewayInfo();
                merchant.MerchantCode = merchant.MerchantId = merchant.RegKey = code;
                merchant.SaveRecord(db);
                PaymentGatewaySelection rule = manager.CreateNewGatewaySelection();
                rule.MerchantCode = code;
                // M1's rule is keyed by the user alice and M2's by entity 5, while the args give
                // user bob at entity 3.
                if (code == "M1")
                    rule.UserName = "alice";
                else
                    rule.Entity = 5;
                rule.SaveRecord(db);
            }
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "<CCTransArgs><NSP>" + _nsp + "</NSP><USER>bob</USER><ENT>3</ENT><EL>3</EL><EL>5</EL>" +
                "<RTYPE>Setup</RTYPE><ELITEMODE>false</ELITEMODE></CCTransArgs>");
            using (CreditCardPostingForm form = new CreditCardPostingForm(Program.ReadArgs(path)))
            {
                GatewaySelectionControl shown = form.Controls.OfType<GatewaySelectionControl>().Single();
                // Neither rule matches bob at entity 3, so the form opens on a new, unsaved
                // selection.
                Assert.True(shown.DataSource.IsNew());
                GatewayListControl list = form.Controls.OfType<GatewayListControl>().Single();
                // Choosing index 1 and reloading must bring up M2's own saved rule rather than
                // keep the new one shown first.
                list.SelectedIndex = 1;
                list.ReloadList();
                Assert.Equal("M2", shown.DataSource.MerchantCode);
                Assert.Equal(5, shown.DataSource.Entity);
                Assert.False(shown.DataSource.IsNew());
            }
        }

        [Fact]
        public void ArgsWithoutUserAreRejectedWithTheCodesMessage()
        {
            ArgumentException error = Assert.Throws<ArgumentException>(() => Program.ReadArgs(ArgsFile("")));
            // The message is compared exactly, including its trailing newline.
            Assert.Equal("Username cannot be empty\n", error.Message);
        }
    }
}
