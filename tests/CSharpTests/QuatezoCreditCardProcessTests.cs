/*
 * Exercises the credit card business object over direct SQL: approved, manual and declined sales,
 * voids, refunds, cards on file, account checks, table-name checks, integrated mode, XML state
 * dumps, and merchant and selection records. Each test instance works in its own GUID-named
 * namespace. NewSale, QueueRow and Sql are internal static so the comm tests can build the same
 * 25.00 sale and read the queue the same way. The collection fixture keeps the SOAP gateway
 * listening on its port for every class in the Payment gateway collection, and xUnit runs those
 * classes in sequence.
 */
using System;
using System.Data;
using System.IO;
using System.IO.IsolatedStorage;
using System.Configuration;
using System.Linq;
using System.Security.Policy;
using System.Xml.Serialization;
using InterSystems.Data.CacheClient;
using Quatezo.CreditCardProcess;
using Quatezo.Data;
using Xunit;

namespace CSharpTests
{
    /// <summary>Runs the SOAP stand-in on the port the 001 settings name, for the tests of the payment gateway.</summary>
    public sealed class PaymentGatewayStandIn : SoapStandInFixture
    {
        public PaymentGatewayStandIn() : base(18461)
        {
        }
    }

    /// <summary>
    /// Binds the collection name to the fixture type, so xUnit creates one PaymentGatewayStandIn
    /// for every class marked with this collection and disposes it after the last test of the
    /// collection.
    /// </summary>
    [CollectionDefinition("Payment gateway")]
    public class PaymentGatewayCollection : ICollectionFixture<PaymentGatewayStandIn> { }

    [Collection("Payment gateway")]
    public class QuatezoCreditCardProcessTests
    {
        internal const string Queue = "MedicsElite.CreditCardTransactionQueue";
        /// <summary>
        /// Card data read by ExtractCardData; DeclinedSaleIsNotQueued edits the card number inside
        /// it to get a decline.
        /// </summary>
        const string Swipe = "%B4111111111111111^DOE/JOHN^3012101?;4111111111111111=3012101?";
        readonly Database _db = new Database("127.0.0.1", 1972, "T" + Guid.NewGuid().ToString("N"), "", "");

        /// <summary>
        /// Runs one non-query statement on a fresh connection that is disposed on return; a
        /// statement that fails throws out of the calling test.
        /// </summary>
        internal static void Sql(Database db, string text)
        {
            using (CacheConnection conn = db.GetConnection())
            using (CacheCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                cmd.CommandText = text;
                cmd.ExecuteNonQuery();
            }
        }

        CreditCardPostingBL Sale(string swipe = Swipe)
        {
            return NewSale(_db, swipe);
        }

        /// <summary>A sale of 25.00 on account 1234 (which exists), made as 007 makes the business object.</summary>
        internal static CreditCardPostingBL NewSale(Database db, string swipe = Swipe)
        {
            // OR IGNORE lets NewSale run several times on one namespace without failing on an
            // existing account 1234 row.
            Sql(db, "INSERT OR IGNORE INTO MedicsElite.Account(account, name) VALUES(1234, 'DOE')");
            CreditCardPostingBL bl = new CreditCardPostingBL();
            // Uses the namespace's own server, port and directory; the trailing 3 is the entity
            // the tests later read back as the row's Entity.
            bl.UpdateDbConnection(db.Server, db.Port, db.Directory, "", "", "tester", 3);
            // MerchantCode M1 is the code the voidable and refundable list calls filter on.
            bl.GatewayInfo = new PaymentGatewayInfo { MerchantId = "7777", RegKey = "KEY", MerchantCode = "M1", MerchantName = "Clinic" };
            bl.ExtractCardData(swipe);
            bl.Account = "1234";
            bl.Amount = 25.00m;
            bl.Address = "1 Main St";
            bl.ZipCode = "12345";
            return bl;
        }

        internal static DataRow QueueRow(CreditCardPostingBL bl)
        {
            // Takes row 0 of today's summary; each caller has put at most one transaction in its
            // namespace, so that row is the one just made.
            return bl.GetTransactionSummary(Queue, DateTime.Today, DateTime.Today).TransactionQueue.Rows[0];
        }

        [Fact]
        public void SaleIsApprovedQueuedAndPostedForTheEntityGiven()
        {
            CreditCardPostingBL bl = Sale();
            Assert.Equal("JOHN DOE", bl.CardHolderName);
            Assert.Equal(ProcessStatus.Success, bl.ProcessSale());
            DataRow row = QueueRow(bl);
            Assert.Equal(3, row["Entity"]);
            // With the default posting method, an approved sale is both queued and posted, so
            // Posted reads 1.
            Assert.Equal(1, row["Posted"]);
            Assert.Equal(bl.TransactionId.ToString(), row["AuthTransNo"]);
            Assert.Equal("Visa", row["CardType"]);
            Assert.False(string.IsNullOrEmpty(bl.AuthCode));
        }

