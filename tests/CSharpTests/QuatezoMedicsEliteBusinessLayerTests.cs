/*
 * Tests RefundCheckManager on entity 3 of a new namespace: listing refund codes and check forms,
 * validating a refund's account, code and pay-to, posting refunds with their allocations,
 * recording check prints, and filling default refund codes. The constructor seeds the account,
 * credit codes and form codes with one multi-statement INSERT, which each test then reads through
 * the manager. Query runs any statement into a DataTable; it is used both for seeding and for
 * reading back the rows the manager wrote. Refund builds a refund of 10.00 + 5.50 = 15.50 on code
 * RP, split over charges 501 and 502.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using InterSystems.Data.CacheClient;
using Quatezo.Data;
using Quatezo.MedicsElite.BusinessLayer;
using Xunit;

namespace CSharpTests
{
    public class QuatezoMedicsEliteBusinessLayerTests
    {
        /// <summary>
        /// The R prefix plus a GUID gives each test instance a new namespace, so the seeded rows
        /// are the only ones it sees.
        /// </summary>
        readonly Database _db = new Database("127.0.0.1", 1972, "R" + Guid.NewGuid().ToString("N"), "", "");
        readonly RefundCheckManager _manager = new RefundCheckManager();
        static readonly PayToInfo Patient = new PayToInfo { Code = "P", Name = "DOE" };

        /// <summary>Entity 3 of a new practice database: account 1234, refund codes RP (patient, default), RI
        /// (insurance, default), RX (inactive), payment code PAY, and refund check form CHK.</summary>
        public QuatezoMedicsEliteBusinessLayerTests()
        {
            // The entity 3 passed here is the one whose CHK form the list must return; CHK4
            // belongs to entity 4 and STM has another form type, so both must be left out.
            _manager.UpdateDbConnection(_db.Server, _db.Port, _db.Directory, "", "", "tester", 3);
            Query("INSERT INTO MedicsElite.Account(account, name) VALUES(1234, 'DOE');" +
                "INSERT INTO MedicsElite.CreditCode(code, codeType, description, payTo, isDefault, inactive) VALUES" +
                " ('RP', 'R', 'Refund patient', 'P', 1, 0), ('RI', 'R', 'Refund insurance', 'I', 1, 0)," +
                " ('RX', 'R', 'Old refund', '', 0, 1), ('PAY', 'P', 'Payment', '', 0, 0);" +
                "INSERT INTO MedicsElite.FormCode(entity, code, formType, description, fileName) VALUES" +
                " (3, 'CHK', 'R', 'Refund check', 'RefundCheck.rdlc'), (3, 'STM', 'S', 'Statement', 'Statement.rdlc')," +
                " (4, 'CHK4', 'R', 'Check of entity 4', 'Check4.rdlc')");
        }

        /// <summary>
        /// Fill is used rather than ExecuteNonQuery so one helper also returns rows for SELECTs;
        /// for inserts the returned table is empty.
        /// </summary>
        DataTable Query(string sql)
        {
            using (CacheConnection conn = _db.GetConnection())
            using (CacheCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                cmd.CommandText = sql;
                DataTable table = new DataTable();
                new CacheDataAdapter(cmd).Fill(table);
                return table;
            }
        }

        RefundRecord Refund()
        {
            // The check number is fixed at 1001, and RefundNumber is left for posting to assign.
            RefundRecord record = new RefundRecord { Entity = 3, Account = 1234, RefundCode = "RP", PayTo = Patient, RefundDate = DateTime.Today, CheckNumber = 1001 };
            record.Allocation.Add(new RefundAllocation { ChargeLink = 501, Amount = 10.00m });
            record.Allocation.Add(new RefundAllocation { ChargeLink = 502, Amount = 5.50m });
            return record;
        }

        [Fact]
        public void RefundCodesAndCheckFormsOfTheEntity()
        {
            // The inactive code RX is listed only when the flag is true, the codes come back in
            // code order (RI before RP), and PAY, whose type is P, does not appear at all.
            Assert.Equal(new[] { "RI", "RP" }, _manager.GetCreditCodeByType("R", false).Select(c => c.Code));
            Assert.Equal(new[] { "RI", "RP", "RX" }, _manager.GetCreditCodeByType("R", true).Select(c => c.Code));
            FormCode form = Assert.Single(_manager.GetRefundCheckForms(_manager.CurrentEntity));
            Assert.Equal("CHK Refund check RefundCheck.rdlc", form.Code + " " + form.Description + " " + form.FileName);
        }

        [Fact]
        public void PayToCodeIsValidatedAgainstAccountCodeAndPayTo()
        {
            // RP is payable to P, which matches Patient, so this call does not throw. Each later
            // call throws InvalidOperationException whose message names the problem: a code
            // payable to I, a non-refund code, an inactive code, or an unknown account.
            _manager.ValidateRefundPayToCode(1234, "RP", Patient);
            Assert.Contains("payable to I", Assert.Throws<InvalidOperationException>(() => _manager.ValidateRefundPayToCode(1234, "RI", Patient)).Message);
            Assert.Contains("PAY is not a refund", Assert.Throws<InvalidOperationException>(() => _manager.ValidateRefundPayToCode(1234, "PAY", Patient)).Message);
            Assert.Contains("RX is not a refund", Assert.Throws<InvalidOperationException>(() => _manager.ValidateRefundPayToCode(1234, "RX", Patient)).Message);
            Assert.Contains("Account 99", Assert.Throws<InvalidOperationException>(() => _manager.ValidateRefundPayToCode(99, "RP", Patient)).Message);
        }

        [Fact]
        public void PostingGivesTheRefundItsNumberWithItsAllocations()
        {
            RefundRecord first = Refund(), second = Refund();
            _manager.PostRefundCheckTransaction(first);
            _manager.PostRefundCheckTransaction(second);
            // Posting assigns consecutive refund numbers, so the second is the first plus one.
            Assert.Equal(first.RefundNumber + 1, second.RefundNumber);
            DataRow row = Query("SELECT * FROM MedicsElite.RefundCheck WHERE refundNumber = " + second.RefundNumber).Rows[0];
            // The stored amount is the sum of the allocations: 10.00 + 5.50 = 15.5.
            Assert.Equal("3 1234 RP 1001 P 15.5", string.Join(" ", row["entity"], row["account"], row["refundCode"], row["checkNumber"], row["payTo"], row["amount"]));
            // Each allocation is stored under the refund's number with its charge link, read back
            // as longs in the order they were added.
            Assert.Equal(new object[] { 501L, 502L }, Query("SELECT chargeLink FROM MedicsElite.RefundAllocation WHERE refundNumber = "
                + second.RefundNumber).Rows.Cast<DataRow>().Select(r => r[0]));
        }

        [Fact]
        public void PrintOfAPostedRefundIsRecordedAndAnUnpostedOneRefused()
        {
            RefundRecord record = Refund();
            _manager.PostRefundCheckTransaction(record);
            // The first print passes false. The second passes true with check number 2001, so the
            // row ends with that number, a reprint count of 1 and today as printedDate.
            _manager.PostRefundCheckReprint(record, false);
            record.CheckNumber = 2001;
            _manager.PostRefundCheckReprint(record, true);
            Assert.Equal(DateTime.Today, record.PrintedDate);
            DataRow row = Query("SELECT * FROM MedicsElite.RefundCheck WHERE refundNumber = " + record.RefundNumber).Rows[0];
            Assert.Equal("2001 1", row["checkNumber"] + " " + row["reprintCount"]);
            Assert.Equal(DateTime.Today, row["printedDate"]);
            // A record that was never posted is refused with InvalidOperationException.
            Assert.Throws<InvalidOperationException>(() => _manager.PostRefundCheckReprint(new RefundRecord(), true));
        }

        [Fact]
        public void DefaultCodeForItsPayToIsFilledInWhereThereIsNone()
        {
            List<RefundRecord> records = new List<RefundRecord>
            {
                new RefundRecord { PayTo = Patient },
                new RefundRecord { PayTo = new PayToInfo { Code = "I" } },
                new RefundRecord { PayTo = new PayToInfo { Code = "G" } },
                new RefundRecord { PayTo = Patient, RefundCode = "RX" },
            };
            _manager.UpdateDefaultRefundCode(records);
            Assert.Equal(new[] { "RP", "RI", "", "RX" }, records.Select(r => r.RefundCode));
        }
    }
}
