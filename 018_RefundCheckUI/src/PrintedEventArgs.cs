using System;

namespace Quatezo.MedicsElite.Common {
	/// <summary>
	/// Raised by LocalReportPrint for each page it prints. PrintedPage is the 0-based page index; a handler
	/// sets Cancel to stop the print run.
	/// </summary>
	public class PrintedEventArgs : EventArgs {

		public PrintedEventArgs(int printedPage) {
			this.PrintedPage = printedPage;
		}

		public int PrintedPage { get; private set; }

		public bool NeedRefresh { get; set; }

		public string Message { get; set; }

		public bool Cancel { get; set; }
	}
}
