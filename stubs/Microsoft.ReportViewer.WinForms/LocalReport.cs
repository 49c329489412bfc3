// Stand-in for Microsoft.Reporting.WinForms (ReportViewer): a report definition (RDLC file or embedded resource)
// with its data sources, rendered page by page to images by ReportRenderer.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Policy;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    public sealed class LocalReport
    {
        private string reportPath;
        private string reportEmbeddedResource;
        private Assembly resourceAssembly;

        public LocalReport()
        {
            DataSources = new ReportDataSourceCollection();
        }

        public ReportDataSourceCollection DataSources { get; private set; }

        public string DisplayName { get; set; }

        public bool EnableExternalImages { get; set; }

        public bool EnableHyperlinks { get; set; }

        /// <summary>The definition's file; setting it replaces an embedded definition.</summary>
        public string ReportPath
        {
            get { return reportPath; }
            set
            {
                reportPath = value;
                reportEmbeddedResource = null;
            }
        }

        /// <summary>A manifest resource of the assembly that sets it; setting it replaces a definition file.</summary>
        public string ReportEmbeddedResource
        {
            get { return reportEmbeddedResource; }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                reportEmbeddedResource = value;
                resourceAssembly = Assembly.GetCallingAssembly();
                reportPath = null;
            }
        }

        /// <summary>The viewer that shows this report, if any.</summary>
        internal ReportViewer Viewer { get; set; }

        /// <summary>
        /// Lets report expressions run in the caller's domain and runs the report again, as 018's callers expect of
        /// it: the viewer showing the report shows it anew. This renderer runs no report code, so there is nothing
        /// to sandbox.
        /// </summary>
        public void ExecuteReportInCurrentAppDomain(Evidence reportEvidence)
        {
            if (Viewer != null)
                Viewer.RefreshReport();
        }

        /// <summary>
        /// Renders the report in the "Image" format, one stream a page, made by createStream. The device info may
        /// give OutputFormat (PNG, BMP, JPEG or GIF), PageWidth, PageHeight and DpiX.
        /// </summary>
        public void Render(string format, string deviceInfo, CreateStreamCallback createStream, out Warning[] warnings)
        {
            if (!string.Equals(format, "Image", StringComparison.OrdinalIgnoreCase))
                throw new NotSupportedException("The rendering extension '" + format + "' is not served");
            XElement info = string.IsNullOrEmpty(deviceInfo) ? new XElement("DeviceInfo") : XElement.Parse(deviceInfo);
            string outputFormat = ((string)info.Element("OutputFormat") ?? "PNG").ToUpperInvariant();
            ImageFormat imageFormat;
            switch (outputFormat)
            {
                case "PNG": imageFormat = ImageFormat.Png; break;
                case "BMP": imageFormat = ImageFormat.Bmp; break;
                case "JPEG": imageFormat = ImageFormat.Jpeg; break;
                case "GIF": imageFormat = ImageFormat.Gif; break;
                default: throw new NotSupportedException("The output format '" + outputFormat + "' is not served");
            }
            ReportRenderer renderer = Load();
            int dpi = info.Element("DpiX") == null ? 96 : int.Parse((string)info.Element("DpiX"), CultureInfo.InvariantCulture);
            if (info.Element("PageWidth") != null)
                renderer.PageWidth = ReportRenderer.ToInches((string)info.Element("PageWidth"));
            if (info.Element("PageHeight") != null)
                renderer.PageHeight = ReportRenderer.ToInches((string)info.Element("PageHeight"));
            int page = 0;
            foreach (Bitmap image in renderer.RenderPages(dpi))
            {
                using (image)
                {
                    page++;
                    Stream stream = createStream(DisplayName + "_" + page, outputFormat.ToLowerInvariant(), null,
                        "image/" + outputFormat.ToLowerInvariant(), false);
                    image.Save(stream, imageFormat);
                }
            }
            warnings = renderer.Warnings.ToArray();
        }

        /// <summary>Reads the definition and finds the records of its data set.</summary>
        internal ReportRenderer Load()
        {
            XDocument definition;
            if (!string.IsNullOrEmpty(reportPath))
            {
                using (Stream file = File.OpenRead(reportPath))
                    definition = XDocument.Load(file);
            }
            else if (!string.IsNullOrEmpty(reportEmbeddedResource))
            {
                using (Stream resource = resourceAssembly.GetManifestResourceStream(reportEmbeddedResource))
                {
                    if (resource == null)
                        throw new FileNotFoundException("The report definition resource was not found", reportEmbeddedResource);
                    definition = XDocument.Load(resource);
                }
            }
            else
                throw new InvalidOperationException("The report definition for report '" + DisplayName + "' has not been specified");
            return new ReportRenderer(definition, DataSources);
        }
    }
}
