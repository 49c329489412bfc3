/*
 * Runs the credit card business object with UseComm switched on against a separate server process
 * and checks that sales, voids, refunds, account checks and merchant records land in the same
 * tables the SQL path uses. The class fixture starts that process once per test class on a free
 * loopback port and points it at a namespace of its own. Before each test, the constructor empties
 * the queue and both gateway tables. Tests build their objects through
 * QuatezoCreditCardProcessTests.NewSale and read results back through its QueueRow. They compare
 * what the comm path wrote with what a plain SQL object then sees.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Quatezo.CreditCardProcess;
using Quatezo.Data;
using Xunit;

namespace CSharpTests
{
    /// <summary>Runs the MUMPS stand-in on a free port over the Cache stand-in's data of a namespace of its own.</summary>
    public sealed class CreditCardServerStandIn : IDisposable
    {
        /// <summary>
        /// The GUID after the C prefix gives this fixture a namespace of its own, apart from the
        /// T-prefixed namespaces of the SQL tests.
        /// </summary>
        public readonly Database Db = new Database("127.0.0.1", 1972, "C" + Guid.NewGuid().ToString("N"), "", "");
        public readonly int Port;
        readonly Process _process;

        public CreditCardServerStandIn()
        {
            // Binding to port 0 lets the operating system pick a free port, which is read back and
            // then released so the child process can bind it.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            Port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MumpsStandIn.exe");
            // The arguments are the quoted executable path (so spaces survive), the port, 600, and
            // a database location built from the same server, port and namespace as Db, so the
            // server and the tests' SQL helpers work on one store.
            _process = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + Port + " 600 cache=127.0.0.1:1972:" + Db.Directory)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            });
            // Blocks until the child writes its first line or closes its output; that line is used
            // as the signal that the server is up before any test connects.
            _process.StandardOutput.ReadLine();
        }

        public void Dispose()
        {
            _process.Kill();
        }
    }

    /// <summary>
    /// Joining the Payment gateway collection makes xUnit run these tests one after another with
    /// the SQL tests and share their PaymentGatewayStandIn fixture.
    /// </summary>
    [Collection("Payment gateway")]
    public class QuatezoCreditCardCommTests : IClassFixture<CreditCardServerStandIn>
    {
        const string Queue = QuatezoCreditCardProcessTests.Queue;
        readonly CreditCardServerStandIn _server;

        /// <summary>
        /// xUnit builds a new instance for every test, so these deletes run before each one and no
        /// rows carry over between tests in this class.
        /// </summary>
        public QuatezoCreditCardCommTests(CreditCardServerStandIn server)
        {
            _server = server;
            QuatezoCreditCardProcessTests.Sql(server.Db, "DELETE FROM " + Queue);
            QuatezoCreditCardProcessTests.Sql(server.Db, "DELETE FROM MedicsElite.PaymentGateway");
            QuatezoCreditCardProcessTests.Sql(server.Db, "DELETE FROM MedicsElite.PaymentGatewaySelection");
        }

        CreditCardPostingBL SqlSale()
        {
            return QuatezoCreditCardProcessTests.NewSale(_server.Db);
        }

        /// <summary>A sale as 007 makes it with UseComm.</summary>
        CreditCardPostingBL CommSale()
        {
            CreditCardPostingBL bl = SqlSale();
            // Points the object at the fixture's server on the port it picked; setting UseComm
            // then sends the calls through that server.
            bl.UpdateCommConnection("127.0.0.1", _server.Port.ToString(), "tester", "3", "3", 10);
            bl.UseComm = true;
            return bl;
        }

        [Fact]
        public void SaleIsQueuedAndPostedThroughTheServer()
        {
            CreditCardPostingBL bl = CommSale();
            Assert.Equal(ProcessStatus.Success, bl.ProcessSale());
            // The row is read back through a plain SQL object, which shows the server wrote it
            // where the SQL path looks; the ID comparison shows both readers see the same row.
            DataRow row = QuatezoCreditCardProcessTests.QueueRow(SqlSale());
            Assert.Equal(1, row["Posted"]);
            Assert.Equal(3, row["Entity"]);
            Assert.Equal(bl.TransactionId.ToString(), row["AuthTransNo"]);
            Assert.Equal(row["ID"], QuatezoCreditCardProcessTests.QueueRow(bl)["ID"]);
        }

        [Fact]
        public void SaleMadeThroughSqlIsVoidedThroughTheServer()
        {
            SqlSale().ProcessSale();
            CreditCardPostingBL bl = CommSale();
            // The sale is made over SQL and voided over comm. Single fails unless exactly one
            // voidable row exists for merchant M1 and entity 3, and the next line checks that an
            // empty merchant list finds that same row.
            DataRow listed = bl.VoidableTransList(Queue, DateTime.Today, new[] { "M1" }, 3).Rows.Cast<DataRow>().Single();
            Assert.Single(bl.VoidableTransList(Queue, DateTime.Today, new string[0], 3).Rows);
            bl.DBInternalId = Convert.ToInt32(listed["ID"]);
            bl.TransactionId = Convert.ToInt32(listed["AuthTransNo"]);
            bl.TypeOfTransaction = CreditCardTransType.CreditCardVoid;
            // A successful void answers Authorized, not Success; afterwards the sale drops off the
            // voidable list and its TransType reads V.
            Assert.Equal(ProcessStatus.Authorized, bl.ProcessVoid());
            Assert.Empty(bl.VoidableTransList(Queue, DateTime.Today, new[] { "M1" }, 3).Rows);
            Assert.Equal("V", QuatezoCreditCardProcessTests.QueueRow(SqlSale())["TransType"]);
        }

        [Fact]
        public void RefundIsMadeAndReportedThroughTheServer()
        {
            CommSale().ProcessSale();
            CreditCardPostingBL bl = CommSale();
            // Tomorrow and then today are passed as the two dates; row 0 is the sale just made,
            // and its ID and AuthTransNo tie the refund to it.
            DataRow listed = bl.RefundableTransList(Queue, DateTime.Today.AddDays(1), DateTime.Today, new[] { "M1" }, 3).Rows[0];
            bl.TypeOfTransaction = CreditCardTransType.CreditCardCredit;
            bl.DBInternalId = Convert.ToInt32(listed["ID"]);
            bl.TransactionId = Convert.ToInt32(listed["AuthTransNo"]);
            bl.RefundAmount = 10.00m;
            Assert.Equal(ProcessStatus.Authorized, bl.ProcessRefund());
            // The sale row's EffAmt is reduced by the refund: 25.00 - 10.00 = 15.00.
            Assert.Equal(15.00m, QuatezoCreditCardProcessTests.QueueRow(bl)["EffAmt"]);
            DataRow credit = bl.GetCreditTransList(DateTime.Today, DateTime.Today).TransCreditReport.Rows[0];
            Assert.Equal(10.00m, credit["RefundAmount"]);
            Assert.Equal(listed["ID"], credit["SaleID"].ToString());
            // The credit row written over comm is the same one a plain SQL object reports.
            Assert.Equal(credit["ID"], SqlSale().GetCreditTransList(DateTime.Today, DateTime.Today).TransCreditReport.Rows[0]["ID"]);
        }

        [Fact]
        public void AccountCheckAsksTheServer()
        {
            Assert.True(CommSale().IsAccountValid());
        }

        [Fact]
        public void ServerErrorAnswersGiveTheFailures()
        {
            CreditCardPostingBL bl = CommSale();
            // NewSale inserts only account 1234, so 999 fails the account check, and the sale then
            // ends as PostingFailed.
            bl.Account = "999";
            Assert.False(bl.IsAccountValid());
            Assert.Equal(ProcessStatus.PostingFailed, bl.ProcessSale());
        }

        [Fact]
        public void MerchantAndSelectionRecordsAreSavedLoadedAndDeletedThroughTheServer()
        {
            // The true flag and the business object's PremCommServer are passed so the manager
            // works through the server; the shared helper then runs the same steps as the SQL
            // test.
            PaymentGatewayManager manager = new PaymentGatewayManager(_server.Db, "MedicsElite.PaymentGateway",
                "MedicsElite.PaymentGatewaySelection", true, CommSale().PremCommServer);
            QuatezoCreditCardProcessTests.SaveLoadAndDeleteMerchantRecords(manager, _server.Db);
        }
    }
}
