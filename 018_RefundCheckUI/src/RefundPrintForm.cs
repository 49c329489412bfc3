/*
 * A Windows Forms dialog for refund checks. The user gives a list of refund records check numbers
 * and refund credit codes, the dialog posts their transactions, and it prints them as checks
 * through a local ReportViewer report. In reprint mode it prints again only the rows the user
 * ticks. The constructors load credit codes and check form codes from the refund manager. Load
 * binds the caller's RefundRecordList to the grid and loads the report file for the selected form
 * code. The print button fills refundCheckList, which the page-printed handler then reads by page
 * index to record each printed check.
 */
using Quatezo.MedicsElite.BusinessLayer;
using Quatezo.MedicsElite.Common;
using Ascend.Windows.Forms;
using Microsoft.Reporting.WinForms;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Security.Permissions;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Linq;
using System.Drawing.Printing;


namespace RefundCheckUI {
	/// <summary>
	/// A link demand requires each immediate caller to hold unrestricted permission under code
	/// access security.
	/// </summary>
	[SecurityPermissionAttribute(SecurityAction.LinkDemand, Unrestricted = true)]
	public class RefundPrintForm : Form {

		/// <summary>
		/// Feeds the refund code column's drop-down through creditCodebindingSource.
		/// </summary>
		private IList<CreditCodeInfo> creditCodeList; 
		/// <summary>
		/// The records actually sent to the printer. tsSavePrint_Click rebuilds it on each press,
		/// and OnCheckPagePrinted indexes it by page number.
		/// </summary>
		private IList<RefundRecord> refundCheckList;
		/// <summary>
		/// Items of the form code combo. The combo's SelectedIndex is used directly as an index
		/// into this list.
		/// </summary>
		private IList<FormCode> formCodeList;

		/// <summary>
		/// True while Load binds the form code combo. LoadReportForm checks it so that the
		/// SelectedIndexChanged events raised during binding do not load a report.
		/// </summary>
		private bool bInitComboMode;

		/// <summary>
		/// A Report folder under the common application data folder. It is used in local mode and
		/// for the transaction list report.
		/// </summary>
		private string adscommon = string.Format("{0}\\Corvale\\Report", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData));
		private LocalReportPrint _printDocument = new LocalReportPrint();
		private RefundCheckManager _manager = RefundFactory.GetRefundManager();

		#region Public Properties
		public IList<RefundRecord> RefundRecordList {
			get;
			set;
		}

		public bool ReprintMode {
			get;
			set;
		}
		#endregion

		#region Public Members

		/// <summary>
		/// This constructor and the next one leave RefundRecordList null. The caller must assign it
		/// before the form loads, because Load, the grid handlers and the apply and print buttons
		/// all enumerate it.
		/// </summary>
		public RefundPrintForm() { 
			InitializeComponent();
			this.Initialize(false); 
		}

		public RefundPrintForm(bool reprint) 
		{
			InitializeComponent();
			this.Initialize ( reprint );
		}

		/// <summary>
		/// The list is assigned after Initialize, which does not read it.
		/// </summary>
		public RefundPrintForm(IList<RefundRecord> items, bool reprint) {
			InitializeComponent();
			this.Initialize ( reprint );
			this.RefundRecordList = items;
		}
		#endregion

		#region Private Members

		/// <summary>
		/// Runs once per constructor call, so the page-printed handler is subscribed exactly once
		/// per form instance.
		/// </summary>
		void Initialize (bool reprint) 
		{
			// Get the list of refundcheck types
			creditCodeList = _manager.GetCreditCodeByType("R", false);

			// Get the refund check forms available 
			formCodeList = _manager.GetRefundCheckForms(this._manager.CurrentEntity);

			// set the reprint mode
			this.ReprintMode = reprint;

			_printDocument.OnPagePrinted += new EventHandler<PrintedEventArgs> ( this.OnCheckPagePrinted );
		}

		private void OnCheckPagePrinting (object sender, PrintedEventArgs e) {
			if ( this.refundCheckList.Count > e.PrintedPage ) {
				RefundRecord record = this.refundCheckList[e.PrintedPage];
				if ( record != null  && record.RefundNumber == 0 ) {
					try {
						this._manager.PostRefundCheckTransaction ( record );
						e.NeedRefresh = true;
					}
					catch ( InvalidOperationException ioe) {
						Trace.WriteLine(ioe.Message );
						e.Message = ioe.Message;
						e.Cancel = true;
					}
					catch ( Exception ex ) {
						Trace.WriteLine(ex.Message );
						e.Message = ex.Message;
						e.Cancel = true;
					}
				}
			}
		}


		/// <summary>
		/// Called after each printed page. Page n is paired with the nth record of refundCheckList,
		/// and pages past the end of the list are ignored.
		/// </summary>
		private void OnCheckPagePrinted ( object sender, PrintedEventArgs e) {
			if ( this.refundCheckList.Count > e.PrintedPage ) {
				RefundRecord record = this.refundCheckList[e.PrintedPage];
				if ( record != null ) {
					try {
						// Failures are only traced, so one record that cannot be marked as printed
						// does not stop the rest of the print job.
						this._manager.PostRefundCheckReprint ( record, this.ReprintMode );
					}
					catch ( InvalidOperationException ioe) {
						Trace.WriteLine(ioe.Message );
					}
					catch ( Exception ex ) {
						Trace.WriteLine(ex.Message );
					}
				}
			}
		}


		/// <summary>
		/// Binds everything in dependency order. The form codes must exist first, then the combo is
		/// bound with report loading suppressed, then the grid and report get the records, and
		/// finally the report for the selected form is loaded once.
		/// </summary>
		private void RefundPrint_Load(object sender, EventArgs e) {

			Trace.WriteLine(string.Format("Print_Load started {0}", DateTime.Now.ToLongTimeString()));

			// Without a form code no report file can be chosen, so the dialog warns and closes
			// immediately.
			if ( this.formCodeList.Count == 0 ) {
				MessageBox.Show(
					"Please set up the refund check form in the Form Codes and try again", 
					this.Text , 
					MessageBoxButtons.OK,
					MessageBoxIcon.Warning);
				this.Close();
				return;
			}

			Trace.WriteLine(string.Format("Number of forms :{0}", this.formCodeList.Count));

			bInitComboMode = true;
			this.tsFormCodes.ComboBox.DisplayMember = "Code";
			this.tsFormCodes.ComboBox.ValueMember = "Code";
			this.tsFormCodes.ComboBox.DataSource = this.formCodeList;
			// Binds the combo's SelectedValue to the Code of the list's current item, so the combo
			// selection and the list position follow each other.
			this.tsFormCodes.ComboBox.DataBindings.Add ( "SelectedValue", this.formCodeList, "Code");
			bInitComboMode = false;

			this.creditCodebindingSource.DataSource = creditCodeList;

			// Before anything is printed, the report and the grid show the same full record list.
			// tsSavePrint_Click later narrows the report to the print list.
			reportBindingSource.DataSource = refundSelectBindingSource.DataSource = RefundRecordList;
            
			// The reprint checkbox column and the printed date column appear only in reprint mode.
			this.reprintColumn.Visible = this.ReprintMode;
			this.PrintedDateColumn.Visible = this.ReprintMode;

			this.Text = string.Format("{0} [{1}]", this.Text, this.ReprintMode ? "Reprint" : "Print");
			// In reprint mode the code column stays visible but shows no drop-down, the allocation
			// panel is collapsed, and the button reads Reprint.
			if ( this.ReprintMode ) {
				this.RefundCode.DefaultCellStyle.BackColor = Color.Gainsboro;
				this.RefundCode.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
				this.splitContainer1.Panel2Collapsed = this.ReprintMode;
				this.tsSavePrint.Text = "Reprint";
				this.tsSavePrint.ToolTipText = "Reprint the check";
			} 
			// Done explicitly because the binding above happened while bInitComboMode suppressed
			// LoadReportForm.
			this.tsFormCodes_SelectedIndexChanged ( this, null);

			tsViewsButton.Visible = RefundCheckUI.Properties.Settings.Default.EnableViewMenu;
			tsViewSeparator.Visible = RefundCheckUI.Properties.Settings.Default.EnableViewMenu;
			// Runs after the grid is bound to the same list.
			this._manager.UpdateDefaultRefundCode(RefundRecordList);

			Trace.WriteLine(string.Format("Print_Load ended {0}", DateTime.Now.ToLongTimeString()));
		}

