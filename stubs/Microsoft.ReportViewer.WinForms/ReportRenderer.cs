// Stand-in for Microsoft.Reporting.WinForms (ReportViewer): the plain renderer. It reads the report definition's
// page size, its data set (fields and data source name), its text boxes and its first data region (Tablix, List or
// Table), and lays out the data source's records as pages of text: the text boxes outside the region on every page
// and, for each record, the region's text boxes one band below the other, or one record a page where the region
// breaks pages between its instances (or where there is no region). Text box values are literals or "="
// expressions joining "..." strings, Fields!Name.Value, Globals!PageNumber and Globals!TotalPages with &.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    internal sealed class ReportRenderer
    {
        private sealed class TextItem
        {
            public RectangleF Bounds;
            public List<string> Values;
            public string Format;
            public float FontSize;
            public bool Bold;
            public bool AlignRight;
        }

        private static readonly string[] RegionNames = { "Tablix", "List", "Table" };
        private readonly Dictionary<string, string> fields = new Dictionary<string, string>();
        private readonly List<object> records = new List<object>();
        private readonly List<TextItem> staticItems = new List<TextItem>();
        private readonly List<TextItem> bandItems = new List<TextItem>();
        private readonly HashSet<string> warned = new HashSet<string>();
        private readonly PointF bandOrigin;
        private readonly float bandHeight;
        private readonly bool pageBreak = true;
        private readonly float leftMargin;
        private readonly float topMargin;

        public ReportRenderer(XDocument definition, IEnumerable<ReportDataSource> sources)
        {
            XElement report = definition.Root;
            XElement page = Child(report, "Page") ?? report;
            PageWidth = ToInches(ChildValue(page, "PageWidth") ?? "8.5in");
            PageHeight = ToInches(ChildValue(page, "PageHeight") ?? "11in");
            leftMargin = ToInches(ChildValue(page, "LeftMargin") ?? "0in");
            topMargin = ToInches(ChildValue(page, "TopMargin") ?? "0in");

            // Only the first DataSet in the definition is read and bound to a source, where
            // ReportViewer binds every data set the report declares.
            XElement dataSet = Named(report.Descendants(), "DataSet").FirstOrDefault();
            if (dataSet != null)
            {
                string name = (string)dataSet.Attribute("Name");
                foreach (XElement field in Named(dataSet.Descendants(), "Field"))
                    fields[(string)field.Attribute("Name")] = ChildValue(field, "DataField") ?? (string)field.Attribute("Name");
                ReportDataSource source = sources.FirstOrDefault(s => s.Name == name);
                if (source == null)
                    throw new InvalidOperationException("A data source instance has not been supplied for the data source '" + name + "'.");
                object value = source.Value is IListSource ? ((IListSource)source.Value).GetList() : source.Value;
                if (value is IEnumerable)
                    records.AddRange(((IEnumerable)value).Cast<object>());
                else if (value != null)
                    records.Add(value);
            }

            XElement body = Named(report.Descendants(), "Body").First();
            // Only the first Tablix, List or Table in the body is repeated per record. Text boxes
            // inside any later region count as static items and are drawn once on every page,
            // whereas ReportViewer lays out each region over its own data.
            XElement region = body.Descendants().FirstOrDefault(e => RegionNames.Contains(e.Name.LocalName));
            if (region != null)
            {
                bandOrigin = Offset(region, body);
                bandHeight = ToInches(ChildValue(region, "Height") ?? "0.25in");
                pageBreak = region.Descendants().Any(e =>
                    (e.Name.LocalName == "BreakLocation" && e.Value != "None") ||
                    (e.Name.LocalName.StartsWith("PageBreakAt") && e.Value == "true"));
            }
            foreach (XElement textbox in Named(body.Descendants(), "Textbox"))
            {
                bool inRegion = region == null || textbox.Ancestors().Contains(region);
                PointF offset = Offset(textbox, inRegion && region != null ? region : body);
                XElement style = textbox.Descendants().FirstOrDefault(e => e.Name.LocalName == "FontSize");
                (inRegion ? bandItems : staticItems).Add(new TextItem
                {
                    Bounds = new RectangleF(offset, new SizeF(ToInches(ChildValue(textbox, "Width") ?? "1in"), ToInches(ChildValue(textbox, "Height") ?? "0.25in"))),
                    Values = Named(textbox.Descendants(), "Value").Select(v => v.Value).ToList(),
                    Format = Named(textbox.Descendants(), "Format").Select(v => v.Value).FirstOrDefault(),
                    FontSize = style == null ? 10f : ToInches(style.Value) * 72f,
                    Bold = Named(textbox.Descendants(), "FontWeight").Any(v => v.Value == "Bold"),
                    AlignRight = Named(textbox.Descendants(), "TextAlign").Any(v => v.Value == "Right"),
                });
            }
        }

        public float PageWidth { get; set; }

        public float PageHeight { get; set; }

        public List<Warning> Warnings { get; } = new List<Warning>();

        /// <summary>"8.5in", "2cm", "20mm", "10pt" or "1pc" in inches.</summary>
        public static float ToInches(string size)
        {
            Match m = Regex.Match(size.Trim(), @"^([0-9.]+)\s*(in|cm|mm|pt|pc)$");
            if (!m.Success)
                throw new FormatException("'" + size + "' is not a valid size");
            float number = float.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture);
            switch (m.Groups[2].Value)
            {
                case "cm": return number / 2.54f;
                case "mm": return number / 25.4f;
                case "pt": return number / 72f;
                case "pc": return number / 6f;
                default: return number;
            }
        }

        /// <summary>The pages as images of the given resolution.</summary>
        public List<Bitmap> RenderPages(int dpi)
        {
            List<List<object>> pages = new List<List<object>>();
            int perPage = pageBreak || bandHeight <= 0 ? 1 : Math.Max(1, (int)((PageHeight - topMargin - bandOrigin.Y) / bandHeight));
            for (int i = 0; i < records.Count; i += perPage)
                pages.Add(records.Skip(i).Take(perPage).ToList());
            if (pages.Count == 0)
                pages.Add(new List<object>());

            List<Bitmap> images = new List<Bitmap>();
            for (int p = 0; p < pages.Count; p++)
            {
                Bitmap image = new Bitmap((int)(PageWidth * dpi), (int)(PageHeight * dpi));
                image.SetResolution(dpi, dpi);
                using (Graphics g = Graphics.FromImage(image))
                {
                    g.Clear(Color.White);
                    object first = pages[p].FirstOrDefault() ?? records.FirstOrDefault();
                    foreach (TextItem item in staticItems)
                        Draw(g, item, new PointF(leftMargin, topMargin), dpi, first, p + 1, pages.Count);
                    for (int r = 0; r < pages[p].Count; r++)
                    {
                        PointF origin = new PointF(leftMargin + bandOrigin.X, topMargin + bandOrigin.Y + r * bandHeight);
                        foreach (TextItem item in bandItems)
                            Draw(g, item, origin, dpi, pages[p][r], p + 1, pages.Count);
                    }
                }
                images.Add(image);
            }
            return images;
        }

        private void Draw(Graphics g, TextItem item, PointF origin, int dpi, object record, int page, int totalPages)
        {
            string text = string.Concat(item.Values.Select(v => Evaluate(v, item.Format, record, page, totalPages)));
            RectangleF bounds = new RectangleF((origin.X + item.Bounds.X) * dpi, (origin.Y + item.Bounds.Y) * dpi, item.Bounds.Width * dpi, item.Bounds.Height * dpi);
            // Every text box is drawn in Arial and black with no clipping, ignoring the
            // FontFamily, Color and other styles that ReportViewer honours. Only FontSize,
            // FontWeight Bold and TextAlign Right are read.
            using (Font font = new Font("Arial", item.FontSize, item.Bold ? FontStyle.Bold : FontStyle.Regular, GraphicsUnit.Point))
            using (StringFormat format = new StringFormat(StringFormatFlags.NoClip) { Alignment = item.AlignRight ? StringAlignment.Far : StringAlignment.Near })
                g.DrawString(text, font, Brushes.Black, bounds, format);
        }

        private string Evaluate(string expression, string format, object record, int page, int totalPages)
        {
            if (!expression.StartsWith("="))
                return expression;
            StringBuilder text = new StringBuilder();
            // Only & joins of quoted strings, Fields!Name.Value, Globals!PageNumber and
            // Globals!TotalPages are evaluated. Any other term gives "#Error" and a warning, where
            // ReportViewer evaluates full Visual Basic expressions.
            foreach (Match term in Regex.Matches(expression.Substring(1), "\\s*(\"(?:[^\"]|\"\")*\"|[^&]+?)\\s*(?:&|$)"))
            {
                string t = term.Groups[1].Value;
                Match field = Regex.Match(t, @"^Fields!(\w+)\.Value$");
                if (t.StartsWith("\""))
                    text.Append(t.Substring(1, t.Length - 2).Replace("\"\"", "\""));
                else if (field.Success)
                    text.Append(FieldText(record, field.Groups[1].Value, format));
                else if (t == "Globals!PageNumber")
                    text.Append(page);
                else if (t == "Globals!TotalPages")
                    text.Append(totalPages);
                else
                {
                    Warn("The expression '" + expression + "' is not served by this renderer");
                    text.Append("#Error");
                }
            }
            return text.ToString();
        }

        private string FieldText(object record, string name, string format)
        {
            string dataField;
            if (!fields.TryGetValue(name, out dataField))
            {
                Warn("The field '" + name + "' is not in the data set");
                return "#Error";
            }
            if (record == null)
                return string.Empty;
            PropertyDescriptor property = TypeDescriptor.GetProperties(record).Find(dataField, true);
            if (property == null)
            {
                Warn("The data source has no field '" + dataField + "'");
                return "#Error";
            }
            object value = property.GetValue(record);
            if (value is IFormattable && !string.IsNullOrEmpty(format))
                return ((IFormattable)value).ToString(format, CultureInfo.CurrentCulture);
            return Convert.ToString(value, CultureInfo.CurrentCulture);
        }

        private void Warn(string message)
        {
            if (warned.Add(message))
                Warnings.Add(new Warning(message));
        }

        /// <summary>The position of an item in the container, adding up the Left and Top of the items between.</summary>
        private static PointF Offset(XElement item, XElement container)
        {
            float left = 0, top = 0;
            for (XElement e = item; e != null && e != container; e = e.Parent)
            {
                left += ToInches(ChildValue(e, "Left") ?? "0in");
                top += ToInches(ChildValue(e, "Top") ?? "0in");
            }
            return new PointF(left, top);
        }

        private static IEnumerable<XElement> Named(IEnumerable<XElement> elements, string localName)
        {
            return elements.Where(e => e.Name.LocalName == localName);
        }

        private static XElement Child(XElement parent, string localName)
        {
            return Named(parent.Elements(), localName).FirstOrDefault();
        }

        private static string ChildValue(XElement parent, string localName)
        {
            XElement child = Child(parent, localName);
            return child == null ? null : child.Value;
        }
    }
}