        [Fact]
        public void ManualSaleIsQueuedOnly()
        {
            CreditCardPostingBL bl = Sale();
            // Manual posting still returns Success but only queues the sale, leaving Posted at 0.
            bl.PostingMethod = CardPostMethod.Manual;
            Assert.Equal(ProcessStatus.Success, bl.ProcessSale());
            Assert.Equal(0, QueueRow(bl)["Posted"]);
        }

        [Fact]
        public void DeclinedSaleIsNotQueued()
        {
            CreditCardPostingBL bl = Sale(Swipe.Replace("4111111111111111^", "4111111111111112^"));
            Assert.Equal(ProcessStatus.NotAuthorized, bl.ProcessSale());
            // ProcessSale folds the gateway's Declined status into NotAuthorized, while
            // ProcessedStatus keeps the gateway's own code.
            Assert.Equal(Quatezo.CreditCardProcess.com.primerchants.CreditCardService.StatusCode.Declined, bl.ProcessedStatus);
            // A decline writes no queue row at all, rather than a row with a failed status.
            Assert.Empty(bl.GetTransactionSummary(Queue, DateTime.Today, DateTime.Today).TransactionQueue.Rows);
        }

        [Fact]
        public void VoidTakesTheSaleOffTheVoidableList()
        {
            CreditCardPostingBL bl = Sale();
            bl.ProcessSale();
            // Filtering by merchant M1 and by an empty merchant list both find the one sale.
            Assert.Single(bl.VoidableTransList(Queue, DateTime.Today, new[] { "M1" }, 3).Rows);
            Assert.Single(bl.VoidableTransList(Queue, DateTime.Today, new string[0], 3).Rows);
            bl.TypeOfTransaction = CreditCardTransType.CreditCardVoid;
            Assert.Equal(ProcessStatus.Authorized, bl.ProcessVoid());
            Assert.Equal("V", QueueRow(bl)["TransType"]);
            Assert.Empty(bl.VoidableTransList(Queue, DateTime.Today, new[] { "M1" }, 3).Rows);
            // A second void of the same sale is answered with NotAuthorized.
            Assert.Equal(ProcessStatus.NotAuthorized, bl.ProcessVoid());
        }

        [Fact]
        public void RefundOfARefundableSaleIsReported()
        {
            CreditCardPostingBL sale = Sale();
            sale.ProcessSale();
            DataRow listed = sale.RefundableTransList(Queue, DateTime.Today.AddDays(1), DateTime.Today, new[] { "M1" }, 3).Rows[0];

            // A second object, not the one that made the sale, does the refund, knowing the sale
            // only through the listed ID and AuthTransNo.
            CreditCardPostingBL bl = Sale();
            bl.TypeOfTransaction = CreditCardTransType.CreditCardCredit;
            bl.DBInternalId = Convert.ToInt32(listed["ID"]);
            bl.TransactionId = Convert.ToInt32(listed["AuthTransNo"]);
            bl.RefundAmount = 10.00m;
            Assert.Equal(ProcessStatus.Authorized, bl.ProcessRefund());
            // The sale row's EffAmt drops by the refund: 25.00 - 10.00 = 15.00.
            Assert.Equal(15.00m, QueueRow(bl)["EffAmt"]);
            DataRow credit = bl.GetCreditTransList(DateTime.Today, DateTime.Today).TransCreditReport.Rows[0];
            Assert.Equal(10.00m, credit["RefundAmount"]);
            // After a refund, CreditTransactionStatus holds the credit's ID, and the report lists
            // it as CreditTransNo, compared here as a string.
            Assert.Equal(bl.CreditTransactionStatus.CreditID.ToString(), credit["CreditTransNo"]);
        }

        [Fact]
        public void CardOnFileIsKeptEditedUsedAndMarkedInactive()
        {
            CreditCardPostingBL bl = Sale();
            // NSP set to the namespace name becomes the suffix of the profile's RefID, giving
            // 1234-<namespace> as checked below.
            bl.NSP = _db.Directory;
            Assert.True(bl.CardOnFileCreateOrEditProfile("1234", true));
            bl.Address = "2 Oak Ave";
            // A second call with true edits the existing profile instead of adding one; the new
            // address is read back below.
            Assert.True(bl.CardOnFileCreateOrEditProfile("1234", true));
            CardOnFileInfo card = bl.CardOnFileGetProfile("1234");
            // Only the last four digits of the card number come back in clear.
            Assert.Equal("************1111", card.CardNumber);
            Assert.Equal("2 Oak Ave", card.BillingAddress);
            Assert.Equal("1234-" + _db.Directory, card.RefID);

            // An empty swipe carries no card data, so this sale can succeed only by charging the
            // stored profile that CardOnFileID selects.
            CreditCardPostingBL onFile = Sale("");
            onFile.UseCardOnFile = true;
            onFile.CardOnFileID = card.ID;
            Assert.Equal(ProcessStatus.Success, onFile.ProcessSale());
            Assert.Equal(onFile.TransactionId.ToString(), QueueRow(onFile)["AuthTransNo"]);

            Assert.True(bl.CardOnFileMarkInactive("1234"));
            Assert.True(bl.CardOnFileGetProfile("1234").Inactive);
            // Once its profile is marked inactive, the same card-on-file sale is refused with
            // NotAuthorized.
            Assert.Equal(ProcessStatus.NotAuthorized, onFile.ProcessSale());
        }

