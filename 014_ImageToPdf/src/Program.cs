using System;
using System.Windows.Forms;

namespace ImageToPdf
{
    static class Program
    {
        /// <summary>
        /// Shows the main window with the conversion settings it works on.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new frmMain(new ConversionUtils()));
        }
    }
}
