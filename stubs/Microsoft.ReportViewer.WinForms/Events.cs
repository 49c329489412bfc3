// Stand-in for Microsoft.Reporting.WinForms (ReportViewer): the viewer's event types and the renderer's warnings.
using System;
using System.IO;
using System.Text;

namespace Microsoft.Reporting.WinForms
{
    public delegate void RenderingCompleteEventHandler(object sender, RenderingCompleteEventArgs e);

    public delegate void ReportErrorEventHandler(object sender, ReportErrorEventArgs e);

    /// <summary>Called by LocalReport.Render for each page: returns the stream that page is written to.</summary>
    public delegate Stream CreateStreamCallback(string name, string extension, Encoding encoding, string mimeType, bool willSeek);

    public class RenderingCompleteEventArgs : EventArgs { }

    public class ReportErrorEventArgs : EventArgs
    {
        public ReportErrorEventArgs(Exception exception)
        {
            Exception = exception;
        }

        public Exception Exception { get; private set; }

        /// <summary>Set by a handler that has dealt with the error; otherwise the viewer shows it.</summary>
        public bool Handled { get; set; }
    }

    public sealed class Warning
    {
        internal Warning(string message)
        {
            Message = message;
        }

        public string Message { get; private set; }
    }
}