        [Fact]
        public void AccountCheckFindsOnlyExistingAccounts()
        {
            CreditCardPostingBL bl = Sale();
            Assert.True(bl.IsAccountValid());
            bl.Account = "999";
            Assert.False(bl.IsAccountValid());
        }

        [Fact]
        public void ListsRejectATableNameThatIsNotAnIdentifier()
        {
            // The semicolon and the word after it make the table name fail the identifier check,
            // so the call throws ArgumentException.
            Assert.Throws<ArgumentException>(() => Sale().VoidableTransList(Queue + ";DROP", DateTime.Today, null, 0));
        }

        [Fact]
        public void IntegratedModeReportsTheMissingEliteLibrary()
        {
            CreditCardPostingBL bl = Sale();
            bl.IntegratedMode = true;
            // In integrated mode the library named in the message cannot be used here, so queuing
            // fails with QueueFailed and ErrorMessage names that library.
            Assert.Equal(ProcessStatus.QueueFailed, bl.ProcessSale());
            Assert.Contains("MedicsElite", bl.ErrorMessage);
        }

        [Fact]
        public void CurrentStateIsWrittenAsXml()
        {
            CreditCardPostingBL bl = Sale();
            bl.ProcessSale();
            // A uniquely named temporary folder keeps this test's .cdt file apart from any other.
            string folder = Path.Combine(Path.GetTempPath(), "cdt" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            bl.LogCurrentState(folder);
            // The file may land inside the folder or beside it, with the folder's name as a
            // prefix; both places are searched, and Single demands exactly one .cdt file.
            string file = Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(folder) + "*.cdt")
                .Concat(Directory.GetFiles(folder, "*.cdt")).Single();
            using (FileStream stream = File.OpenRead(file))
            {
                var saved = (CreditCardPostingBL)new XmlSerializer(typeof(CreditCardPostingBL)).Deserialize(stream);
                // The state comes back through XmlSerializer: the TransID in CardTransactionStatus
                // matches the sale's TransactionId, and Amount is the 25.00 sale.
                Assert.Equal(bl.TransactionId, saved.CardTransactionStatus.TransID);
                Assert.Equal(25.00m, saved.Amount);
            }
            File.Delete(file);
            Directory.Delete(folder);
        }

        [Fact]
        public void GatewayErrorDumpHoldsTheTransaction()
        {
            CreditCardPostingBL bl = Sale();
            Assert.Equal(ProcessStatus.Success, bl.ProcessSale());
            // The library's Settings class is not public, so reflection reaches its Default
            // instance to swap the gateway URL.
            var settings = (ApplicationSettingsBase)typeof(CreditCardPostingBL).Assembly
                .GetType("Quatezo.CreditCardProcess.Properties.Settings").GetProperty("Default").GetValue(null);
            const string Url = "Quatezo_CreditCardProcess_com_primerchants_CreditCardService_CreditCard";
            object gateway = settings[Url];
            // Port 1 on loopback is expected to refuse the connection, which makes the void fail
            // with Failed; the finally block restores the real URL so later tests still reach the
            // gateway.
            settings[Url] = "http://127.0.0.1:1/CreditCard.asmx";
            try
            {
                bl.TypeOfTransaction = CreditCardTransType.CreditCardVoid;
                Assert.Equal(ProcessStatus.Failed, bl.ProcessVoid());
            }
            finally
            {
                settings[Url] = gateway;
            }
            // The library's Url evidence picks the machine- and assembly-scoped isolated store
            // where the error dump is expected.
            object library = typeof(CreditCardPostingBL).Assembly.Evidence.Cast<object>().OfType<Url>().Single();
            using (IsolatedStorageFile store = IsolatedStorageFile.GetStore(IsolatedStorageScope.Machine | IsolatedStorageScope.Assembly, null, library))
            {
                // Max takes the greatest .cdt name in ordinal order, which is taken as the newest
                // dump.
                string dump = "Quatezo\\" + store.GetFileNames("Quatezo\\*.cdt").Max();
                using (var stream = new IsolatedStorageFileStream(dump, FileMode.Open, store))
                {
                    var saved = (CreditCardPostingBL)new XmlSerializer(typeof(CreditCardPostingBL)).Deserialize(stream);
                    // The dump holds the object of the failed void, so its TransactionId is the
                    // sale's. Deleting the file keeps dumps from piling up in the machine store.
                    Assert.Equal(bl.TransactionId, saved.TransactionId);
                }
                store.DeleteFile(dump);
            }
        }

