using Microsoft.Reporting.WinForms;
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Quatezo.MedicsElite.Common {
	/// <summary>
	/// Shows a local report: ChangeReport names its definition and data source, and the report is run when
	/// the form loads.
	/// </summary>
	public class ReportViewForm : Form {

		private ReportViewer reportViewer1;

		public ReportViewForm() {
			InitializeComponent();
		}

		/// <summary>
		/// The records of the report: setting it rebinds every data source of the report to them.
		/// </summary>
		public object DataSource {
			get {
				return this.reportViewer1.LocalReport.DataSources.Count == 0 ? null : this.reportViewer1.LocalReport.DataSources[0].Value;
			}
			set {
				foreach ( ReportDataSource source in this.reportViewer1.LocalReport.DataSources )
					source.Value = value;
			}
		}

		/// <summary>
		/// reportPath is a definition file, or with embeddedResource the name of a report embedded in this
		/// assembly; dataSource replaces the report's data sources.
		/// </summary>
		public void ChangeReport(string reportPath, ReportDataSource dataSource, bool embeddedResource) {
			LocalReport report = this.reportViewer1.LocalReport;
			report.DataSources.Clear();
			report.DataSources.Add(dataSource);
			if ( embeddedResource )
				report.ReportEmbeddedResource = reportPath;
			else
				report.ReportPath = reportPath;
			report.DisplayName = Path.GetFileNameWithoutExtension(reportPath.Replace('\\', '/'));
			this.Text = report.DisplayName;
		}

		private void ReportViewForm_Load(object sender, EventArgs e) {
			this.reportViewer1.RefreshReport();
		}

		private void InitializeComponent() {
			this.reportViewer1 = new ReportViewer();
			this.SuspendLayout();
			this.reportViewer1.Dock = DockStyle.Fill;
			this.reportViewer1.Name = "reportViewer1";
			this.reportViewer1.TabIndex = 0;
			this.ClientSize = new Size(700, 600);
			this.Controls.Add(this.reportViewer1);
			this.Name = "ReportViewForm";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Report";
			this.Load += new EventHandler(this.ReportViewForm_Load);
			this.ResumeLayout(false);
		}
	}
}
