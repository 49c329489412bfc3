using System.Drawing;
using System.Windows.Forms;

namespace Quatezo.MedicsElite.Common {
	/// <summary>
	/// Edits the refund check settings (view menu, report subfolder, local mode): OK saves them, Cancel
	/// drops the changes.
	/// </summary>
	public class RefundSetupDlg : Form {

		private PropertyGrid propertyGrid1;
		private Button btnOK;
		private Button btnCancel;

		public RefundSetupDlg() {
			InitializeComponent();
			this.propertyGrid1.SelectedObject = RefundCheckUI.Properties.Settings.Default;
		}

		protected override void OnFormClosed(FormClosedEventArgs e) {
			if ( this.DialogResult == DialogResult.OK )
				RefundCheckUI.Properties.Settings.Default.Save();
			else
				RefundCheckUI.Properties.Settings.Default.Reload();
			base.OnFormClosed(e);
		}

		private void InitializeComponent() {
			this.propertyGrid1 = new PropertyGrid();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();
			this.propertyGrid1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.propertyGrid1.Location = new Point(8, 8);
			this.propertyGrid1.Name = "propertyGrid1";
			this.propertyGrid1.Size = new Size(344, 200);
			this.propertyGrid1.TabIndex = 0;
			this.propertyGrid1.ToolbarVisible = false;
			this.btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnOK.DialogResult = DialogResult.OK;
			this.btnOK.Location = new Point(196, 216);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(75, 23);
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "&OK";
			this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(277, 216);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(75, 23);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "&Cancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(360, 247);
			this.Controls.Add(this.propertyGrid1);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RefundSetupDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Refund Check Setup";
			this.ResumeLayout(false);
		}
	}
}