        [Fact]
        public void MerchantAndSelectionRecordsAreSavedLoadedAndDeleted()
        {
            SaveLoadAndDeleteMerchantRecords(new PaymentGatewayManager(_db, "MedicsElite.PaymentGateway", "MedicsElite.PaymentGatewaySelection"), _db);
        }

        [Fact]
        public void EveryMerchantAndRuleIsLoadedFoundAndSorted()
        {
            PaymentGatewayManager manager = new PaymentGatewayManager(_db, "MedicsElite.PaymentGateway", "MedicsElite.PaymentGatewaySelection");
            // Merchants are saved out of code order (M3, M1, M2), so the selection indexes show
            // saving order and Sort has something to reorder.
            foreach (string code in new[] { "M3", "M1", "M2" })
            {
                PaymentGatewayInfo merchant = manager.CreateNewGatewayInfo();
                merchant.MerchantCode = merchant.MerchantId = merchant.RegKey = code;
                Assert.True(merchant.SaveRecord(_db));
                PaymentGatewaySelection rule = manager.CreateNewGatewaySelection();
                rule.MerchantCode = code;
                rule.UserName = "user" + code;
                Assert.True(rule.SaveRecord(_db));
            }
            manager.LoadRecord();
            Assert.Equal(3, manager.GatewayList.DataSource.Count);
            Assert.Equal(3, manager.GatwaySelectionList.DataSource.Count);
            PaymentGatewayInfo wanted = manager.CreateNewGatewayInfo();
            wanted.MerchantCode = "M2";
            Assert.True(manager.GatewayList.SelectObject(wanted));
            // SelectObject matches on MerchantCode: M2 was saved third, so its index is 2, and M3
            // was saved first, so its index is 0.
            Assert.Equal(2, manager.GatewayList.SelectedIndex);
            wanted.MerchantCode = "M3";
            Assert.True(manager.GatewayList.SelectObject(wanted));
            Assert.Equal(0, manager.GatewayList.SelectedIndex);
            manager.GatewayList.DataSource.Sort();
            // Each entry prints as "code - id", and here every id equals its code; after Sort the
            // list runs M1, M2, M3.
            Assert.Equal("M1 - M1,M2 - M2,M3 - M3", string.Join(",", manager.GatewayList.DataSource));
        }

        /// <summary>
        /// Shared with the comm test. It saves one merchant and one rule, loads them and finds the
        /// rule by user name. It then edits the merchant through that rule and deletes the rule.
        /// Finally it reloads and deletes the merchant, so both tables end empty.
        /// </summary>
        internal static void SaveLoadAndDeleteMerchantRecords(PaymentGatewayManager manager, Database db)
        {
            PaymentGatewayInfo merchant = manager.CreateNewGatewayInfo();
            merchant.MerchantId = "7777";
            merchant.RegKey = "KEY";
            merchant.MerchantCode = "M1";
            Assert.True(merchant.SaveRecord(db));
            PaymentGatewaySelection rule = manager.CreateNewGatewaySelection();
            rule.MerchantCode = "M1";
            rule.UserName = "bob";
            Assert.True(rule.SaveRecord(db));

            manager.LoadRecord();
            Assert.Equal("M1 - 7777", manager.GatewayList.DataSource.Single().ToString());
            PaymentGatewaySelection found = manager.FindGatewaySelection(0, "bob", "");
            Assert.Equal("User - bob", found.ToString());
            PaymentGatewayInfo info = manager.GetGatewayInfo(found);
            info.MerchantName = "Clinic";
            // Changing MerchantName marks the loaded record as modified, and SaveRecord writes the
            // change.
            Assert.True(info.IsModified());
            Assert.True(info.SaveRecord(db));
            Assert.True(found.DeleteRecord(db));

            manager.LoadRecord();
            // The reload shows the renamed merchant and no rules left after the delete.
            Assert.Equal("Clinic", ((PaymentGatewayInfo)manager.GatewayList.DataSource.Single()).MerchantName);
            Assert.Empty(manager.GatwaySelectionList.DataSource);
            Assert.True(((PaymentGatewayInfo)manager.GatewayList.DataSource[0]).DeleteRecord(db));
        }
    }
}
