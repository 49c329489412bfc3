/*
 * Converts image files to PDF with iTextSharp, and also splits a multi-page image into single-page
 * images for preview. Convert checks the frame count and the split setting. A single-frame file
 * goes to GenerateImagePdf, an unsplit multi-frame file goes to GenerateTiffPdf, and a split file
 * is handled inline with one PDF per group of frames. Every multi-frame path pulls each frame out
 * the same way: clone the source, select the frame, re-encode it in the format GetImageFormat
 * picks, and decode it again. The public fields and properties act as options that callers set
 * before Convert, and they also hold results that GetTiffImages leaves behind for the caller to
 * read.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using System.IO;


using iTextSharp.text;
using iTextSharp.text.pdf;

using Image = System.Drawing.Image;

namespace ImageToPdf
{

    /// <summary>
    /// One instance holds both the conversion options and the last loaded pages, so a caller should
    /// set SplitNumPages and RotateToFit before each Convert call.
    /// </summary>
    public class ConversionUtils
    {
        #region Variables
        /// <summary>
        /// Number of frames per output PDF; zero or a negative value means a multi-frame file is
        /// written as one PDF.
        /// </summary>
        public int SplitNumPages = 0;
        public int fragsize = 128 * 3600;
        /// <summary>
        /// Single-frame images produced by GetTiffImages, in frame order; it is null until a file
        /// is loaded.
        /// </summary>
        public Image[] tiffimages;
        /// <summary>
        /// Frame count of the last file read, written by both GetTiffImages and Convert.
        /// </summary>
        public int pgCount;
        #endregion

        #region Properties
        /// <summary>
        /// A PdfWriter page-mode value, set to PageModeUseNone by the constructor.
        /// </summary>
        public int DefaultTab { get; set; }
        /// <summary>
        /// When true, landscape images are turned 90 degrees to suit the portrait A4 page; when
        /// false, the code paths below use 270 degrees or no turn.
        /// </summary>
        public bool RotateToFit { get; set; }
        #endregion

        #region Constructor
        public ConversionUtils()
        {
            DefaultTab = PdfWriter.PageModeUseNone;
            RotateToFit = true;
        }
        #endregion

        #region Functions

        /// <summary>
        /// Loads a tiff image then from it creates an array of TIFFS each with a single page
        ///  These may then be displayed and converted to PDF
        /// </summary>
        /// <param name="imgfile">name of file to load</param>
        public void GetTiffImages(string imgfile)
        {
            using Image bmp = Image.FromFile(imgfile);
            // The array is sized by the page-dimension frame count, and the loop below fills it
            // with index i across all frame dimensions.
            pgCount = bmp.GetFrameCount(FrameDimension.Page);
            tiffimages = new Bitmap[pgCount];
            int i = 0;
            foreach (Guid gd in bmp.FrameDimensionsList)
            {
                int frameCount = bmp.GetFrameCount(new FrameDimension(gd));
                // For TIFF input this gives PNG, so each stored page is a standalone PNG-encoded
                // image.
                ImageFormat imgfmt = GetImageFormat(imgfile);

                Bitmap b = null;
                for (int j = 0; j < frameCount; j++)
                {
                    // The frame is selected on a copy, and the copy is disposed right after
                    // encoding. The source stays as loaded until the using declaration disposes
                    // it, which also releases the file Image.FromFile kept open.
                    b = (Bitmap)bmp.Clone();
                    b.SelectActiveFrame(new FrameDimension(gd), j);
                    // The stream is not disposed because an Image created by Image.FromStream
                    // needs its stream for as long as the image lives.
                    MemoryStream ms = new MemoryStream();
                    b.Save(ms, imgfmt);
                    b.Dispose();
                    tiffimages[i] = Image.FromStream(ms);
                    i++;
                }

            }
        }

        /// <summary>
        /// Loads an image file
        /// </summary>
        /// <param name="imgfile">name of file to load</param>
        public void LoadImageFile(string imgfile)
        {
            // Clearing first means that if the file fails to load, no pages from the previous file
            // remain for the preview to show.
            tiffimages = null;
            GetTiffImages(imgfile);
        }

        /// <summary>
        /// Converts image file to PDF. Image can be of any accepted format.
        /// Multi-frame image will split image to 1 page per frame
        /// Optionally will break resultant PDFs at set number of pages
        /// Can handle mixed page sizes
        /// </summary>
        /// <param name="img">name of file to must be full path </param>
        /// <param name="outputs">retrieval of all results paths within a single string seperated by | </param>
        /// <returns>success or failure of procedure</returns>
        public bool Convert(string img, ref string outputs)
        {
            
            // A missing file returns false with no message.
            if (System.IO.File.Exists(img))
            {
                using Image b = Image.FromFile(img);

                pgCount = b.GetFrameCount(FrameDimension.Page);
                // The document is A4 portrait with 25.4-unit margins. The split loop replaces it
                // with a fresh document of the same settings for each part.
                Document document = new Document(iTextSharp.text.PageSize.A4, 25.4f, 25.4f, 25.4f, 25.4f);//default to a4 normal portrait

                // The package does not close the stream it is given when the document closes.
                System.IO.FileStream part = null;
               
                try
                {
                    // Output PDFs are written next to the source file, named after its base name.
                    string lastpath = new System.IO.FileInfo(img).DirectoryName;
                    string lastfile = System.IO.Path.GetFileNameWithoutExtension(img);
                    int pgs = b.GetFrameCount(FrameDimension.Page);
                    // A single image such as dir\a.png becomes dir\a.pdf, and outputs becomes
                    // "dir\a.pdf|".
                    if (pgs <= 1)
                    {
                        string filepath = lastpath + "\\" + lastfile + ".pdf";
                        if (!GenerateImagePdf(img, filepath))
                            return false;
                        outputs = filepath + "|";
                        return true;
                    }
                    // With no split, a multi-frame file goes to one PDF named after it.
                    if (SplitNumPages <= 0)
                    {
                        string path = lastpath + "\\" + lastfile + ".pdf";
                        if (!GenerateTiffPdf(img, path))
                            return false;

                        outputs = path + "|";
                        return true;

                    }
               

                    // pb counts the parts opened so far and numbers the next file name.
                    int pb = 0;
                    outputs = "";
                    foreach (Guid gd in b.FrameDimensionsList)
                    {
                        int frameCount = b.GetFrameCount(new FrameDimension(gd));
                        ImageFormat imgfmt = GetImageFormat(img);

                        for (var j = 0; j < frameCount; j++)
                        {
                            // A new part starts every SplitNumPages frames. For example, 7 frames
                            // with a split of 3 open parts at j=0, 3 and 6, giving name_1, name_2
                            // and name_3 with 3, 3 and 1 pages.
                            if (j % SplitNumPages == 0)
                            {
                                if (pb > 0)
                                {
                                    // The previous document is closed before its stream so that
                                    // its remaining content is written out first.
                                    document.Close();
                                    part.Close();
                                }
                            
                                string path = lastpath + "\\" + lastfile + "_" + (pb + 1).ToString() + ".pdf";
                                outputs += path + "|";
                                document = new Document(iTextSharp.text.PageSize.A4, 25.4f, 25.4f, 25.4f, 25.4f);
                                try
                                {
                                    // The assignment inside the call keeps part pointing at the
                                    // current stream, so the finally block can close the last
                                    // part.
                                    PdfWriter.GetInstance(document, part = new System.IO.FileStream(path, System.IO.FileMode.Create));
                                }
                                catch (System.IO.IOException ex)
                                {
                                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                                    return false;
                                }
                                document.Open();
                                pb++;
                            }


                            // In iTextSharp, NewPage on a still-empty page does nothing, so the
                            // first frame of a part does not leave a blank page.
                            document.NewPage();
                            // This extracts the frame as in GetTiffImages: select it on a clone,
                            // encode it to memory, and decode it as an independent image.
                            Bitmap b2 = (Bitmap)b.Clone();
                            b2.SelectActiveFrame(new FrameDimension(gd), j);
                            MemoryStream ms = new MemoryStream();
                            b2.Save(ms, imgfmt);
                            b2.Dispose();
                            Image img2 = Image.FromStream(ms);
                            iTextSharp.text.Image i = GetInstance(img2, imgfmt);
                            // The image is turned when a landscape frame meets a portrait page
                            // with RotateToFit on, or a landscape page with it off. For example, a
                            // 1000x700 frame on A4 portrait with RotateToFit is turned 90 degrees.
                            if (img2.Width > img2.Height && ((document.PageSize.Height > document.PageSize.Width && RotateToFit)|| (document.PageSize.Height < document.PageSize.Width && !RotateToFit)))
                            {
                                try
                                {
                                    if (RotateToFit)
                                    {
                                        // The pixels themselves are rotated, so i must be rebuilt
                                        // from the rotated bitmap; the earlier i still holds the
                                        // unrotated bytes.
                                        img2.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                        i = GetInstance(img2, imgfmt);
                                        i.SetAbsolutePosition(0, 0);
                                        // The image is placed at the page origin and scaled to the
                                        // whole page size, so the document margins do not limit
                                        // it.
                                        i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                                    }
                                    else
                                    {
                                        img2.RotateFlip(RotateFlipType.Rotate270FlipNone);
                                        i = GetInstance(img2, imgfmt);
                                        i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                                        i.SetAbsolutePosition(0, 0);
                                    }
                                    
                                }
                                catch (Exception ex)
                                {
                                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                                    return false;
                                }
                               
                            }
                            else
                            {
                                try
                                {
                                    i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                                    i.SetAbsolutePosition(0, 0);
                                }
                                catch (Exception ex)
                                {
                                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error"); 
                                    return false;
                                }
                                
                            }
                            try
                            {
                                document.Add(i);
                            }
                            catch(Exception ex)
                            {
                                System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                                return false;
                            }
                            // img2 is disposed only after document.Add, because i was built from
                            // bytes encoded from it.
                            img2.Dispose();

                        }

                    }

                    // Closing the last part here writes it out; the finally block then closes its
                    // stream.
                    document.Close();

                }
                catch (System.IO.IOException)
                {
                    return false;
                }
                finally
                {
                    part?.Close();
                }
            }
            else
            {
                return false;
            }
            return true;
        }



        /// <summary>
        /// Used by Convert function to generate PDF from single image file
        /// </summary>
        /// <param name="img"> full image file </param>
        /// <param name="filename"> full path and file name</param>
        private bool GenerateImagePdf(string img, string filename)
        {
            using Image b = Image.FromFile(img);
            // The same A4 document settings are used as in Convert.
            Document document = new Document(iTextSharp.text.PageSize.A4, 25.4f, 25.4f, 25.4f, 25.4f);
            using System.IO.FileStream stream = new System.IO.FileStream(filename, System.IO.FileMode.Create);
            // The writer binds the document to the stream. Both using declarations dispose at
            // method end, after document.Close has run.
            PdfWriter.GetInstance(document, stream);
            document.Open();
            // Here iTextSharp reads the image straight from the file path, with no re-encoding.
            iTextSharp.text.Image i = iTextSharp.text.Image.GetInstance(img);
            // Unlike the split path, this check looks only at the image shape: any landscape image
            // is turned, 90 degrees with RotateToFit and 270 degrees without it.
            if (i.Width > i.Height)
            {
                try
                {
                    if (RotateToFit)
                    {
                        // Here the placed image is rotated by iTextSharp and the pixels are left
                        // as they are, unlike the multi-frame path. ScaleToFit fits the rotated box.
                        i.RotationDegrees = 90;
                        i.SetAbsolutePosition(0, 0);
                        i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                    }
                    else
                    {
                        i.RotationDegrees = 270;
                        i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                        i.SetAbsolutePosition(0, 0);
                    }
                }
                catch (Exception ex)
                {
                     System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                    // The document is closed on failure so the partial PDF is finished before the
                    // stream is disposed.
                    document.Close();
                    return false;
                }

            }
            else
            {
                try
                {
                    i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                    i.SetAbsolutePosition(0, 0);
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                    document.Close();
                    return false;
                }

            }
            document.Add(i);
            document.Close();
            return true;
        }

        /// <summary>
        /// Used by Convert function to generate PDF from multi-frame image file
        /// </summary>
        /// <param name="img"> full tiff image file </param>
        /// <param name="file">full path and file name</param>
        private bool GenerateTiffPdf(string img, string file)
        {
            using Image b = Image.FromFile(img);
            // Every frame of the file goes into this one document, one frame per page.
            Document document = new Document(iTextSharp.text.PageSize.A4, 25.4f, 25.4f, 25.4f, 25.4f);

            using System.IO.FileStream stream = new System.IO.FileStream(file, System.IO.FileMode.Create);
            PdfWriter.GetInstance(document, stream);
            document.Open();

            foreach (Guid gd in b.FrameDimensionsList)
            {
                int frameCount = b.GetFrameCount(new FrameDimension(gd));
                ImageFormat imgfmt = GetImageFormat(img);

                for (var j = 0; j < frameCount; j++)
                {
                    document.NewPage();
                    Bitmap b2 = (Bitmap)b.Clone();
                    b2.SelectActiveFrame(new FrameDimension(gd), j);
                    MemoryStream ms = new MemoryStream();
                    b2.Save(ms, imgfmt);
                    b2.Dispose();
                    Image img2 = Image.FromStream(ms);
                    iTextSharp.text.Image i = GetInstance(img2, imgfmt);
                    // As in GenerateImagePdf, only the frame shape is checked here, not the page
                    // orientation.
                    if (img2.Width > img2.Height)
                    {
                        try
                        {
                            if (RotateToFit)
                            {
                                img2.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                i = GetInstance(img2, imgfmt);
                                i.SetAbsolutePosition(0, 0);
                                i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                            }
                            else
                            {
                                img2.RotateFlip(RotateFlipType.Rotate270FlipNone);
                                i = GetInstance(img2, imgfmt);
                                i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                                i.SetAbsolutePosition(0, 0);
                            }
                            
                        }
                        catch (Exception ex)
                        {
                            System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                            document.Close();
                            return false;
                        }
                        

                    }
                    else
                    {
                        try
                        {
                            i.ScaleToFit(document.PageSize.Width, document.PageSize.Height);
                            i.SetAbsolutePosition(0, 0);
                        }
                        catch (Exception ex)
                        {
                            System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
                            document.Close();
                            return false;
                        }


                    }
                    document.Add(i);
                    img2.Dispose();

                }

            }
            document.Close();
            return true;
        }
        #endregion

        #region Helpers
        /// <summary>
        /// Encodes the image in the given format and makes the iTextSharp image from those bytes.
        /// </summary>
        private static iTextSharp.text.Image GetInstance(Image image, ImageFormat format)
        {
            // The bytes are handed over with ToArray, so iTextSharp gets its own copy of the
            // encoded image.
            MemoryStream ms = new MemoryStream();
            image.Save(ms, format);
            return iTextSharp.text.Image.GetInstance(ms.ToArray());
        }

        /// <summary>
        /// Maps a file extension to the format used when re-encoding frames. Unknown or missing
        /// extensions fall back to Bmp.
        /// </summary>
        public ImageFormat GetImageFormat(string filename)
        {
            ImageFormat frmt;



            System.IO.FileInfo f = new System.IO.FileInfo(filename);
            // Lowercasing lets ".JPG" or ".TIFF" match; for example, "scan.TIFF" gives ".tiff" and
            // so Png.
            switch (f.Extension.ToLower())
            {
                case ".bmp":
                    frmt = ImageFormat.Bmp;
                    break;
                case ".emf":
                    frmt = ImageFormat.Emf;
                    break;
                case ".gif":
                    frmt = ImageFormat.Gif;
                    break;
                case ".icon":
                case ".ico":
                    frmt = ImageFormat.Icon;
                    break;
                case ".png":
                    frmt = ImageFormat.Png;
                    break;
                case ".jpeg":
                case ".jpg":
                    frmt = ImageFormat.Jpeg;
                    break;
                case ".tif":
                case ".tiff":
                    // TIFF frames are re-encoded as PNG: libgdiplus (Mono) fails on re-encoding a
                    // decoded TIFF frame as TIFF.
                    frmt = ImageFormat.Png;
                    break;
                default:
                    frmt = ImageFormat.Bmp;
                    break;
            }
            return frmt;
        }
        #endregion
    }


}
