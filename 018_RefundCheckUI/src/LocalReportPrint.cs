/*
 * Renders a LocalReport into in-memory PNG pages and then prints them. Render calls CreateStream
 * once a page to fill the shared pages list. PrintPage is hooked only for one Print call and reads
 * those streams in order through pageIndex. Every stream is disposed when the run ends.
 */
using Microsoft.Reporting.WinForms;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.IO;
using System.Text;

namespace Quatezo.MedicsElite.Common {
	/// <summary>
	/// Prints a local report page by page: the report is rendered to one image a page, sized to the
	/// document's paper, and each page is drawn on its own printed page. OnPagePrinted is raised after each
	/// page with its 0-based index.
	/// </summary>
	public class LocalReportPrint {

		private readonly List<Stream> pages = new List<Stream>();
		private int pageIndex;

		public event EventHandler<PrintedEventArgs> OnPagePrinted;

		public LocalReportPrint() {
			this.Document = new PrintDocument();
		}

		public PrintDocument Document { get; private set; }

		public void PrintDocument(LocalReport report, PrintDocument document) {
			PaperSize paper = document.DefaultPageSettings.PaperSize;
			bool landscape = document.DefaultPageSettings.Landscape;
			// Paper sizes are in hundredths of an inch, and landscape swaps width and height:
			// Letter landscape, 850 by 1100, gives PageWidth 11in and PageHeight 8.5in. The
			// invariant culture keeps the decimal point a dot.
			string deviceInfo = string.Format(CultureInfo.InvariantCulture,
				"<DeviceInfo><OutputFormat>PNG</OutputFormat><PageWidth>{0}in</PageWidth><PageHeight>{1}in</PageHeight><DpiX>150</DpiX></DeviceInfo>",
				(landscape ? paper.Height : paper.Width) / 100.0, (landscape ? paper.Width : paper.Height) / 100.0);
			Warning[] warnings;
			try {
				report.Render("Image", deviceInfo, this.CreateStream, out warnings);
				foreach ( Warning warning in warnings )
					Trace.WriteLine(warning.Message);
				this.pageIndex = 0;
				document.PrintPage += this.PrintPage;
				try {
					document.Print();
				}
				finally {
					// Unhooked even when printing fails, so a later call does not add a second
					// handler to the same document.
					document.PrintPage -= this.PrintPage;
				}
			}
			finally {
				foreach ( Stream page in this.pages )
					page.Dispose();
				this.pages.Clear();
			}
		}

		private Stream CreateStream(string name, string extension, Encoding encoding, string mimeType, bool willSeek) {
			Stream page = new MemoryStream();
			this.pages.Add(page);
			return page;
		}

		private void PrintPage(object sender, PrintPageEventArgs e) {
			Stream page = this.pages[this.pageIndex];
			// Render writes each stream, which leaves its position past the data, so it is rewound
			// before the image is read.
			page.Position = 0;
			using ( Image image = Image.FromStream(page) )
				e.Graphics.DrawImage(image, e.PageBounds);

			PrintedEventArgs printed = new PrintedEventArgs(this.pageIndex);
			this.OnPagePrinted?.Invoke(this, printed);
			this.pageIndex++;
			e.Cancel = printed.Cancel;
			// With 3 pages, printing index 2 raises pageIndex to 3, which equals Count, so
			// printing stops; a handler that sets Cancel stops it sooner.
			e.HasMorePages = !printed.Cancel && this.pageIndex < this.pages.Count;
		}
	}
}
