// Stand-in for Microsoft.Reporting.WinForms (ReportViewer): the viewer control. RefreshReport, and its local
// report's ExecuteReportInCurrentAppDomain, render the local report and show its pages one below the other; a
// rendering error goes to ReportError and, unless a handler marks it handled, is shown in place of the pages. It has
// no toolbar: the Show* properties are kept only.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.Reporting.WinForms
{
    public class ReportViewer : UserControl
    {
        private readonly FlowLayoutPanel pages = new FlowLayoutPanel
        {
            Dock = DockStyle.Fill,
            AutoScroll = true,
            FlowDirection = FlowDirection.TopDown,
            WrapContents = false,
            BackColor = SystemColors.AppWorkspace,
        };

        public ReportViewer()
        {
            LocalReport = new LocalReport { Viewer = this };
            Controls.Add(pages);
        }

        public event RenderingCompleteEventHandler RenderingComplete;

        public event CancelEventHandler RenderingBegin;

        public event ReportErrorEventHandler ReportError;

        /// <summary>Raised by a print button, which this viewer does not have.</summary>
        public event CancelEventHandler Print;

        [Browsable(false)]
        public LocalReport LocalReport { get; private set; }

        public bool ShowDocumentMapButton { get; set; }

        public bool ShowFindControls { get; set; }

        public bool ShowPrintButton { get; set; }

        public void RefreshReport()
        {
            CancelEventArgs begin = new CancelEventArgs();
            RenderingBegin?.Invoke(this, begin);
            if (begin.Cancel)
                return;
            ClearPages();
            try
            {
                foreach (Bitmap image in LocalReport.Load().RenderPages(96))
                    pages.Controls.Add(new PictureBox { Image = image, SizeMode = PictureBoxSizeMode.AutoSize, Margin = new Padding(8) });
            }
            catch (Exception ex)
            {
                ReportErrorEventArgs error = new ReportErrorEventArgs(ex);
                ReportError?.Invoke(this, error);
                if (!error.Handled)
                    pages.Controls.Add(new Label { Text = ex.Message, AutoSize = true, ForeColor = Color.Red, BackColor = Color.White });
                return;
            }
            RenderingComplete?.Invoke(this, new RenderingCompleteEventArgs());
        }

        private void ClearPages()
        {
            while (pages.Controls.Count > 0)
            {
                Control page = pages.Controls[0];
                pages.Controls.RemoveAt(0);
                PictureBox picture = page as PictureBox;
                if (picture != null && picture.Image != null)
                    picture.Image.Dispose();
                page.Dispose();
            }
        }
    }
}
