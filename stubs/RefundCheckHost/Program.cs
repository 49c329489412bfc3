// Stand-in for the practice program that shows 018's refund check dialog (it is not in the repo). It does the host's
// part: reads a RefundUIArgument file, points the refund manager at the database with UpdateDatabaseSetting, builds
// the records to pay and shows RefundPrintForm; then it prints each record. The practice data the dialog needs is
// put in the database from practice.sql first.
//   mono RefundCheckHost.exe <argument file> [<pay-to code>:<amount>:<charge id> ...]
// Each <pay-to code>:<amount>:<charge id> is a refund check to pay from the argument's account; with
// <Reprint>true</Reprint> the account's posted refund checks are shown instead, to reprint.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using InterSystems.Data.CacheClient;
using Quatezo.Data;
using Quatezo.MedicsElite.BusinessLayer;
using RefundCheckUI;

namespace RefundCheckHost
{
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            RefundUIArgument argument;
            using (StreamReader file = File.OpenText(args[0]))
                argument = (RefundUIArgument)new XmlSerializer(typeof(RefundUIArgument)).Deserialize(file);
            argument.UpdateDatabaseSetting();

            Database database = new Database(argument.Server, argument.Port, argument.Namespace, argument.DBUserName, argument.DBPassword);
            List<RefundRecord> records;
            using (CacheConnection connection = database.GetConnection())
            {
                connection.Open();
                using (CacheCommand command = connection.CreateCommand())
                {
                    command.CommandText = string.Join("\n", File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "practice.sql"))
                        .Where(line => !line.StartsWith("--")));
                    command.ExecuteNonQuery();
                }
                records = argument.IsReprint
                    ? PostedRefunds(connection, argument)
                    : args.Skip(1).Select(check => NewRefund(argument, check)).ToList();
            }

            Application.EnableVisualStyles();
            using (RefundPrintForm form = new RefundPrintForm(records, argument.IsReprint))
                Console.WriteLine(form.ShowDialog());
            foreach (RefundRecord record in records)
                Console.WriteLine("account {0} code {1} refund {2} check {3} amount {4:0.00} printed {5:yyyy-MM-dd}", record.Account,
                    record.RefundCode, record.RefundNumber, record.CheckNumber, record.TotalRefundAmount, record.PrintedDate);
            return 0;
        }

        /// <summary>A refund check to pay from "payTo:amount:chargeId".</summary>
        static RefundRecord NewRefund(RefundUIArgument argument, string check)
        {
            string[] parts = check.Split(':');
            RefundRecord record = new RefundRecord
            {
                Entity = argument.Entity,
                Account = argument.Account,
                PayTo = new PayToInfo { Code = parts[0] },
                RefundDate = DateTime.Today,
            };
            record.Allocation.Add(new RefundAllocation
            {
                ChargeLink = int.Parse(parts[2], CultureInfo.InvariantCulture),
                Amount = decimal.Parse(parts[1], CultureInfo.InvariantCulture),
            });
            return record;
        }

        /// <summary>The account's posted refund checks with their allocations.</summary>
        static List<RefundRecord> PostedRefunds(CacheConnection connection, RefundUIArgument argument)
        {
            List<RefundRecord> records = new List<RefundRecord>();
            using (CacheCommand command = connection.CreateCommand())
            {
                command.CommandText = "SELECT refundNumber, refundCode, refundDate, checkNumber, payTo, printedDate" +
                    " FROM MedicsElite.RefundCheck WHERE entity = ? AND account = ? ORDER BY refundNumber";
                command.Parameters.Add("entity", CacheDbType.Int).Value = argument.Entity;
                command.Parameters.Add("account", CacheDbType.Int).Value = argument.Account;
                using (CacheDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.Default))
                {
                    while (reader.Read())
                        records.Add(new RefundRecord
                        {
                            Entity = argument.Entity,
                            Account = argument.Account,
                            RefundNumber = Convert.ToInt32(reader["refundNumber"]),
                            RefundCode = Convert.ToString(reader["refundCode"]),
                            RefundDate = Convert.ToDateTime(reader["refundDate"], CultureInfo.InvariantCulture),
                            CheckNumber = Convert.ToUInt64(reader["checkNumber"], CultureInfo.InvariantCulture),
                            PayTo = new PayToInfo { Code = Convert.ToString(reader["payTo"]) },
                            PrintedDate = reader["printedDate"] is DBNull ? (DateTime?)null : Convert.ToDateTime(reader["printedDate"], CultureInfo.InvariantCulture),
                        });
                }
            }
            foreach (RefundRecord record in records)
            {
                using (CacheCommand command = connection.CreateCommand())
                {
                    command.CommandText = "SELECT chargeLink, amount FROM MedicsElite.RefundAllocation WHERE refundNumber = ?";
                    command.Parameters.Add("refundNumber", CacheDbType.Int).Value = record.RefundNumber;
                    using (CacheDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.Default))
                    {
                        while (reader.Read())
                            record.Allocation.Add(new RefundAllocation
                            {
                                ChargeLink = Convert.ToInt32(reader["chargeLink"]),
                                Amount = Convert.ToDecimal(reader["amount"], CultureInfo.InvariantCulture),
                            });
                    }
                }
            }
            return records;
        }
    }
}
