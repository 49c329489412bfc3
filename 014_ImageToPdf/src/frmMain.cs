/*
 * A Windows Forms window that previews a loaded image one page at a time, zooms it, and converts
 * files through a shared ConversionUtils instance. Loading fills UtilsRef.tiffimages, and pointer
 * indexes into it. The label lblMode records whether the page is shown at actual size ("B") or
 * zoomed ("Z"), and AdvancePage reads it to redraw in the same mode after paging. Both convert
 * buttons copy the split count and rotate option into UtilsRef before calling Convert. They then
 * split the returned '|'-separated paths and pass each one to Process.Start.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
namespace ImageToPdf
{
    internal class frmMain : Form
    {
        private System.ComponentModel.IContainer components = null;
        private GroupBox grpManageImage;
        private Button btnGetImage;
        private Panel pnlImage;
        private PictureBox imageBox;
        private Button btnZoomOut;
        private Button btnZoomIn;
        private TextBox txtZoomFactor;
        private Button btnForward;
        private Button btnBack;
        private Button btnOriginal;
        private Label lblQuality;
        private Label lblNumPages;
        private Label lblPage;
        private Label label1;
        private Label lblMode;
        private TextBox txtFileName;
        private TextBox txtNumPages;
        private CheckBox chkDoNotRotate;
        private GroupBox groupBox1;
        private Label label3;
        private Label label2;
        /// <summary>
        /// This is the converter passed to the constructor; it holds both the options and the pages
        /// loaded for preview.
        /// </summary>
        private ConversionUtils UtilsRef;
        /// <summary>
        /// Zero-based index of the page shown; it is reset to 0 on every load.
        /// </summary>
        private int pointer = 0;
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// btnTest and btnConvertLoaded are created as locals, so the form reaches them only
        /// through their Click handlers.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.grpManageImage = new System.Windows.Forms.GroupBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.chkDoNotRotate = new System.Windows.Forms.CheckBox();
            this.txtNumPages = new System.Windows.Forms.TextBox();
            this.lblQuality = new System.Windows.Forms.Label();
            this.btnOriginal = new System.Windows.Forms.Button();
            this.txtFileName = new System.Windows.Forms.TextBox();
            this.lblMode = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lblNumPages = new System.Windows.Forms.Label();
            this.lblPage = new System.Windows.Forms.Label();
            this.btnGetImage = new System.Windows.Forms.Button();
            this.btnForward = new System.Windows.Forms.Button();
            this.btnBack = new System.Windows.Forms.Button();
            this.txtZoomFactor = new System.Windows.Forms.TextBox();
            this.btnZoomOut = new System.Windows.Forms.Button();
            this.btnZoomIn = new System.Windows.Forms.Button();
            this.pnlImage = new System.Windows.Forms.Panel();
            this.imageBox = new System.Windows.Forms.PictureBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            Button btnTest = new Button();
            btnTest.Location = new System.Drawing.Point(772, 52);
            btnTest.Name = "btnTest";
            btnTest.Size = new System.Drawing.Size(104, 24);
            btnTest.TabIndex = 18;
            btnTest.Text = "Convert Any";
            btnTest.UseVisualStyleBackColor = true;
            btnTest.Click += new System.EventHandler(this.btnTest_Click);

            Button btnConvertLoaded = new Button();
            btnConvertLoaded.Location = new System.Drawing.Point(772, 20);
            btnConvertLoaded.Name = "btnConvertLoaded";
            btnConvertLoaded.Size = new System.Drawing.Size(104, 24);
            btnConvertLoaded.TabIndex = 20;
            btnConvertLoaded.Text = "Convert This";
            btnConvertLoaded.UseVisualStyleBackColor = true;
            btnConvertLoaded.Click += new System.EventHandler(this.btnConvertLoaded_Click);

            this.grpManageImage.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.pnlImage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageBox)).BeginInit();
            this.SuspendLayout();
            //
            // grpManageImage
            //
            this.grpManageImage.Controls.Add(this.label3);
            this.grpManageImage.Controls.Add(this.label2);
            this.grpManageImage.Controls.Add(this.groupBox1);
            this.grpManageImage.Controls.Add(btnConvertLoaded);
            this.grpManageImage.Controls.Add(btnTest);
            this.grpManageImage.Controls.Add(this.btnOriginal);
            this.grpManageImage.Controls.Add(this.txtFileName);
            this.grpManageImage.Controls.Add(this.lblMode);
            this.grpManageImage.Controls.Add(this.label1);
            this.grpManageImage.Controls.Add(this.lblNumPages);
            this.grpManageImage.Controls.Add(this.lblPage);
            this.grpManageImage.Controls.Add(this.btnGetImage);
            this.grpManageImage.Controls.Add(this.btnForward);
            this.grpManageImage.Controls.Add(this.btnBack);
            this.grpManageImage.Controls.Add(this.txtZoomFactor);
            this.grpManageImage.Controls.Add(this.btnZoomOut);
            this.grpManageImage.Controls.Add(this.btnZoomIn);
            this.grpManageImage.Location = new System.Drawing.Point(12, 8);
            this.grpManageImage.Name = "grpManageImage";
            this.grpManageImage.Size = new System.Drawing.Size(888, 97);
            this.grpManageImage.TabIndex = 1;
            this.grpManageImage.TabStop = false;
            //
            // groupBox1
            //
            this.groupBox1.Controls.Add(this.chkDoNotRotate);
            this.groupBox1.Controls.Add(this.txtNumPages);
            this.groupBox1.Controls.Add(this.lblQuality);
            this.groupBox1.Location = new System.Drawing.Point(520, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(228, 68);
            this.groupBox1.TabIndex = 22;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Options";
            //
            // chkDoNotRotate
            //
            this.chkDoNotRotate.AutoSize = true;
            this.chkDoNotRotate.Location = new System.Drawing.Point(20, 44);
            this.chkDoNotRotate.Name = "chkDoNotRotate";
            this.chkDoNotRotate.Size = new System.Drawing.Size(111, 17);
            this.chkDoNotRotate.TabIndex = 21;
            this.chkDoNotRotate.Text = "Do not rotate to fit";
            this.chkDoNotRotate.UseVisualStyleBackColor = true;
            //
            // txtNumPages
            //
            this.txtNumPages.Location = new System.Drawing.Point(176, 16);
            this.txtNumPages.Name = "txtNumPages";
            this.txtNumPages.Size = new System.Drawing.Size(36, 20);
            this.txtNumPages.TabIndex = 19;
            //
            // lblQuality
            //
            this.lblQuality.AutoSize = true;
            this.lblQuality.Location = new System.Drawing.Point(16, 20);
            this.lblQuality.Name = "lblQuality";
            this.lblQuality.Size = new System.Drawing.Size(155, 13);
            this.lblQuality.TabIndex = 11;
            this.lblQuality.Text = "Split file after number of  pages:";
            //
            // btnOriginal
            //
            this.btnOriginal.Location = new System.Drawing.Point(416, 20);
            this.btnOriginal.Name = "btnOriginal";
            this.btnOriginal.Size = new System.Drawing.Size(76, 23);
            this.btnOriginal.TabIndex = 8;
            this.btnOriginal.Text = "Actual size";
            this.btnOriginal.UseVisualStyleBackColor = false;
            this.btnOriginal.Click += new System.EventHandler(this.btnOriginal_Click);
            //
            // txtFileName
            //
            this.txtFileName.Location = new System.Drawing.Point(12, 56);
            this.txtFileName.Name = "txtFileName";
            this.txtFileName.ReadOnly = true;
            this.txtFileName.Size = new System.Drawing.Size(480, 20);
            this.txtFileName.TabIndex = 17;
            //
            // lblMode
            //
            this.lblMode.Location = new System.Drawing.Point(500, 24);
            this.lblMode.Name = "lblMode";
            this.lblMode.Size = new System.Drawing.Size(16, 16);
            this.lblMode.TabIndex = 16;
            //
            // label1
            //
            this.label1.Location = new System.Drawing.Point(212, 24);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(8, 20);
            this.label1.TabIndex = 15;
            this.label1.Text = "/";
            this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            //
            // lblNumPages
            //
            this.lblNumPages.Location = new System.Drawing.Point(228, 24);
            this.lblNumPages.Name = "lblNumPages";
            this.lblNumPages.Size = new System.Drawing.Size(16, 20);
            this.lblNumPages.TabIndex = 14;
            this.lblNumPages.Text = "...";
            this.lblNumPages.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            //
            // lblPage
            //
            this.lblPage.Location = new System.Drawing.Point(188, 24);
            this.lblPage.Name = "lblPage";
            this.lblPage.Size = new System.Drawing.Size(20, 20);
            this.lblPage.TabIndex = 13;
            this.lblPage.Text = "...";
            this.lblPage.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            //
            // btnGetImage
            //
            this.btnGetImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.btnGetImage.Location = new System.Drawing.Point(12, 19);
            this.btnGetImage.Name = "btnGetImage";
            this.btnGetImage.Size = new System.Drawing.Size(84, 25);
            this.btnGetImage.TabIndex = 1;
            this.btnGetImage.Text = "Load from file";
            this.btnGetImage.UseVisualStyleBackColor = true;
            this.btnGetImage.Click += new System.EventHandler(this.btnGetImage_Click);
            //
            // btnForward
            //
            this.btnForward.Font = new System.Drawing.Font("Lucida Console", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.btnForward.Location = new System.Drawing.Point(168, 20);
            this.btnForward.Name = "btnForward";
            this.btnForward.Size = new System.Drawing.Size(19, 20);
            this.btnForward.TabIndex = 6;
            this.btnForward.Text = ">";
            this.btnForward.UseVisualStyleBackColor = true;
            this.btnForward.Click += new System.EventHandler(this.btnForward_Click);
            //
            // btnBack
            //
            this.btnBack.Font = new System.Drawing.Font("Lucida Console", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.btnBack.Location = new System.Drawing.Point(148, 20);
            this.btnBack.Name = "btnBack";
            this.btnBack.Size = new System.Drawing.Size(19, 20);
            this.btnBack.TabIndex = 5;
            this.btnBack.Text = "<";
            this.btnBack.UseVisualStyleBackColor = true;
            this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
            //
            // txtZoomFactor
            //
            this.txtZoomFactor.Location = new System.Drawing.Point(296, 21);
            this.txtZoomFactor.Name = "txtZoomFactor";
            this.txtZoomFactor.Size = new System.Drawing.Size(36, 20);
            this.txtZoomFactor.TabIndex = 4;
            this.txtZoomFactor.Text = "10";
            this.txtZoomFactor.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtZoomFactor_KeyPress);
            //
            // btnZoomOut
            //
            this.btnZoomOut.Font = new System.Drawing.Font("Lucida Console", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.btnZoomOut.Location = new System.Drawing.Point(336, 19);
            this.btnZoomOut.Name = "btnZoomOut";
            this.btnZoomOut.Size = new System.Drawing.Size(24, 23);
            this.btnZoomOut.TabIndex = 3;
            this.btnZoomOut.Text = "-";
            this.btnZoomOut.UseVisualStyleBackColor = true;
            this.btnZoomOut.Click += new System.EventHandler(this.btnZoomOut_Click);
            //
            // btnZoomIn
            //
            this.btnZoomIn.Font = new System.Drawing.Font("Lucida Console", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.btnZoomIn.Location = new System.Drawing.Point(364, 19);
            this.btnZoomIn.Name = "btnZoomIn";
            this.btnZoomIn.Size = new System.Drawing.Size(24, 23);
            this.btnZoomIn.TabIndex = 2;
            this.btnZoomIn.Text = "+";
            this.btnZoomIn.UseVisualStyleBackColor = true;
            this.btnZoomIn.Click += new System.EventHandler(this.btnZoomIn_Click);
            //
            // pnlImage
            //
            this.pnlImage.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlImage.AutoScroll = true;
            this.pnlImage.BackColor = System.Drawing.Color.Gainsboro;
            this.pnlImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnlImage.Controls.Add(this.imageBox);
            this.pnlImage.Location = new System.Drawing.Point(13, 115);
            this.pnlImage.Name = "pnlImage";
            this.pnlImage.Size = new System.Drawing.Size(887, 456);
            this.pnlImage.TabIndex = 2;
            //
            // imageBox
            //
            this.imageBox.BackColor = System.Drawing.Color.WhiteSmoke;
            this.imageBox.Location = new System.Drawing.Point(3, 3);
            this.imageBox.Name = "imageBox";
            this.imageBox.Size = new System.Drawing.Size(54, 33);
            this.imageBox.TabIndex = 0;
            this.imageBox.TabStop = false;
            //
            // label2
            //
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(260, 24);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(34, 13);
            this.label2.TabIndex = 23;
            this.label2.Text = "Zoom";
            //
            // label3
            //
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(112, 24);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(32, 13);
            this.label3.TabIndex = 24;
            this.label3.Text = "Page";
            //
            // frmMain
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(908, 573);
            this.Controls.Add(this.pnlImage);
            this.Controls.Add(this.grpManageImage);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = " Image to PDF";
            this.grpManageImage.ResumeLayout(false);
            this.grpManageImage.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.pnlImage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.imageBox)).EndInit();
            this.ResumeLayout(false);
        }
        public frmMain(ConversionUtils Ref)
        {
            InitializeComponent();
            this.UtilsRef = Ref;
        }
        private void btnTest_Click(object sender, EventArgs e)
        {
            try
            {
                int numPages = 0;
                // If the text is empty or not numeric, numPages stays 0, which Convert treats as
                // no splitting.
                int.TryParse(txtNumPages.Text, out numPages);
                UtilsRef.SplitNumPages = numPages;
                // The checkbox is worded negatively, so its value is inverted.
                UtilsRef.RotateToFit = !chkDoNotRotate.Checked;
                System.Windows.Forms.OpenFileDialog dlg = new System.Windows.Forms.OpenFileDialog();
                dlg.Filter = "All files (*.*)|*.*|tif files (*.tif)|*.tif";
                dlg.InitialDirectory = System.Windows.Forms.Application.StartupPath;
                string path = "";
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    path = dlg.FileName;
                    System.Windows.Forms.MessageBox.Show(path, "File Selected");
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("No file selected", "File Selected");
                    return;
                }
                string results = "";
                // results ends with '|', so Split yields an empty last entry, which the
                // IsNullOrEmpty check skips.
                if (UtilsRef.Convert(path, ref results))
                {
                    System.Windows.Forms.MessageBox.Show(results, "Files Created");
                    foreach (string file in results.Split('|'))
                    {
                        if (!string.IsNullOrEmpty(file))
                        {
                            System.Diagnostics.Process.Start(file);
                        }
                    }
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("Files not created", "Error");
                }
            }
            catch (System.Exception ex)
            {
                Console.WriteLine(ex.Message);
                System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
            }
        }

        private void btnGetImage_Click(object sender, EventArgs e)
        {
            System.Windows.Forms.OpenFileDialog dlg = new System.Windows.Forms.OpenFileDialog();
            dlg.Filter = "All files (*.*)|*.*|tif files (*.tif)|*.tif";
            dlg.InitialDirectory = System.Windows.Forms.Application.StartupPath;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                UtilsRef.LoadImageFile(dlg.FileName);
                // The pointer is reset before drawing, because the new file may have fewer pages
                // than the old index.
                pointer = 0;
                ShowCurrentImage();
                txtFileName.Text = dlg.FileName;
            }
        }

        /// <summary>
        /// Shows the page at pixel size. It sets the page as BackgroundImage with no layout
        /// scaling, sizes the box to match, and clears Image so a zoomed copy does not cover it.
        /// </summary>
        private void ShowCurrentImage()
        {
            if (UtilsRef.tiffimages == null)
                return;
            Image page = UtilsRef.tiffimages[pointer];
            imageBox.BackgroundImage = page;
            imageBox.BackgroundImageLayout = ImageLayout.None;
            imageBox.Width = page.Width;
            imageBox.Height = page.Height;
            imageBox.Image = null;
            lblPage.Text = (pointer+1).ToString();
            lblNumPages.Text = (UtilsRef.tiffimages.Length).ToString();
            // The zoom box is set back to 100 because this view is actual size; the "B" mode lets
            // paging keep this view.
            txtZoomFactor.Text = "100";
            lblMode.Text = "B";
        }

        /// <summary>
        /// Shows the page stretched to the zoom percentage. For example, an 800x600 page at 150
        /// becomes a 1200x900 box. The mode is set to "Z".
        /// </summary>
        private void ShowZoomed()
        {
            if (UtilsRef.tiffimages == null)
                return;
            Image page = UtilsRef.tiffimages[pointer];
            imageBox.Image = page;
            imageBox.Width = (int)Math.Round(page.Width * GetZoomFactor() / 100);
            imageBox.Height = (int)Math.Round(page.Height * GetZoomFactor() / 100);
            imageBox.SizeMode = PictureBoxSizeMode.StretchImage;
            lblPage.Text = (pointer + 1).ToString();
            lblMode.Text = "Z";
        }

        /// <summary>
        /// Text that is not numeric, or a value of zero or less, gives 100.
        /// </summary>
        private float GetZoomFactor()
        {
            float res;
            float.TryParse(txtZoomFactor.Text, out res);
            if (res > 0) return res;
            return 100;
        }
        private void btnZoomOut_Click(object sender, EventArgs e)
        {
            // Zoom-out applies only while the result stays positive; at 10 the factor stays 10,
            // though the page is still redrawn zoomed.
            if (GetZoomFactor() - 10 > 0)
            {
                txtZoomFactor.Text = (GetZoomFactor() - 10).ToString();
            }
            ShowZoomed();

        }

        private void btnZoomIn_Click(object sender, EventArgs e)
        {
            txtZoomFactor.Text = (GetZoomFactor() + 10).ToString();
            ShowZoomed();

        }
        private void txtZoomFactor_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Pressing Enter applies a factor typed by hand.
            if (e.KeyChar == '\r')
                ShowZoomed();
        }

        private void btnForward_Click(object sender, EventArgs e)
        {
            // Paging is bounded by the loaded file's pages, whatever was converted meanwhile.
            if (UtilsRef.tiffimages?.Length > pointer +1)
            {
                pointer++;
            }
            // The page is redrawn even when the pointer did not move. Before any load, lblMode is
            // empty, so nothing is drawn.
            AdvancePage();

        }

        private void btnBack_Click(object sender, EventArgs e)
        {
            if (pointer > 0)
            {
                pointer--;
            }
            AdvancePage();
        }

        private void btnOriginal_Click(object sender, EventArgs e)
        {
            ShowCurrentImage();
        }

        private void AdvancePage()
        {
            // The mode text set by the last view decides which view paging keeps.
            switch (lblMode.Text)
            {
                case "B":
                    ShowCurrentImage();
                    break;
                case "Z":
                    ShowZoomed();
                    break;
                default:
                    break;
            }
        }

        private void btnConvertLoaded_Click(object sender, EventArgs e)
        {
            try
            {
                int numPages = 0;
                int.TryParse(txtNumPages.Text, out numPages);
                UtilsRef.SplitNumPages = numPages;
                UtilsRef.RotateToFit = !chkDoNotRotate.Checked;
                string results = "";
                // This converts the file whose name is in the text box. If nothing was loaded the
                // text is empty, File.Exists fails, and "Files not created" is shown.
                if (UtilsRef.Convert(txtFileName.Text, ref results))
                {
                    System.Windows.Forms.MessageBox.Show(results, "Files Created");
                    foreach (string file in results.Split('|'))
                    {
                        if (!string.IsNullOrEmpty(file))
                        {
                            System.Diagnostics.Process.Start(file);
                        }
                    }
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("Files not created", "Error");
                }
            }
            catch (System.Exception ex)
            {
                Console.WriteLine(ex.Message);
                System.Windows.Forms.MessageBox.Show(ex.Message, "Error");
            }
        }
    }
}
