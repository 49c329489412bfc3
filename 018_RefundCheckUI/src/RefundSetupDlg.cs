using System.Windows.Forms;

namespace Quatezo.MedicsElite.Common {
	/// <summary>
	/// The refund check setup dialog that tsBtnSetup_Click shows.
	/// </summary>
	public class RefundSetupDlg : Form {

		public RefundSetupDlg() {
			this.Text = "Refund Check Setup";
		}
	}
}