		/// <summary>
		/// Swallows any data error the grid raises, such as a combo value missing from the credit
		/// code list, so the grid's default error dialog is not shown.
		/// </summary>
		private void dataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e) {
			e.Cancel = true;
		}

		/// <summary>
		/// Loads the allocations of the record at the same index of RefundRecordList into the lower
		/// read-only grid. The header row (-1) is skipped.
		/// </summary>
		void dataGridView1_RowEnter(object sender, DataGridViewCellEventArgs e) {
			if ( e.RowIndex >= 0 ) {
				RefundRecord record = this.RefundRecordList[e.RowIndex];
				this.refundAllocationBindingSource.DataSource = record.Allocation;
			}
		}


		private void reportViewer1_Print(object sender, CancelEventArgs e) {
			MessageBox.Show(
				"This is a test mode print",
				this.Text,
				MessageBoxButtons.OK,
				MessageBoxIcon.Stop);
		}

		/// <summary>
		/// In print mode this validates, confirms, posts every unposted printable record, then
		/// prints. In reprint mode it only prints the ticked rows. Both modes then render the
		/// report from refundCheckList and send it to the chosen printer.
		/// </summary>
		private void tsSavePrint_Click(object sender, EventArgs e) {

			// A cell still being edited has not been validated yet. Its pending value is checked
			// here so an invalid code blocks printing.
			if ( this.dataGridView1.CurrentCell != null && this.dataGridView1.CurrentCell.IsInEditMode) {
				if ( !ValidateRefundCode( this.dataGridView1.CurrentCell.RowIndex, 
					this.dataGridView1.CurrentCell.ColumnIndex, this.dataGridView1.CurrentCell.EditedFormattedValue as string )  )
					return;
			}

			if ( this.tsFormCodes.SelectedIndex == -1) {
				MessageBox.Show( 
					"Please select the Refund Check Form Code",
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Stop);
				return;
			}

			// clear the print list
			if ( this.refundCheckList == null ) {
				this.refundCheckList = new List<RefundRecord>();
			}
			// The list is reused across presses and cleared so a failed earlier attempt leaves
			// nothing behind.
			this.refundCheckList.Clear();

			if (this.ReprintMode == false) {
				// Print all checks with refund codes and check number
				IEnumerable<RefundRecord> selectedItems = GetPrintableRefund();
				// Count() enumerates the lazy query. An empty result stops before the confirmation
				// and before any posting.
				if (selectedItems == null || selectedItems.Count() == 0) {
					MessageBox.Show(
						"There are no valid refund items to print\nPlease check Refund Credit Code and/or check number",
						this.Text,
						MessageBoxButtons.OK,
						MessageBoxIcon.Warning);
					return;
				}

				if (MessageBox.Show(
					"This action may affect the selected patient(s) account balance.\n\nWould you like to continue?",
					this.Text,
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Question) == DialogResult.No) return;

				this.refundCheckList = selectedItems.ToList();

				// validate and post refund credit code to account
				bool error = false;
				string errorMsg = null;
				foreach (RefundRecord record in this.refundCheckList) {
					// Records with a nonzero RefundNumber go to print without being posted again.
					if (record != null && record.RefundNumber == 0) {
						try {
							this._manager.PostRefundCheckTransaction(record);
						}
						catch (InvalidOperationException ex) {
							Trace.WriteLine(ex.Message);
							errorMsg = ex.Message;
							error = true;
						}
						catch (Exception ex) {
							Trace.WriteLine(ex.Message);
							errorMsg = ex.Message;
							error = true;
						}
					}
					// The first failure ends the loop. Later records are not posted, nothing is
					// printed, and the message shows that failure's text.
					if (error)
						break;
				}
				if (error) {
					MessageBox.Show(
						string.Format("Cannot save the transaction\n\nReason:\n{0}", errorMsg),
						this.Text,
						MessageBoxButtons.OK,
						MessageBoxIcon.Warning);
					return;
				}
			} else {
				// In reprint mode, selection comes only from IsSelectedToPrint, which the Reprint
				// checkbox column sets through ValidateRefundCode.
				var selectedItems =
					from p in this.RefundRecordList
					where (p.IsSelectedToPrint == true)
					select p;

				if (selectedItems == null || selectedItems.Count() == 0) {
					MessageBox.Show(
						"Please select at least one check and try again",
						this.Text,
						MessageBoxButtons.OK,
						MessageBoxIcon.Warning);
					return;
				}
				this.refundCheckList = selectedItems.ToList();
			}

			// Swapping the data source narrows the report's RefundRecord dataset to exactly the
			// records being printed. The refresh on the next line renders it.
			this.reportBindingSource.DataSource = this.refundCheckList;
			reportViewer1.LocalReport.ExecuteReportInCurrentAppDomain(Assembly.GetExecutingAssembly().Evidence);

			if ( this._printDocument == null)
				this._printDocument = new LocalReportPrint();

			// SelectedIndex was checked as non-negative above and indexes the same list the combo
			// is bound to.
			this._printDocument.Document.DocumentName = this.formCodeList[this.tsFormCodes.SelectedIndex].Description;
			this.printDialog1.Document = this._printDocument.Document;
			// Cancelling the print dialog leaves the form open, after the posting above has
			// already run.
			if ( printDialog1.ShowDialog() == DialogResult.OK) {
				try {
					this._printDocument.PrintDocument (reportViewer1.LocalReport, printDialog1.Document);
					// The invalid-printer path and the general failure path below also close with
					// Yes. In print mode their messages point the user to Reprint Mode. A
					// Win32Exception instead leaves the form open without a dialog result.
					this.DialogResult = DialogResult.Yes;
					this.Close();
				}
				catch ( InvalidPrinterException ipex) {
					string msg = "Cannot print refund check\n" + ipex.Message;
					if ( !this.ReprintMode ) 
						msg += "\n\nPlease use the Reprint Mode to print the check"; 
					MessageBox.Show (
						msg,
						this.Text, 
						MessageBoxButtons.OK, 
						MessageBoxIcon.Error );
					this.DialogResult = DialogResult.Yes;
					this.Close();
				}
				catch ( Win32Exception wex){
					MessageBox.Show (
						"Cannot print refund check\n" + wex.Message +"\n\nPlease contact Corvale for help", 
						this.Text, 
						MessageBoxButtons.OK, 
						MessageBoxIcon.Error );
				}
				catch ( Exception ex) {
					Trace.WriteLine(ex.ToString());
					Trace.WriteLine(string.Format("{0}", this.reportViewer1.LocalReport.ReportPath));
					string msg = "Cannot print refund check\n" + ex.Message;
					if ( !this.ReprintMode ) 
						msg += "\n\nPlease use the Reprint Mode to print the check"; 
					MessageBox.Show (
						msg,
						this.Text, 
						MessageBoxButtons.OK, 
						MessageBoxIcon.Error );
					this.DialogResult = DialogResult.Yes;
					this.Close();
				}
			}
		}

		/// <summary>
		/// Returns false when suppressed during binding, when nothing is selected, or when loading
		/// fails. In each case except the suppression, a message box has already been shown. The
		/// one caller ignores the result.
		/// </summary>
		private bool LoadReportForm() {
			if (this.bInitComboMode) return false;
			Trace.WriteLine(string.Format("LoadReportForm started {0}", DateTime.Now.ToLongTimeString()));
			int index = this.tsFormCodes.ComboBox.SelectedIndex;
			if ( index < 0  ) {
				MessageBox.Show( 
					"Please select the refund check form and try again",
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Warning);
				return false;
			}

			try {
				// An index past the list falls back to the first form code rather than throwing.
				if ( this.formCodeList.Count <= index ) 
				{
					Trace.WriteLine("incorrect index");
					index = 0;
				}
			
				FormCode selectedForm = this.formCodeList[index];;
				// Default path is startup folder, then the configured report subfolder, then the
				// form's file name. UseLocalMode replaces it with the common data Report folder.
				// For example, file name X.rdlc in local mode resolves to that folder plus X.rdlc.
				string fileName = string.Format("{0}\\{1}\\{2}", 
					Application.StartupPath, RefundCheckUI.Properties.Settings.Default.ReportSubFolder, selectedForm.FileName );

				if ( RefundCheckUI.Properties.Settings.Default.UseLocalMode) {
					fileName = string.Format("{0}\\{1}", this.adscommon, selectedForm.FileName);
				}
				Trace.WriteLine(string.Format("LoadReport started {0}", DateTime.Now.ToLongTimeString()));
				this.reportViewer1.LocalReport.ReportPath = fileName;
				reportViewer1.LocalReport.ExecuteReportInCurrentAppDomain(Assembly.GetExecutingAssembly().Evidence);
				Trace.WriteLine(string.Format("LoadReport ended {0}", DateTime.Now.ToLongTimeString()));

			}	
			catch ( UnauthorizedAccessException ex) {
				MessageBox.Show( 
					ex.Message, 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				Trace.WriteLine(ex.ToString());
				return false;
			}catch ( System.IO.DirectoryNotFoundException ex) 
			{
				MessageBox.Show( 
					ex.Message, 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				Trace.WriteLine(ex.ToString());
				return false;
			}
			catch ( System.IO.FileLoadException ex) {
				MessageBox.Show( 
					ex.Message, 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				Trace.WriteLine(ex.ToString());
				return false;
			}
			catch ( Exception ex ) 
			{
				MessageBox.Show( 
					ex.Message, 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				Trace.WriteLine(ex.ToString());
				return false;
			}
			Trace.WriteLine(string.Format("LoadReportForm ended {0}", DateTime.Now.ToLongTimeString()));
			return true;
		}

		/// <summary>
		/// A record is printable only with a non-empty refund code and a nonzero check number. The
		/// query is lazy and reads RefundRecordList each time it is enumerated.
		/// </summary>
		private IEnumerable<RefundRecord> GetPrintableRefund() {
			// blank refundcode == non print refund
			var selectedItems =
				from p in this.RefundRecordList
				where ( !string.IsNullOrEmpty( p.RefundCode ) &&  p.CheckNumber != 0 )
				select p;

			return selectedItems;
		}

		/// <summary>
		/// Numbers every record in RefundRecordList consecutively, in list order, from the typed
		/// start number. Entering 1005 for three records gives 1005, 1006 and 1007, whether or not
		/// a row has a refund code.
		/// </summary>
		private void tsApply_Click(object sender, EventArgs e) {

			// The box allows at most 10 characters, so a digits-only value always fits a ulong.
			// The overflow branch is a guard.
			if ( string.IsNullOrEmpty ( tsTxtCheckNo.Text ) || !Regex.IsMatch(tsTxtCheckNo.Text, @"^\d+$" ) ) {
				MessageBox.Show ( 
					"Please enter a valid check number", 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Stop);
				return;
			}

			ulong startCheckNumber = 0;
			try {
				// Regex \d also accepts non-Latin digits, which this conversion rejects with
				// FormatException.
				startCheckNumber = Convert.ToUInt64 ( tsTxtCheckNo.Text );
			}
			catch ( FormatException ) {
				MessageBox.Show ( 
					"Please enter a valid check number", 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Stop);
				return;
			}
			catch ( OverflowException ) {
				MessageBox.Show ( 
					"Entered number is too big", 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Stop);
				return;
			}

			// Zero is rejected because a check number of 0 means no check number to
			// GetPrintableRefund.
			if ( startCheckNumber == 0 )
			{
				MessageBox.Show ( 
					"Please enter a valid check number", 
					this.Text,
					MessageBoxButtons.OK,
					MessageBoxIcon.Stop);
				return;
			}

			foreach ( RefundRecord record in RefundRecordList ) 
			{
				record.CheckNumber = startCheckNumber;
				startCheckNumber++;
			}

			// Refreshes the grid so the new numbers show, then re-renders the report.
			this.refundSelectBindingSource.ResetBindings(false);
			reportViewer1.LocalReport.ExecuteReportInCurrentAppDomain(Assembly.GetExecutingAssembly().Evidence);
		}

		/// <summary>
		/// Shows the transaction list report for the grid's current record list in a modal viewer.
		/// The viewer is disposed when it closes.
		/// </summary>
		private void tsRefundReport_Click(object sender, EventArgs e) {

			ReportViewForm dlg = new ReportViewForm();


			// The dataset name must match the one the report file expects. The same name is used
			// for the check report's data source.
			ReportDataSource ds = new ReportDataSource("RefundRecord", this.refundSelectBindingSource.DataSource);
			string filename = string.Format("{0}\\{1}", this.adscommon, "RefundCheckTransactionList.rdlc");

			dlg.ChangeReport(filename, ds, false);
			dlg.DataSource = this.refundSelectBindingSource.DataSource;

			dlg.ShowDialog();
			dlg.Dispose();
			dlg = null;

		}

		/// <summary>
		/// Returning false from ValidateRefundCode cancels validation and keeps focus in the cell.
		/// </summary>
		private void dataGridView1_CellValidating(object sender, DataGridViewCellValidatingEventArgs e) {
			e.Cancel = !ValidateRefundCode(e.RowIndex, e.ColumnIndex, e.FormattedValue as string );
		}

		/// <summary>
		/// Returning false cancels the cell validation and keeps the user in the cell. Other
		/// columns, the header row (row -1) and, in reprint mode, the refund code column always
		/// pass: there only the Reprint box selects a check.
		/// </summary>
		bool ValidateRefundCode ( int row, int column, string value) {
			if ( row >= 0 ) {
				// RefundCode column
				if ( column == this.RefundCode.Index && !this.ReprintMode ) {
					DataGridViewComboBoxCell cell = 
						this.dataGridView1.Rows[row].Cells[column] as DataGridViewComboBoxCell;
					RefundRecord record = cell.OwningRow.DataBoundItem as RefundRecord;
					if ( record != null ) {
						// An empty edited value, as when validation runs without a change, falls
						// back to the cell's current display text.
						string code = string.IsNullOrEmpty( value ) ? cell.FormattedValue as string: value;
						// The default code clears the print flag. Any other code must pass the
						// pay-to check for the record's account first. In print mode this flag
						// does not pick the checks; GetPrintableRefund filters on code and check
						// number instead.
						if ( code != RefundConstants.RefundCodeDefault ) {
							try {
								// Only InvalidOperationException is turned into a message and a
								// refused cell. Other exceptions propagate to the grid.
								this._manager.ValidateRefundPayToCode( record.Account, code, record.PayTo );

								record.IsSelectedToPrint = true;
							}
							catch ( InvalidOperationException ex  ) {
								MessageBox.Show(
									ex.Message,
									this.Text,
									MessageBoxButtons.OK,
									MessageBoxIcon.Error );
								return false;
							}
						}
						else
							record.IsSelectedToPrint = false;
					}
				}
				// Reprint column
				else if ( column == this.reprintColumn.Index ) {
					DataGridViewCheckBoxCell checkCell = 
						this.dataGridView1.Rows[row].Cells[column] as DataGridViewCheckBoxCell;
					RefundRecord record = checkCell.OwningRow.DataBoundItem as RefundRecord;
					if ( record != null ) {
						bool selected = false;
						// While the checkbox is still in edit mode, its new state is only in
						// EditingCellFormattedValue. A null value counts as not selected.
						if ( checkCell.IsInEditMode ) {
							if ( checkCell.EditingCellFormattedValue != null )
								selected = Convert.ToBoolean( checkCell.EditingCellFormattedValue );
						}
						else if ( checkCell.EditedFormattedValue != null )
							selected = Convert.ToBoolean( checkCell.EditedFormattedValue );
						record.IsSelectedToPrint = selected;
					}
				}
			}
			return true;
		}


		private void reportViewer1_ReportError(object sender, ReportErrorEventArgs e) {
			Trace.WriteLineIf( e.Exception != null, e.Exception.ToString(), "ReportError");
			e.Handled = true;
		}

		private void reportViewer1_RenderingComplete(object sender, RenderingCompleteEventArgs e) {
			
		}

		private void reportViewer1_RenderingBegin(object sender, CancelEventArgs e) {

		}


		/// <summary>
		/// Each view gives its table column 100 percent and the other column 0. Unchecking the
		/// other item fires its handler, but that handler acts only when checked, so there is no
		/// loop. Unchecking the current item itself changes nothing.
		/// </summary>
		private void listToolStripMenuItem_CheckedChanged(object sender, EventArgs e) {
			if ( listToolStripMenuItem.Checked ) {
				tableLayoutPanel1.ColumnStyles[0].Width=100f;
				tableLayoutPanel1.ColumnStyles[1].Width=0f;
				checkToolStripMenuItem.Checked = false;
			}
		}


		/// <summary>
		/// The check view also re-renders the report so it is current when it becomes visible.
		/// </summary>
		private void checkToolStripMenuItem_CheckedChanged(object sender, EventArgs e) {
			if ( checkToolStripMenuItem.Checked ) {
				tableLayoutPanel1.ColumnStyles[1].Width=100f;
				tableLayoutPanel1.ColumnStyles[0].Width=0f;
				listToolStripMenuItem.Checked = false;
				reportViewer1.LocalReport.ExecuteReportInCurrentAppDomain(Assembly.GetExecutingAssembly().Evidence);
			}
		}

		private void tsFormCodes_SelectedIndexChanged(object sender, EventArgs e) {
			LoadReportForm();
		}

		/// <summary>
		/// Re-renders the report each time the form is activated, for example after the modal
		/// report or print dialogs close.
		/// </summary>
		private void RefundPrintForm_Activated(object sender, EventArgs e) {
			reportViewer1.LocalReport.ExecuteReportInCurrentAppDomain(Assembly.GetExecutingAssembly().Evidence);
		}
		private void tsBtnSetup_Click(object sender, EventArgs e) {
			RefundSetupDlg dlg = new RefundSetupDlg();
			dlg.ShowDialog();
		}
		#endregion

		#region Windows Form Designer generated code

		private IContainer components = null;
		private ToolStripContainer toolStripContainer1;
		private ToolStrip toolStrip1;
		private StatusStrip statusStrip1;
		private ToolStripStatusLabel toolStripStatusLabel1;
		private TableLayoutPanel tableLayoutPanel1;
		private ToolStripSeparator toolStripSeparator1;
		private GradientCaption gradientCaption1;
		private BindingSource refundSelectBindingSource;
		private BindingSource creditCodebindingSource;
		private BindingSource payTobindingSource;
		private SplitContainer splitContainer1;
		private DataGridView dataGridView1;
		private GradientCaption gradientCaption2;
		private BindingSource bindingSourceEdit;
		private ReportViewer reportViewer1;
		private ToolStripTextBox tsTxtCheckNo;
		private ToolStripButton tsApply;
		private ToolStripLabel toolStripLabel1;
		private ToolStripButton tsSavePrint;
		private DataGridView dataGridView2;
		private BindingSource refundAllocationBindingSource;
		private ToolStripSeparator toolStripSeparator2;
		private ToolStripButton tsRefundReport;
		private BindingSource reportBindingSource;
		private ToolStripSplitButton tsViewsButton;
		private ToolStripMenuItem checkToolStripMenuItem;
		private ToolStripMenuItem listToolStripMenuItem;
		private ToolStripSeparator tsViewSeparator;
		private PrintDialog printDialog1;
		private ToolStripComboBox tsFormCodes;
		private DataGridViewCheckBoxColumn reprintColumn;
		private DataGridViewTextBoxColumn entityDataGridViewTextBoxColumn;
		private DataGridViewTextBoxColumn accountDataGridViewTextBoxColumn;
		private DataGridViewComboBoxColumn RefundCode;
		private DataGridViewTextBoxColumn RefundDate;
		private DataGridViewTextBoxColumn PrintedDateColumn;
		private DataGridViewTextBoxColumn PayTo;
		private DataGridViewTextBoxColumn CheckNumber;
		private DataGridViewTextBoxColumn refundAmountDataGridViewTextBoxColumn;
		private DataGridViewTextBoxColumn chargeLinkDataGridViewTextBoxColumn;
		private DataGridViewTextBoxColumn amountDataGridViewTextBoxColumn;

		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The report column starts at 0 percent width, so the check view is hidden until chosen.
		/// The report's RefundRecord data source is reportBindingSource, which is why changing that
		/// source's DataSource changes the report rows.
		/// </summary>
		private void InitializeComponent() {
			this.components = new Container();
			ReportDataSource reportDataSource1 = new ReportDataSource();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(RefundPrintForm));
			DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle5 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle6 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle7 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle8 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle9 = new DataGridViewCellStyle();
			this.reportBindingSource = new BindingSource(this.components);
			this.refundSelectBindingSource = new BindingSource(this.components);
			this.toolStripContainer1 = new ToolStripContainer();
			this.statusStrip1 = new StatusStrip();
			this.toolStripStatusLabel1 = new ToolStripStatusLabel();
			this.tableLayoutPanel1 = new TableLayoutPanel();
			this.splitContainer1 = new SplitContainer();
			this.dataGridView1 = new DataGridView();
			this.creditCodebindingSource = new BindingSource(this.components);
			this.dataGridView2 = new DataGridView();
			this.refundAllocationBindingSource = new BindingSource(this.components);
			this.gradientCaption1 = new GradientCaption();
			this.gradientCaption2 = new GradientCaption();
			this.reportViewer1 = new ReportViewer();
			this.toolStrip1 = new ToolStrip();
			this.tsViewsButton = new ToolStripSplitButton();
			this.checkToolStripMenuItem = new ToolStripMenuItem();
			this.listToolStripMenuItem = new ToolStripMenuItem();
			this.tsViewSeparator = new ToolStripSeparator();
			this.toolStripLabel1 = new ToolStripLabel();
			this.tsTxtCheckNo = new ToolStripTextBox();
			this.tsApply = new ToolStripButton();
			this.toolStripSeparator2 = new ToolStripSeparator();
			this.tsRefundReport = new ToolStripButton();
			this.toolStripSeparator1 = new ToolStripSeparator();
			this.tsFormCodes = new ToolStripComboBox();
			this.tsSavePrint = new ToolStripButton();
			this.bindingSourceEdit = new BindingSource(this.components);
			this.payTobindingSource = new BindingSource(this.components);
			this.printDialog1 = new PrintDialog();
			this.reprintColumn = new DataGridViewCheckBoxColumn();
			this.entityDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
			this.accountDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
			this.RefundCode = new DataGridViewComboBoxColumn();
			this.RefundDate = new DataGridViewTextBoxColumn();
			this.PrintedDateColumn = new DataGridViewTextBoxColumn();
			this.PayTo = new DataGridViewTextBoxColumn();
			this.CheckNumber = new DataGridViewTextBoxColumn();
			this.refundAmountDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
			this.chargeLinkDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
			this.amountDataGridViewTextBoxColumn = new DataGridViewTextBoxColumn();
			((ISupportInitialize)(this.reportBindingSource)).BeginInit();
			((ISupportInitialize)(this.refundSelectBindingSource)).BeginInit();
			this.toolStripContainer1.BottomToolStripPanel.SuspendLayout();
			this.toolStripContainer1.ContentPanel.SuspendLayout();
			this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
			this.toolStripContainer1.SuspendLayout();
			this.statusStrip1.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			((ISupportInitialize)(this.dataGridView1)).BeginInit();
			((ISupportInitialize)(this.creditCodebindingSource)).BeginInit();
			((ISupportInitialize)(this.dataGridView2)).BeginInit();
			((ISupportInitialize)(this.refundAllocationBindingSource)).BeginInit();
			this.toolStrip1.SuspendLayout();
			((ISupportInitialize)(this.bindingSourceEdit)).BeginInit();
			((ISupportInitialize)(this.payTobindingSource)).BeginInit();
			this.SuspendLayout();
			// 
			// reportBindingSource
			// 
			this.reportBindingSource.AllowNew = false;
			this.reportBindingSource.DataSource = typeof(RefundRecord);
			// 
			// refundSelectBindingSource
			// 
			this.refundSelectBindingSource.AllowNew = false;
			this.refundSelectBindingSource.DataSource = typeof(RefundRecord);
			// 
			// toolStripContainer1
			// 
			this.toolStripContainer1.BottomToolStripPanel.Controls.Add(this.statusStrip1);
			this.toolStripContainer1.ContentPanel.Controls.Add(this.tableLayoutPanel1);
			this.toolStripContainer1.ContentPanel.Size = new Size(586, 437);
			this.toolStripContainer1.Dock = DockStyle.Fill;
			this.toolStripContainer1.LeftToolStripPanelVisible = false;
			this.toolStripContainer1.Location = new Point(0, 0);
			this.toolStripContainer1.Name = "toolStripContainer1";
			this.toolStripContainer1.RightToolStripPanelVisible = false;
			this.toolStripContainer1.Size = new Size(586, 484);
			this.toolStripContainer1.TabIndex = 0;
			this.toolStripContainer1.Text = "toolStripContainer1";
			this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStrip1);
			// 
			// statusStrip1
			// 
			this.statusStrip1.Dock = DockStyle.None;
			this.statusStrip1.Items.AddRange(new ToolStripItem[] {
				this.toolStripStatusLabel1});
			this.statusStrip1.Location = new Point(0, 0);
			this.statusStrip1.Name = "statusStrip1";
			this.statusStrip1.Size = new Size(586, 22);
			this.statusStrip1.TabIndex = 0;
			// 
			// toolStripStatusLabel1
			// 
			this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
			this.toolStripStatusLabel1.Size = new Size(38, 17);
			this.toolStripStatusLabel1.Text = "Ready";
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.ColumnCount = 2;
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 0F));
			this.tableLayoutPanel1.Controls.Add(this.splitContainer1, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.gradientCaption1, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.gradientCaption2, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.reportViewer1, 1, 1);
			this.tableLayoutPanel1.Dock = DockStyle.Fill;
			this.tableLayoutPanel1.Location = new Point(0, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 2;
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel1.Size = new Size(586, 437);
			this.tableLayoutPanel1.TabIndex = 0;
			// 
			// splitContainer1
			// 
			this.splitContainer1.Dock = DockStyle.Fill;
			this.splitContainer1.Location = new Point(3, 33);
			this.splitContainer1.Name = "splitContainer1";
			this.splitContainer1.Orientation = Orientation.Horizontal;
			this.splitContainer1.Panel1.Controls.Add(this.dataGridView1);
			this.splitContainer1.Panel2.Controls.Add(this.dataGridView2);
			this.splitContainer1.Size = new Size(580, 401);
			this.splitContainer1.SplitterDistance = 317;
			this.splitContainer1.TabIndex = 3;
			// 
			// dataGridView1
			// 
			this.dataGridView1.AllowUserToAddRows = false;
			this.dataGridView1.AllowUserToDeleteRows = false;
			this.dataGridView1.AutoGenerateColumns = false;
			this.dataGridView1.Columns.AddRange(new DataGridViewColumn[] {
				this.reprintColumn,
				this.entityDataGridViewTextBoxColumn,
				this.accountDataGridViewTextBoxColumn,
				this.RefundCode,
				this.RefundDate,
				this.PrintedDateColumn,
				this.PayTo,
				this.CheckNumber,
				this.refundAmountDataGridViewTextBoxColumn});
			this.dataGridView1.DataSource = this.refundSelectBindingSource;
			this.dataGridView1.Dock = DockStyle.Fill;
			this.dataGridView1.Location = new Point(0, 0);
			this.dataGridView1.Name = "dataGridView1";
			this.dataGridView1.RowHeadersWidth = 25;
			this.dataGridView1.Size = new Size(580, 317);
			this.dataGridView1.TabIndex = 1;
			this.dataGridView1.RowEnter += new DataGridViewCellEventHandler(this.dataGridView1_RowEnter);
			this.dataGridView1.CellValidating += new DataGridViewCellValidatingEventHandler(this.dataGridView1_CellValidating);
			this.dataGridView1.DataError += new DataGridViewDataErrorEventHandler(this.dataGridView1_DataError);
			// 
			// creditCodebindingSource
			// 
			this.creditCodebindingSource.DataSource = typeof(CreditCodeInfo);
			// 
			// dataGridView2
			// 
			this.dataGridView2.AllowUserToAddRows = false;
			this.dataGridView2.AllowUserToDeleteRows = false;
			this.dataGridView2.AutoGenerateColumns = false;
			this.dataGridView2.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dataGridView2.Columns.AddRange(new DataGridViewColumn[] {
				this.chargeLinkDataGridViewTextBoxColumn,
				this.amountDataGridViewTextBoxColumn});
			this.dataGridView2.DataSource = this.refundAllocationBindingSource;
			this.dataGridView2.Dock = DockStyle.Fill;
			this.dataGridView2.Location = new Point(0, 0);
			this.dataGridView2.Name = "dataGridView2";
			this.dataGridView2.ReadOnly = true;
			this.dataGridView2.Size = new Size(580, 80);
			this.dataGridView2.TabIndex = 0;
			// 
			// refundAllocationBindingSource
			// 
			this.refundAllocationBindingSource.DataSource = typeof(RefundAllocation);
			// 
			// gradientCaption1
			// 
			this.gradientCaption1.AllowAnimation = true;
			this.gradientCaption1.AntiAlias = true;
			this.gradientCaption1.Dock = DockStyle.Top;
			this.gradientCaption1.Font = new Font("Verdana", 9.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
			this.gradientCaption1.GradientHighColor = SystemColors.GradientInactiveCaption;
			this.gradientCaption1.ImageAlign = ContentAlignment.MiddleCenter;
			this.gradientCaption1.Location = new Point(3, 3);
			this.gradientCaption1.Name = "gradientCaption1";
			this.gradientCaption1.RenderMode = RenderMode.Professional;
			this.gradientCaption1.Size = new Size(580, 24);
			this.gradientCaption1.TabIndex = 0;
			this.gradientCaption1.Text = "Refund List";
			// 
			// gradientCaption2
			// 
			this.gradientCaption2.AntiAlias = true;
			this.gradientCaption2.Dock = DockStyle.Top;
			this.gradientCaption2.Font = new Font("Verdana", 9.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
			this.gradientCaption2.GradientHighColor = SystemColors.GradientInactiveCaption;
			this.gradientCaption2.ImageAlign = ContentAlignment.MiddleCenter;
			this.gradientCaption2.Location = new Point(589, 3);
			this.gradientCaption2.Name = "gradientCaption2";
			this.gradientCaption2.Size = new Size(1, 24);
			this.gradientCaption2.TabIndex = 4;
			this.gradientCaption2.Text = "Refund Check Report";
			// 
			// reportViewer1
			// 
			this.reportViewer1.Dock = DockStyle.Fill;
			reportDataSource1.Name = "RefundRecord";
			reportDataSource1.Value = this.reportBindingSource;
			this.reportViewer1.LocalReport.DataSources.Add(reportDataSource1);
			this.reportViewer1.LocalReport.DisplayName = "Refund Check Report";
			this.reportViewer1.LocalReport.EnableExternalImages = true;
			this.reportViewer1.LocalReport.EnableHyperlinks = true;
			this.reportViewer1.LocalReport.ReportEmbeddedResource = "RefundCheckUI.Reports.RefundCheck_Report1.rdlc";
			this.reportViewer1.Location = new Point(589, 33);
			this.reportViewer1.Name = "reportViewer1";
			this.reportViewer1.ShowDocumentMapButton = false;
			this.reportViewer1.ShowFindControls = false;
			this.reportViewer1.ShowPrintButton = false;
			this.reportViewer1.Size = new Size(1, 401);
			this.reportViewer1.TabIndex = 5;
			this.reportViewer1.RenderingComplete += new RenderingCompleteEventHandler(this.reportViewer1_RenderingComplete);
			this.reportViewer1.RenderingBegin += new CancelEventHandler(this.reportViewer1_RenderingBegin);
			this.reportViewer1.ReportError += new ReportErrorEventHandler(this.reportViewer1_ReportError);
			this.reportViewer1.Print += new CancelEventHandler(this.reportViewer1_Print);
			// 
			// toolStrip1
			// 
			this.toolStrip1.Dock = DockStyle.None;
			this.toolStrip1.Items.AddRange(new ToolStripItem[] {
				this.tsViewsButton,
				this.tsViewSeparator,
				this.toolStripLabel1,
				this.tsTxtCheckNo,
				this.tsApply,
				this.toolStripSeparator2,
				this.tsRefundReport,
				this.toolStripSeparator1,
				this.tsFormCodes,
				this.tsSavePrint});
			this.toolStrip1.Location = new Point(3, 0);
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.Size = new Size(583, 25);
			this.toolStrip1.TabIndex = 0;
			// 
			// tsViewsButton
			// 
			this.tsViewsButton.DropDownItems.AddRange(new ToolStripItem[] {
				this.checkToolStripMenuItem,
				this.listToolStripMenuItem});
			this.tsViewsButton.Image = ((Image)(resources.GetObject("tsViewsButton.Image")));
			this.tsViewsButton.ImageTransparentColor = Color.Magenta;
			this.tsViewsButton.Name = "tsViewsButton";
			this.tsViewsButton.Size = new Size(61, 22);
			this.tsViewsButton.Text = "&View";
			this.tsViewsButton.ToolTipText = "Change Views";
			// 
			// checkToolStripMenuItem
			// 
			this.checkToolStripMenuItem.CheckOnClick = true;
			this.checkToolStripMenuItem.Name = "checkToolStripMenuItem";
			this.checkToolStripMenuItem.Size = new Size(114, 22);
			this.checkToolStripMenuItem.Text = "Check";
			this.checkToolStripMenuItem.ToolTipText = "Refund check view";
			this.checkToolStripMenuItem.CheckedChanged += new EventHandler(this.checkToolStripMenuItem_CheckedChanged);
			// 
			// listToolStripMenuItem
			// 
			this.listToolStripMenuItem.AutoToolTip = true;
			this.listToolStripMenuItem.Checked = true;
			this.listToolStripMenuItem.CheckOnClick = true;
			this.listToolStripMenuItem.CheckState = CheckState.Checked;
			this.listToolStripMenuItem.Name = "listToolStripMenuItem";
			this.listToolStripMenuItem.Size = new Size(114, 22);
			this.listToolStripMenuItem.Text = "List";
			this.listToolStripMenuItem.ToolTipText = "Refund List View";
			this.listToolStripMenuItem.CheckedChanged += new EventHandler(this.listToolStripMenuItem_CheckedChanged);
			// 
			// tsViewSeparator
			// 
			this.tsViewSeparator.Name = "tsViewSeparator";
			this.tsViewSeparator.Size = new Size(6, 25);
			// 
			// toolStripLabel1
			// 
			this.toolStripLabel1.Name = "toolStripLabel1";
			this.toolStripLabel1.Size = new Size(93, 22);
			this.toolStripLabel1.Text = "Starting Check No";
			// 
			// tsTxtCheckNo
			// 
			this.tsTxtCheckNo.AutoToolTip = true;
			this.tsTxtCheckNo.MaxLength = 10;
			this.tsTxtCheckNo.Name = "tsTxtCheckNo";
			this.tsTxtCheckNo.Size = new Size(100, 25);
			// Mono sizes a ToolStripTextBox by its text; the minimum keeps the box as wide as designed.
			this.tsTxtCheckNo.TextBox.MinimumSize = new Size(100, 0);
			this.tsTxtCheckNo.ToolTipText = "Enter starting check number ( Numbers only ) and click Apply";
			// 
			// tsApply
			// 
			this.tsApply.ImageTransparentColor = Color.Magenta;
			this.tsApply.Name = "tsApply";
			this.tsApply.Size = new Size(38, 22);
			this.tsApply.Text = "&Apply";
			this.tsApply.ToolTipText = "Apply the check number";
			this.tsApply.Click += new EventHandler(this.tsApply_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new Size(6, 25);
			// 
			// tsRefundReport
			// 
			this.tsRefundReport.Image = RefundCheckUI.Properties.Resources.report;
			this.tsRefundReport.ImageTransparentColor = Color.Magenta;
			this.tsRefundReport.Name = "tsRefundReport";
			this.tsRefundReport.Size = new Size(60, 22);
			this.tsRefundReport.Text = "Report";
			this.tsRefundReport.ToolTipText = "View refund check report";
			this.tsRefundReport.Click += new EventHandler(this.tsRefundReport_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new Size(6, 25);
			// 
			// tsFormCodes
			// 
			this.tsFormCodes.AutoToolTip = true;
			this.tsFormCodes.DropDownStyle = ComboBoxStyle.DropDownList;
			this.tsFormCodes.Name = "tsFormCodes";
			this.tsFormCodes.Size = new Size(121, 25);
			this.tsFormCodes.ToolTipText = "Select refund check form";
			this.tsFormCodes.SelectedIndexChanged += new EventHandler(this.tsFormCodes_SelectedIndexChanged);
			// 
			// tsSavePrint
			// 
			this.tsSavePrint.Image = RefundCheckUI.Properties.Resources.PrintSaveImage;
			this.tsSavePrint.ImageTransparentColor = Color.Magenta;
			this.tsSavePrint.Name = "tsSavePrint";
			this.tsSavePrint.Size = new Size(83, 20);
			this.tsSavePrint.Text = "&Post && Print";
			this.tsSavePrint.ToolTipText = "Post refund transaction and print the check";
			this.tsSavePrint.Click += new EventHandler(this.tsSavePrint_Click);
			// 
			// bindingSourceEdit
			// 
			this.bindingSourceEdit.AllowNew = false;
			this.bindingSourceEdit.DataSource = typeof(RefundRecord);
			// 
			// payTobindingSource
			// 
			this.payTobindingSource.DataSource = typeof(PayToInfo);
			// 
			// printDialog1
			// 
			this.printDialog1.AllowPrintToFile = false;
			this.printDialog1.UseEXDialog = true;
			// 
			// reprintColumn
			// 
			this.reprintColumn.DataPropertyName = "IsSelectedToPrint";
			this.reprintColumn.HeaderText = "Reprint";
			this.reprintColumn.MinimumWidth = 35;
			this.reprintColumn.Name = "reprintColumn";
			this.reprintColumn.ToolTipText = "Select to reprint the check again";
			this.reprintColumn.Width = 47;
			// 
			// entityDataGridViewTextBoxColumn
			// 
			this.entityDataGridViewTextBoxColumn.DataPropertyName = "Entity";
			dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle1.BackColor = Color.Gainsboro;
			this.entityDataGridViewTextBoxColumn.DefaultCellStyle = dataGridViewCellStyle1;
			this.entityDataGridViewTextBoxColumn.HeaderText = "Ent";
			this.entityDataGridViewTextBoxColumn.MinimumWidth = 30;
			this.entityDataGridViewTextBoxColumn.Name = "entityDataGridViewTextBoxColumn";
			this.entityDataGridViewTextBoxColumn.ReadOnly = true;
			this.entityDataGridViewTextBoxColumn.ToolTipText = "Entity";
			this.entityDataGridViewTextBoxColumn.Width = 30;
			// 
			// accountDataGridViewTextBoxColumn
			// 
			this.accountDataGridViewTextBoxColumn.DataPropertyName = "Account";
			dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle2.BackColor = Color.Gainsboro;
			this.accountDataGridViewTextBoxColumn.DefaultCellStyle = dataGridViewCellStyle2;
			this.accountDataGridViewTextBoxColumn.HeaderText = "Account";
			this.accountDataGridViewTextBoxColumn.MinimumWidth = 50;
			this.accountDataGridViewTextBoxColumn.Name = "accountDataGridViewTextBoxColumn";
			this.accountDataGridViewTextBoxColumn.ReadOnly = true;
			this.accountDataGridViewTextBoxColumn.ToolTipText = "Account";
			this.accountDataGridViewTextBoxColumn.Width = 72;
			// 
			// RefundCode
			// 
			this.RefundCode.DataPropertyName = "RefundCode";
			this.RefundCode.DataSource = this.creditCodebindingSource;
			this.RefundCode.DisplayMember = "Code";
			this.RefundCode.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
			this.RefundCode.HeaderText = "Code";
			this.RefundCode.MinimumWidth = 60;
			this.RefundCode.Name = "RefundCode";
			this.RefundCode.Resizable = DataGridViewTriState.True;
			this.RefundCode.SortMode = DataGridViewColumnSortMode.Automatic;
			this.RefundCode.ToolTipText = "Refund credit code";
			this.RefundCode.ValueMember = "Code";
			this.RefundCode.Width = 60;
			// 
			// RefundDate
			// 
			this.RefundDate.DataPropertyName = "RefundDate";
			dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle3.BackColor = Color.Gainsboro;
			dataGridViewCellStyle3.Format = "d";
			this.RefundDate.DefaultCellStyle = dataGridViewCellStyle3;
			this.RefundDate.HeaderText = "Date";
			this.RefundDate.MinimumWidth = 60;
			this.RefundDate.Name = "RefundDate";
			this.RefundDate.ReadOnly = true;
			this.RefundDate.Resizable = DataGridViewTriState.True;
			this.RefundDate.ToolTipText = "Refund Date";
			this.RefundDate.Width = 60;
			// 
			// PrintedDateColumn
			// 
			this.PrintedDateColumn.DataPropertyName = "PrintedDate";
			dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle4.BackColor = Color.Gainsboro;
			dataGridViewCellStyle4.Format = "d";
			dataGridViewCellStyle4.NullValue = null;
			this.PrintedDateColumn.DefaultCellStyle = dataGridViewCellStyle4;
			this.PrintedDateColumn.HeaderText = "Printed";
			this.PrintedDateColumn.MinimumWidth = 60;
			this.PrintedDateColumn.Name = "PrintedDateColumn";
			this.PrintedDateColumn.ToolTipText = "Last printed date";
			this.PrintedDateColumn.Width = 60;
			// 
			// PayTo
			// 
			this.PayTo.DataPropertyName = "DisplayPayToCode";
			dataGridViewCellStyle5.BackColor = Color.Gainsboro;
			this.PayTo.DefaultCellStyle = dataGridViewCellStyle5;
			this.PayTo.HeaderText = "Pay To";
			this.PayTo.MinimumWidth = 75;
			this.PayTo.Name = "PayTo";
			this.PayTo.ReadOnly = true;
			this.PayTo.Resizable = DataGridViewTriState.True;
			this.PayTo.ToolTipText = "Check payable to";
			this.PayTo.Width = 75;
			// 
			// CheckNumber
			// 
			this.CheckNumber.DataPropertyName = "CheckNumber";
			dataGridViewCellStyle6.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle6.BackColor = Color.Gainsboro;
			this.CheckNumber.DefaultCellStyle = dataGridViewCellStyle6;
			this.CheckNumber.HeaderText = "Check No";
			this.CheckNumber.MinimumWidth = 50;
			this.CheckNumber.Name = "CheckNumber";
			this.CheckNumber.ToolTipText = "Check number";
			this.CheckNumber.Width = 80;
			// 
			// refundAmountDataGridViewTextBoxColumn
			// 
			this.refundAmountDataGridViewTextBoxColumn.DataPropertyName = "TotalRefundAmount";
			dataGridViewCellStyle7.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle7.BackColor = Color.Gainsboro;
			dataGridViewCellStyle7.ForeColor = Color.Red;
			dataGridViewCellStyle7.Format = "C2";
			dataGridViewCellStyle7.NullValue = null;
			this.refundAmountDataGridViewTextBoxColumn.DefaultCellStyle = dataGridViewCellStyle7;
			this.refundAmountDataGridViewTextBoxColumn.HeaderText = "Amount";
			this.refundAmountDataGridViewTextBoxColumn.MinimumWidth = 50;
			this.refundAmountDataGridViewTextBoxColumn.Name = "refundAmountDataGridViewTextBoxColumn";
			this.refundAmountDataGridViewTextBoxColumn.ReadOnly = true;
			this.refundAmountDataGridViewTextBoxColumn.ToolTipText = "Total refund check amount ";
			this.refundAmountDataGridViewTextBoxColumn.Width = 68;
			// 
			// chargeLinkDataGridViewTextBoxColumn
			// 
			this.chargeLinkDataGridViewTextBoxColumn.DataPropertyName = "ChargeLink";
			dataGridViewCellStyle8.Alignment = DataGridViewContentAlignment.MiddleRight;
			this.chargeLinkDataGridViewTextBoxColumn.DefaultCellStyle = dataGridViewCellStyle8;
			this.chargeLinkDataGridViewTextBoxColumn.HeaderText = "Trans Id";
			this.chargeLinkDataGridViewTextBoxColumn.Name = "chargeLinkDataGridViewTextBoxColumn";
			this.chargeLinkDataGridViewTextBoxColumn.ReadOnly = true;
			this.chargeLinkDataGridViewTextBoxColumn.ToolTipText = "Charge's transaction id";
			// 
			// amountDataGridViewTextBoxColumn
			// 
			this.amountDataGridViewTextBoxColumn.DataPropertyName = "Amount";
			dataGridViewCellStyle9.Alignment = DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle9.Format = "C2";
			dataGridViewCellStyle9.NullValue = null;
			this.amountDataGridViewTextBoxColumn.DefaultCellStyle = dataGridViewCellStyle9;
			this.amountDataGridViewTextBoxColumn.HeaderText = "Refund Amt";
			this.amountDataGridViewTextBoxColumn.Name = "amountDataGridViewTextBoxColumn";
			this.amountDataGridViewTextBoxColumn.ReadOnly = true;
			this.amountDataGridViewTextBoxColumn.ToolTipText = "Refund amount against the charge";
			// 
			// RefundPrintForm
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(586, 484);
			this.Controls.Add(this.toolStripContainer1);
			this.FormBorderStyle = FormBorderStyle.FixedSingle;
			this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
			this.Name = "RefundPrintForm";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Refund Check Tracking";
			this.Load += new EventHandler(this.RefundPrint_Load);
			this.Activated += new EventHandler(this.RefundPrintForm_Activated);
			((ISupportInitialize)(this.reportBindingSource)).EndInit();
			((ISupportInitialize)(this.refundSelectBindingSource)).EndInit();
			this.toolStripContainer1.BottomToolStripPanel.ResumeLayout(false);
			this.toolStripContainer1.BottomToolStripPanel.PerformLayout();
			this.toolStripContainer1.ContentPanel.ResumeLayout(false);
			this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
			this.toolStripContainer1.TopToolStripPanel.PerformLayout();
			this.toolStripContainer1.ResumeLayout(false);
			this.toolStripContainer1.PerformLayout();
			this.statusStrip1.ResumeLayout(false);
			this.statusStrip1.PerformLayout();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			((ISupportInitialize)(this.dataGridView1)).EndInit();
			((ISupportInitialize)(this.creditCodebindingSource)).EndInit();
			((ISupportInitialize)(this.dataGridView2)).EndInit();
			((ISupportInitialize)(this.refundAllocationBindingSource)).EndInit();
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			((ISupportInitialize)(this.bindingSourceEdit)).EndInit();
			((ISupportInitialize)(this.payTobindingSource)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
