/*
 * Checks ImageToPdf's ConversionUtils by converting real image files the same way frmMain does and
 * reading the PDFs back with iTextSharp. The Convert helper runs a conversion, matches the output
 * names it reports against the expected ones, and checks that every page is A4 portrait. WriteTiff
 * builds multi-page TIFFs by hand so the tests do not need an encoder that can save them.
 * AssertTurnedToPageWidth parses an image's placement from a page's content stream to prove a
 * landscape image was turned upright. Each test works in its own temp folder, removed on Dispose.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using ImageToPdf;
using iTextSharp.text.pdf;
using Xunit;

namespace CSharpTests
{
    /// <summary>
    /// Converts images as frmMain does (options set on ConversionUtils, then Convert) and reads the
    /// PDFs back.
    /// </summary>
    public class ImageToPdfTests : IDisposable
    {
        // Outputs are joined with "\"; without MONO_IOMAP they land beside the source folder, so
        // the source folder sits inside the folder that is removed afterwards.
        readonly string root = Path.Combine(Path.GetTempPath(), "ImageToPdfTests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The source folder inside root, where inputs are written and outputs are looked for.
        /// </summary>
        readonly string dir;

        public ImageToPdfTests()
        {
            dir = Path.Combine(root, "in");
            Directory.CreateDirectory(dir);
        }

        public void Dispose()
        {
            // Recursive, so anything written beside the source folder is removed with it.
            Directory.Delete(root, true);
        }

        /// <summary>
        /// A JPEG with or without an extension must still give scan.pdf with a single page.
        /// </summary>
        [Theory]
        [InlineData("scan.jpg")]
        [InlineData("scan")]
        public void Convert_SingleJpeg_WritesOneA4Page(string name)
        {
            string jpg = Path.Combine(dir, name);
            new Bitmap(300, 400).Save(jpg, ImageFormat.Jpeg);
            Assert.Equal(new[] { 1 }, Convert(new ConversionUtils(), jpg, "scan.pdf"));
        }

        [Fact]
        public void LoadAndConvert_MultiPageTiffs_WriteAllPagesToAPdfNamedAfterEach()
        {
            string tif = WriteTiff(Path.Combine(dir, "fax.tif"), 3);
            ConversionUtils utils = new ConversionUtils();
            utils.LoadImageFile(tif);
            // LoadImageFile keeps every page of the TIFF, three here.
            Assert.Equal(3, utils.tiffimages.Length);
            Assert.Equal(new[] { 3 }, Convert(utils, tif, "fax.pdf"));
            // A second, different TIFF through the same object gets its own PDF with its own page
            // count.
            Assert.Equal(new[] { 2 }, Convert(utils, WriteTiff(Path.Combine(dir, "memo.tif"), 2), "memo.pdf"));
            PdfReader reader = new PdfReader(dir + "\\fax.pdf");
            Assert.Equal(3, reader.NumberOfPages);
            reader.Close();
        }

        [Fact]
        public void Convert_SplitTiff_WritesSplitNumPagesPerFile()
        {
            string tif = WriteTiff(Path.Combine(dir, "fax.tif"), 3);
            ConversionUtils utils = new ConversionUtils { SplitNumPages = 2 };
            // Three pages split two per file give fax_1.pdf with 2 pages and fax_2.pdf with 1.
            Assert.Equal(new[] { 2, 1 }, Convert(utils, tif, "fax_1.pdf", "fax_2.pdf"));
        }

        [Theory]
        [InlineData(1, 0, new[] { "fax.pdf" })]
        [InlineData(3, 0, new[] { "fax.pdf" })]
        [InlineData(3, 2, new[] { "fax_1.pdf", "fax_2.pdf" })]
        public void Convert_Again_RewritesWholeFiles(int pages, int split, string[] expected)
        {
            string tif = WriteTiff(Path.Combine(dir, "fax.tif"), pages);
            ConversionUtils utils = new ConversionUtils { SplitNumPages = split };
            int[] first = Convert(utils, tif, expected);
            // A second conversion of the same source must give the same page counts, so files are
            // rewritten rather than added to.
            Assert.Equal(first, Convert(utils, tif, expected));
        }

        [Fact]
        public void Forward_StopsAtTheLoadedFilesLastPage_WhateverWasConverted()
        {
            ConversionUtils utils = new ConversionUtils();
            utils.LoadImageFile(WriteTiff(Path.Combine(dir, "fax.tif"), 3));
            // The converted file has 5 pages and the loaded one 3, so the page label shows which
            // file the form pages through.
            Convert(utils, WriteTiff(Path.Combine(dir, "big.tif"), 5), "big.pdf");
            using (Form form = (Form)Activator.CreateInstance(typeof(ConversionUtils).Assembly.GetType("ImageToPdf.frmMain"), utils))
            {
                form.Show();
                ((Button)form.Controls.Find("btnOriginal", true)[0]).PerformClick();
                // Three forward clicks from the first page would pass page 3 unless paging stops
                // at the loaded file's last page.
                for (int k = 0; k < 3; k++)
                    ((Button)form.Controls.Find("btnForward", true)[0]).PerformClick();
                Assert.Equal("3", form.Controls.Find("lblPage", true)[0].Text);
            }
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void Convert_LandscapeImage_IsTurnedOntoThePage(bool rotateToFit)
        {
            string png = Path.Combine(dir, "wide.png");
            new Bitmap(400, 300).Save(png, ImageFormat.Png);
            ConversionUtils utils = new ConversionUtils { RotateToFit = rotateToFit };
            // Both with and without RotateToFit, the 400x300 image must end up upright across the
            // page's width.
            Assert.Equal(new[] { 1 }, Convert(utils, png, "wide.pdf"));
            AssertTurnedToPageWidth("wide.pdf", 1);
        }

        [Theory]
        [InlineData(0, "fax.pdf")]
        [InlineData(2, "fax_1.pdf")]
        public void Convert_LandscapeTiffPage_IsTurnedToThePageWidth(int split, string pdf)
        {
            ConversionUtils utils = new ConversionUtils { SplitNumPages = split };
            // WriteTiff's second page is 40x30, so page 2 is the landscape one, and with a split
            // of 2 both pages still land in fax_1.pdf.
            Assert.Equal(new[] { 2 }, Convert(utils, WriteTiff(Path.Combine(dir, "fax.tif"), 2), pdf));
            AssertTurnedToPageWidth(pdf, 2);
        }

        /// <summary>
        /// Reads the image's placement "a b c d e f cm" on the page: its box must lie on the page,
        /// taller than wide, as wide as the page.
        /// </summary>
        void AssertTurnedToPageWidth(string pdf, int page)
        {
            PdfReader reader = new PdfReader(dir + "\\" + pdf); // as Convert names it
            // The first "a b c d e f cm" in the page content is taken as the image's
            // transformation matrix.
            Match m = Regex.Match(Encoding.ASCII.GetString(reader.GetPageContent(page)), @"(\S+) (\S+) (\S+) (\S+) (\S+) (\S+) cm");
            float[] v = Enumerable.Range(1, 6).Select(k => float.Parse(m.Groups[k].Value, CultureInfo.InvariantCulture)).ToArray();
            reader.Close();
            // The image fills the unit square, so its box is e or f plus the negative and positive
            // parts of a and c, or of b and d; this still holds when the matrix rotates the image.
            float left = v[4] + Math.Min(0, v[0]) + Math.Min(0, v[2]), right = v[4] + Math.Max(0, v[0]) + Math.Max(0, v[2]);
            float bottom = v[5] + Math.Min(0, v[1]) + Math.Min(0, v[3]), top = v[5] + Math.Max(0, v[1]) + Math.Max(0, v[3]);
            // The box must lie within the 595 x 842 point page, allowing one point of slack at
            // each edge.
            Assert.True(left > -1 && right < 596 && bottom > -1 && top < 843, string.Join(" ", v));
            Assert.True(top - bottom > right - left, string.Join(" ", v));
            // The width is compared after rounding to whole points.
            Assert.Equal(595, right - left, 0);
        }

        /// <summary>
        /// Runs Convert, checks it lists the expected files, and returns each file's page count after
        /// checking every page is A4 portrait.
        /// </summary>
        static int[] Convert(ConversionUtils utils, string source, params string[] expected)
        {
            string results = "";
            Assert.True(utils.Convert(source, ref results));
            // Convert reports its output paths separated by "|", with empty pieces skipped.
            string[] files = results.Split('|').Where(f => f.Length > 0).ToArray();
            // Only the part after the last backslash is compared, since outputs are joined with
            // "\".
            Assert.Equal(expected, files.Select(f => f.Substring(f.LastIndexOf('\\') + 1)));
            return files.Select(f =>
            {
                PdfReader reader = new PdfReader(f);
                for (int p = 1; p <= reader.NumberOfPages; p++)
                {
                    // 595 x 842 points is A4 portrait, and every page must have that size.
                    Assert.Equal(595, reader.GetPageSize(p).Width, 0);
                    Assert.Equal(842, reader.GetPageSize(p).Height, 0);
                }
                reader.Close();
                return reader.NumberOfPages;
            }).ToArray();
        }

        /// <summary>
        /// Writes an uncompressed 8-bit grey TIFF whose pages alternate portrait 30x40 and landscape
        /// 40x30 (libgdiplus cannot save multi-page TIFFs).
        /// </summary>
        static string WriteTiff(string path, int pages)
        {
            using (BinaryWriter w = new BinaryWriter(File.Create(path)))
            {
                // The 4-byte header is followed by the offset of the first directory, 8, which is
                // right after the header.
                w.Write(0x002A4949); // "II", 42
                w.Write(8);
                for (int k = 0; k < pages; k++)
                {
                    // Each directory is 2 bytes of count, 9 entries of 12 bytes and a 4-byte next
                    // offset, 114 bytes in all, so the pixels start 114 bytes past its start;
                    // width 30 gives height 40 and width 40 gives height 30, 1200 bytes either
                    // way.
                    int width = k % 2 == 0 ? 30 : 40, height = 1200 / width, data = (int)w.BaseStream.Position + 114;
                    w.Write((short)9);
                    int[,] tags = { { 256, width }, { 257, height }, { 258, 8 }, { 259, 1 }, { 262, 1 }, { 273, data }, { 277, 1 }, { 278, height }, { 279, 1200 } };
                    for (int t = 0; t < 9; t++)
                    {
                        w.Write((short)tags[t, 0]);
                        w.Write((short)4); // LONG
                        w.Write(1);
                        w.Write(tags[t, 1]);
                    }
                    // The next directory follows this page's 1200 pixel bytes, and the last page
                    // writes 0 to end the chain.
                    w.Write(k + 1 < pages ? data + 1200 : 0);
                    // Each page is one flat grey, 40 on the first and 100 on the second, so pages
                    // differ.
                    w.Write(Enumerable.Repeat((byte)(60 * k + 40), 1200).ToArray());
                }
            }
            return path;
        }
    }
}
