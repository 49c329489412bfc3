using System.Drawing;
using System.Windows.Forms;

namespace GARVOVANMessages
{
    //  Small borderless status window shown while messages are moved.
    //
    public class frmFlash : Form
    {
        private Label lblStatus;

        public frmFlash()
        {
            lblStatus = new Label();
            lblStatus.Dock = DockStyle.Fill;
            lblStatus.Font = new Font("Microsoft Sans Serif", 9F);
            Controls.Add(lblStatus);

            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            Size = new Size(320, 160);
            TopMost = true;
        }

        //  There is no message loop while the status shows, so paint at once.
        //
        public void ShowStatus(string txt, bool centeralign)
        {
            lblStatus.TextAlign = centeralign ? ContentAlignment.MiddleCenter : ContentAlignment.MiddleLeft;
            lblStatus.Text = txt;
            Application.DoEvents();
        }
    }
}
