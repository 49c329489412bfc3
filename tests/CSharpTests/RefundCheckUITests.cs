using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using InterSystems.Data.CacheClient;
using Quatezo.Data;
using Quatezo.MedicsElite.BusinessLayer;
using RefundCheckUI;
using Xunit;

namespace CSharpTests
{
    // Printing shows a status window that another test's dialog loop would take for its own.
    [CollectionDefinition("Printing", DisableParallelization = true)]
    public class PrintingCollection { }

    [Collection("Printing")]
    public class RefundCheckUITests
    {
        static T Item<T>(RefundPrintForm form, string name)
        {
            return (T)typeof(RefundPrintForm).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>
        /// As a host does it: connects to a new database holding account 1234, refund code RP and check form CHK,
        /// read in local mode. Returns the settings, to be reloaded afterwards.
        /// </summary>
        static ApplicationSettingsBase Practice()
        {
            RefundUIArgument argument = new RefundUIArgument
            {
                Entity = 1, Account = 1234, Server = "127.0.0.1", Port = 1972,
                Namespace = "T" + Guid.NewGuid().ToString("N"), AppUser = "tester"
            };
            argument.UpdateDatabaseSetting();

            using (CacheConnection connection = new Database(argument.Server, argument.Port, argument.Namespace, "", "").GetConnection())
            using (CacheCommand command = connection.CreateCommand())
            {
                connection.Open();
                command.CommandText = "INSERT INTO MedicsElite.Account (account, name) VALUES (1234, 'DOE');" +
                    "INSERT INTO MedicsElite.CreditCode (code, codeType, description, payTo, isDefault) VALUES ('RP', 'R', 'Refund', 'P', 1);" +
                    "INSERT INTO MedicsElite.FormCode (entity, code, formType, description, fileName) VALUES (1, 'CHK', 'R', 'Check', 'RefundCheck_Report1.rdlc')";
                command.ExecuteNonQuery();
            }
            // The test host's program folder is the SDK's, so the check form is read in local mode, from the
            // common application data folder.
            string reports = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Corvale", "Report");
            Directory.CreateDirectory(reports);
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports", "RefundCheck_Report1.rdlc"),
                Path.Combine(reports, "RefundCheck_Report1.rdlc"), true);
            ApplicationSettingsBase settings = (ApplicationSettingsBase)typeof(RefundPrintForm).Assembly
                .GetType("RefundCheckUI.Properties.Settings").GetProperty("Default").GetValue(null);
            settings["UseLocalMode"] = true;
            return settings;
        }

        static List<RefundRecord> Checks()
        {
            return new[] { 25.00m, 40.00m }.Select((amount, i) => new RefundRecord
            {
                Entity = 1, Account = 1234, PayTo = new PayToInfo { Code = "P" }, RefundDate = DateTime.Today,
                Allocation = { new RefundAllocation { ChargeLink = 501 + i, Amount = amount } }
            }).ToList();
        }

        /// <summary>
        /// Apply numbers the checks from 1001 and Post &amp; Print, answering Yes and the print dialog's OK, posts
        /// each check and prints it on its own page (each printed page is recorded). Needs a printer (the PDF
        /// printer of cups-pdf).
        /// </summary>
        [Fact]
        public void PostAndPrintPostsAndPrintsEachNumberedCheck()
        {
            ApplicationSettingsBase settings = Practice();
            List<RefundRecord> records = Checks();

            using (RefundPrintForm form = new RefundPrintForm(records, false))
            {
                form.Shown += delegate
                {
                    Item<ToolStripTextBox>(form, "tsTxtCheckNo").Text = "1001";
                    Item<ToolStripButton>(form, "tsApply").PerformClick();
                    using (Timer answer = new Timer { Interval = 200 })
                    {
                        answer.Tick += delegate
                        {
                            foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f != form && !f.InvokeRequired).ToList())
                                dialog.AcceptButton.PerformClick();
                        };
                        answer.Start();
                        Item<ToolStripButton>(form, "tsSavePrint").PerformClick();
                    }
                    form.Close();
                };
                Assert.Equal(DialogResult.Yes, form.ShowDialog());
            }
            settings.Reload();

            Assert.Equal(new ulong[] { 1001, 1002 }, records.Select(r => r.CheckNumber));
            Assert.All(records, r => Assert.NotEqual(0, r.RefundNumber));
            Assert.All(records, r => Assert.Equal(DateTime.Today, r.PrintedDate));
        }

        /// <summary>
        /// In reprint mode only a ticked Reprint box selects a check: clicking into a row's code cell and leaving it
        /// does not.
        /// </summary>
        [Fact]
        public void ReprintSelectsOnlyTickedChecks()
        {
            ApplicationSettingsBase settings = Practice();
            List<RefundRecord> records = Checks();
            records[1].IsSelectedToPrint = true; // its Reprint box ticked
            using (RefundPrintForm form = new RefundPrintForm(records, true))
            {
                form.Shown += delegate
                {
                    DataGridView grid = Item<DataGridView>(form, "dataGridView1");
                    grid.CurrentCell = grid.Rows[0].Cells["RefundCode"];
                    grid.BeginEdit(true);
                    grid.CurrentCell = grid.Rows[1].Cells["RefundCode"];
                    form.Close();
                };
                form.ShowDialog();
            }
            settings.Reload();
            Assert.Equal(new[] { false, true }, records.Select(r => r.IsSelectedToPrint));
        }

        [Fact]
        public void CloneKeepsTheNegativeChargeBalanceOption()
        {
            RefundSearchOptions options = new RefundSearchOptions { IncludeNegChargeBal = false };
            Assert.False(((RefundSearchOptions)options.Clone()).IncludeNegChargeBal);
        }
    }
}
