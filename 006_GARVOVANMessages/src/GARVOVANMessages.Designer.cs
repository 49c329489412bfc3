using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using GARVOVANMessages.GARVOVANMessagesWebReference;


namespace GARVOVANMessages
{
    public partial class GARVOVANMessages : System.Windows.Forms.Form
    {
        private bool DBG;
        public GARVOVANMessages()
        {
            // The InitializeComponent call is required for Windows Form designer support.
            //
            InitializeComponent();
        }

        #region Windows Forms Designer generated code
        //  Form overrides dispose to clean up the component list.
        //
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //  Required by the Windows Form Designer
        //
        private System.ComponentModel.IContainer components;

        internal System.Windows.Forms.Button btnMarkUnread;
        internal System.Windows.Forms.Label lblType;
        internal System.Windows.Forms.Button btnDownload;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.Button btnMarkRead;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.TextBox txtType;
        internal System.Windows.Forms.TextBox txtID;
        internal System.Windows.Forms.TextBox txtMessage;
        internal System.Windows.Forms.TextBox txtClientCode;
        internal System.Windows.Forms.Button btnTest;
        private System.Windows.Forms.TextBox txtCopy;
        private System.Windows.Forms.TextBox txtParam1;
        private System.Windows.Forms.TextBox txtParamValue1;
        private System.Windows.Forms.TextBox txtParamValue2;
        private System.Windows.Forms.TextBox txtParam2;
        private System.Windows.Forms.TextBox txtParamValue3;
        private System.Windows.Forms.TextBox txtParam3;
        private System.Windows.Forms.TextBox txtParamValue4;
        private System.Windows.Forms.TextBox txtParam4;
        private System.Windows.Forms.TextBox txtParamValue5;
        private System.Windows.Forms.TextBox txtParam5;
        internal System.Windows.Forms.Label label3;
        internal System.Windows.Forms.Label label4;
        internal System.Windows.Forms.TextBox txtComments;
        internal System.Windows.Forms.Label label5;
        internal System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtRequestComments;
        internal System.Windows.Forms.Button btnGetAllMessages;
        private System.Windows.Forms.Button btnUnread;
        private System.Windows.Forms.TextBox txtFolder;
        private System.Windows.Forms.TextBox txtLogFile;
        internal System.Windows.Forms.Label label7;
        internal System.Windows.Forms.Label label8;
        private System.Windows.Forms.CheckBox chkDebug;
        private System.Windows.Forms.TextBox txtCommandLineSelParams;
        private System.Windows.Forms.Button btnBuildJson;
        internal System.Windows.Forms.Label label9;
        internal System.Windows.Forms.Label label10;
        internal System.Windows.Forms.TextBox txtAuth;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button btnOpenLogFile;
        internal System.Windows.Forms.Label label11;
        internal System.Windows.Forms.TextBox txtURL;
        private System.Windows.Forms.Button btnGetDefaultURL;
        private System.Windows.Forms.CheckBox chkUpload;
        private System.Windows.Forms.Button btnSendFile;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox txtFileToUpload;
        private System.Windows.Forms.Button btnFileToUpload;
        internal System.Windows.Forms.Label label13;
        private System.Windows.Forms.TextBox txtClientName;
        internal System.Windows.Forms.Label label14;
        internal System.Windows.Forms.TextBox txtClientCodeReturned;
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.
        //Do not modify it using the code editor.
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GARVOVANMessages));
            this.btnMarkUnread = new System.Windows.Forms.Button();
            this.lblType = new System.Windows.Forms.Label();
            this.btnDownload = new System.Windows.Forms.Button();
            this.Label2 = new System.Windows.Forms.Label();
            this.btnMarkRead = new System.Windows.Forms.Button();
            this.Label1 = new System.Windows.Forms.Label();
            this.txtType = new System.Windows.Forms.TextBox();
            this.txtID = new System.Windows.Forms.TextBox();
            this.txtMessage = new System.Windows.Forms.TextBox();
            this.txtClientCode = new System.Windows.Forms.TextBox();
            this.btnTest = new System.Windows.Forms.Button();
            this.txtCopy = new System.Windows.Forms.TextBox();
            this.txtParam1 = new System.Windows.Forms.TextBox();
            this.txtParamValue1 = new System.Windows.Forms.TextBox();
            this.txtParamValue2 = new System.Windows.Forms.TextBox();
            this.txtParam2 = new System.Windows.Forms.TextBox();
            this.txtParamValue3 = new System.Windows.Forms.TextBox();
            this.txtParam3 = new System.Windows.Forms.TextBox();
            this.txtParamValue4 = new System.Windows.Forms.TextBox();
            this.txtParam4 = new System.Windows.Forms.TextBox();
            this.txtParamValue5 = new System.Windows.Forms.TextBox();
            this.txtParam5 = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.txtComments = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.txtRequestComments = new System.Windows.Forms.TextBox();
            this.btnGetAllMessages = new System.Windows.Forms.Button();
            this.btnUnread = new System.Windows.Forms.Button();
            this.txtFolder = new System.Windows.Forms.TextBox();
            this.txtLogFile = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.chkDebug = new System.Windows.Forms.CheckBox();
            this.txtCommandLineSelParams = new System.Windows.Forms.TextBox();
            this.btnBuildJson = new System.Windows.Forms.Button();
            this.label9 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.txtAuth = new System.Windows.Forms.TextBox();
            this.button1 = new System.Windows.Forms.Button();
            this.btnOpenLogFile = new System.Windows.Forms.Button();
            this.label11 = new System.Windows.Forms.Label();
            this.txtURL = new System.Windows.Forms.TextBox();
            this.btnGetDefaultURL = new System.Windows.Forms.Button();
            this.chkUpload = new System.Windows.Forms.CheckBox();
            this.btnSendFile = new System.Windows.Forms.Button();
            this.label12 = new System.Windows.Forms.Label();
            this.txtFileToUpload = new System.Windows.Forms.TextBox();
            this.btnFileToUpload = new System.Windows.Forms.Button();
            this.label13 = new System.Windows.Forms.Label();
            this.txtClientName = new System.Windows.Forms.TextBox();
            this.label14 = new System.Windows.Forms.Label();
            this.txtClientCodeReturned = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // btnMarkUnread
            // 
            this.btnMarkUnread.Location = new System.Drawing.Point(472, 7);
            this.btnMarkUnread.Name = "btnMarkUnread";
            this.btnMarkUnread.Size = new System.Drawing.Size(59, 45);
            this.btnMarkUnread.TabIndex = 23;
            this.btnMarkUnread.Text = "Mark as Unread";
            this.btnMarkUnread.UseVisualStyleBackColor = true;
            this.btnMarkUnread.Click += new System.EventHandler(this.btnMarkUnread_Click);
            // 
            // lblType
            // 
            this.lblType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblType.AutoSize = true;
            this.lblType.BackColor = System.Drawing.Color.White;
            this.lblType.Location = new System.Drawing.Point(618, 246);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(31, 13);
            this.lblType.TabIndex = 22;
            this.lblType.Text = "Type";
            // 
            // btnDownload
            // 
            this.btnDownload.Location = new System.Drawing.Point(537, 7);
            this.btnDownload.Name = "btnDownload";
            this.btnDownload.Size = new System.Drawing.Size(65, 45);
            this.btnDownload.TabIndex = 21;
            this.btnDownload.Text = "Download by ID";
            this.btnDownload.UseVisualStyleBackColor = true;
            this.btnDownload.Click += new System.EventHandler(this.btnDownload_Click);
            // 
            // Label2
            // 
            this.Label2.AutoSize = true;
            this.Label2.BackColor = System.Drawing.Color.White;
            this.Label2.Location = new System.Drawing.Point(24, 246);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(64, 13);
            this.Label2.TabIndex = 20;
            this.Label2.Text = "Message ID";
            // 
            // btnMarkRead
            // 
            this.btnMarkRead.Location = new System.Drawing.Point(407, 7);
            this.btnMarkRead.Name = "btnMarkRead";
            this.btnMarkRead.Size = new System.Drawing.Size(59, 45);
            this.btnMarkRead.TabIndex = 19;
            this.btnMarkRead.Text = "Mark as Read";
            this.btnMarkRead.UseVisualStyleBackColor = true;
            this.btnMarkRead.Click += new System.EventHandler(this.btnMarkRead_Click);
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.Location = new System.Drawing.Point(24, 17);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(61, 13);
            this.Label1.TabIndex = 17;
            this.Label1.Text = "Client Code";
            // 
            // txtType
            // 
            this.txtType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtType.Location = new System.Drawing.Point(652, 243);
            this.txtType.Name = "txtType";
            this.txtType.Size = new System.Drawing.Size(121, 20);
            this.txtType.TabIndex = 16;
            // 
            // txtID
            // 
            this.txtID.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtID.Location = new System.Drawing.Point(91, 243);
            this.txtID.Name = "txtID";
            this.txtID.Size = new System.Drawing.Size(320, 20);
            this.txtID.TabIndex = 15;
            // 
            // txtMessage
            // 
            this.txtMessage.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtMessage.Location = new System.Drawing.Point(91, 335);
            this.txtMessage.Multiline = true;
            this.txtMessage.Name = "txtMessage";
            this.txtMessage.Size = new System.Drawing.Size(683, 54);
            this.txtMessage.TabIndex = 14;
            // 
            // txtClientCode
            // 
            this.txtClientCode.Location = new System.Drawing.Point(91, 10);
            this.txtClientCode.Name = "txtClientCode";
            this.txtClientCode.Size = new System.Drawing.Size(140, 20);
            this.txtClientCode.TabIndex = 13;
            // 
            // btnTest
            // 
            this.btnTest.Location = new System.Drawing.Point(327, 7);
            this.btnTest.Name = "btnTest";
            this.btnTest.Size = new System.Drawing.Size(73, 45);
            this.btnTest.TabIndex = 12;
            this.btnTest.Text = "Get Latest Message";
            this.btnTest.UseVisualStyleBackColor = true;
            this.btnTest.Click += new System.EventHandler(this.btnTest_Click);
            // 
            // txtCopy
            // 
            this.txtCopy.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCopy.Location = new System.Drawing.Point(27, 429);
            this.txtCopy.Multiline = true;
            this.txtCopy.Name = "txtCopy";
            this.txtCopy.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtCopy.Size = new System.Drawing.Size(341, 39);
            this.txtCopy.TabIndex = 24;
            this.txtCopy.Text = "9D797CEF-2BEA-4359-A89F-1905099BF1FF\r\nFEC1B1E9-34B4-4A35-8762-95FFB0D5B976";
            // 
            // txtParam1
            // 
            this.txtParam1.Location = new System.Drawing.Point(91, 90);
            this.txtParam1.Name = "txtParam1";
            this.txtParam1.Size = new System.Drawing.Size(85, 20);
            this.txtParam1.TabIndex = 25;
            // 
            // txtParamValue1
            // 
            this.txtParamValue1.Location = new System.Drawing.Point(91, 116);
            this.txtParamValue1.Name = "txtParamValue1";
            this.txtParamValue1.Size = new System.Drawing.Size(85, 20);
            this.txtParamValue1.TabIndex = 26;
            // 
            // txtParamValue2
            // 
            this.txtParamValue2.Location = new System.Drawing.Point(182, 116);
            this.txtParamValue2.Name = "txtParamValue2";
            this.txtParamValue2.Size = new System.Drawing.Size(85, 20);
            this.txtParamValue2.TabIndex = 28;
            // 
            // txtParam2
            // 
            this.txtParam2.Location = new System.Drawing.Point(183, 90);
            this.txtParam2.Name = "txtParam2";
            this.txtParam2.Size = new System.Drawing.Size(85, 20);
            this.txtParam2.TabIndex = 27;
            this.txtParam2.Tag = "";
            // 
            // txtParamValue3
            // 
            this.txtParamValue3.Location = new System.Drawing.Point(273, 116);
            this.txtParamValue3.Name = "txtParamValue3";
            this.txtParamValue3.Size = new System.Drawing.Size(85, 20);
            this.txtParamValue3.TabIndex = 30;
            // 
            // txtParam3
            // 
            this.txtParam3.Location = new System.Drawing.Point(273, 90);
            this.txtParam3.Name = "txtParam3";
            this.txtParam3.Size = new System.Drawing.Size(85, 20);
            this.txtParam3.TabIndex = 29;
            // 
            // txtParamValue4
            // 
            this.txtParamValue4.Location = new System.Drawing.Point(364, 116);
            this.txtParamValue4.Name = "txtParamValue4";
            this.txtParamValue4.Size = new System.Drawing.Size(85, 20);
            this.txtParamValue4.TabIndex = 32;
            // 
            // txtParam4
            // 
            this.txtParam4.Location = new System.Drawing.Point(364, 90);
            this.txtParam4.Name = "txtParam4";
            this.txtParam4.Size = new System.Drawing.Size(85, 20);
            this.txtParam4.TabIndex = 31;
            // 
            // txtParamValue5
            // 
            this.txtParamValue5.Location = new System.Drawing.Point(456, 116);
            this.txtParamValue5.Name = "txtParamValue5";
            this.txtParamValue5.Size = new System.Drawing.Size(85, 20);
            this.txtParamValue5.TabIndex = 34;
            // 
            // txtParam5
            // 
            this.txtParam5.Location = new System.Drawing.Point(456, 90);
            this.txtParam5.Name = "txtParam5";
            this.txtParam5.Size = new System.Drawing.Size(85, 20);
            this.txtParam5.TabIndex = 33;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(24, 97);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(37, 13);
            this.label3.TabIndex = 35;
            this.label3.Text = "Param";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(24, 123);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(34, 13);
            this.label4.TabIndex = 36;
            this.label4.Text = "Value";
            // 
            // txtComments
            // 
            this.txtComments.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtComments.Location = new System.Drawing.Point(91, 271);
            this.txtComments.Multiline = true;
            this.txtComments.Name = "txtComments";
            this.txtComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtComments.Size = new System.Drawing.Size(683, 49);
            this.txtComments.TabIndex = 37;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.BackColor = System.Drawing.Color.White;
            this.label5.Location = new System.Drawing.Point(24, 274);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(56, 13);
            this.label5.TabIndex = 38;
            this.label5.Text = "Comments";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(24, 176);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(56, 13);
            this.label6.TabIndex = 40;
            this.label6.Text = "Comments";
            // 
            // txtRequestComments
            // 
            this.txtRequestComments.Location = new System.Drawing.Point(91, 170);
            this.txtRequestComments.Name = "txtRequestComments";
            this.txtRequestComments.Size = new System.Drawing.Size(683, 20);
            this.txtRequestComments.TabIndex = 39;
            // 
            // btnGetAllMessages
            // 
            this.btnGetAllMessages.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnGetAllMessages.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnGetAllMessages.Location = new System.Drawing.Point(616, 7);
            this.btnGetAllMessages.Name = "btnGetAllMessages";
            this.btnGetAllMessages.Size = new System.Drawing.Size(157, 45);
            this.btnGetAllMessages.TabIndex = 42;
            this.btnGetAllMessages.Text = "Get all messages for client";
            this.btnGetAllMessages.UseVisualStyleBackColor = false;
            this.btnGetAllMessages.Click += new System.EventHandler(this.btnGetAllMessages_Click);
            // 
            // btnUnread
            // 
            this.btnUnread.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnUnread.Location = new System.Drawing.Point(374, 429);
            this.btnUnread.Name = "btnUnread";
            this.btnUnread.Size = new System.Drawing.Size(56, 39);
            this.btnUnread.TabIndex = 43;
            this.btnUnread.Text = "Unread all listed";
            this.btnUnread.UseVisualStyleBackColor = true;
            this.btnUnread.Click += new System.EventHandler(this.btnUnread_Click);
            // 
            // txtFolder
            // 
            this.txtFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.txtFolder.Location = new System.Drawing.Point(154, 400);
            this.txtFolder.Name = "txtFolder";
            this.txtFolder.Size = new System.Drawing.Size(247, 20);
            this.txtFolder.TabIndex = 44;
            this.txtFolder.Text = "c:\\GARVOVANMessages\\MsgFiles";
            // 
            // txtLogFile
            // 
            this.txtLogFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtLogFile.Location = new System.Drawing.Point(565, 399);
            this.txtLogFile.Name = "txtLogFile";
            this.txtLogFile.Size = new System.Drawing.Size(180, 20);
            this.txtLogFile.TabIndex = 45;
            this.txtLogFile.Text = "c:\\GARVOVANMessages\\AllMessages.xml";
            // 
            // label7
            // 
            this.label7.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(25, 402);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(123, 13);
            this.label7.TabIndex = 46;
            this.label7.Text = "Put content files in folder";
            // 
            // label8
            // 
            this.label8.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(439, 402);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(122, 13);
            this.label8.TabIndex = 47;
            this.label8.Text = "Append messages to file";
            // 
            // chkDebug
            // 
            this.chkDebug.AutoSize = true;
            this.chkDebug.Location = new System.Drawing.Point(237, 38);
            this.chkDebug.Name = "chkDebug";
            this.chkDebug.Size = new System.Drawing.Size(87, 17);
            this.chkDebug.TabIndex = 48;
            this.chkDebug.Text = "Debug mode";
            this.chkDebug.UseVisualStyleBackColor = true;
            this.chkDebug.CheckedChanged += new System.EventHandler(this.chkDebug_CheckedChanged);
            // 
            // txtCommandLineSelParams
            // 
            this.txtCommandLineSelParams.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtCommandLineSelParams.Location = new System.Drawing.Point(587, 89);
            this.txtCommandLineSelParams.Multiline = true;
            this.txtCommandLineSelParams.Name = "txtCommandLineSelParams";
            this.txtCommandLineSelParams.Size = new System.Drawing.Size(186, 47);
            this.txtCommandLineSelParams.TabIndex = 49;
            // 
            // btnBuildJson
            // 
            this.btnBuildJson.Location = new System.Drawing.Point(550, 89);
            this.btnBuildJson.Name = "btnBuildJson";
            this.btnBuildJson.Size = new System.Drawing.Size(31, 21);
            this.btnBuildJson.TabIndex = 50;
            this.btnBuildJson.Text = "jsn";
            this.btnBuildJson.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnBuildJson.UseVisualStyleBackColor = true;
            this.btnBuildJson.Click += new System.EventHandler(this.btnBuildJson_Click);
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.BackColor = System.Drawing.Color.White;
            this.label9.Location = new System.Drawing.Point(24, 335);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(49, 13);
            this.label9.TabIndex = 51;
            this.label9.Text = "Contents";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(24, 43);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(32, 13);
            this.label10.TabIndex = 53;
            this.label10.Text = "Auth.";
            // 
            // txtAuth
            // 
            this.txtAuth.Location = new System.Drawing.Point(91, 36);
            this.txtAuth.Name = "txtAuth";
            this.txtAuth.Size = new System.Drawing.Size(140, 20);
            this.txtAuth.TabIndex = 52;
            // 
            // button1
            // 
            this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.button1.Location = new System.Drawing.Point(407, 397);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(23, 23);
            this.button1.TabIndex = 54;
            this.button1.Text = "?";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // btnOpenLogFile
            // 
            this.btnOpenLogFile.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOpenLogFile.Location = new System.Drawing.Point(751, 397);
            this.btnOpenLogFile.Name = "btnOpenLogFile";
            this.btnOpenLogFile.Size = new System.Drawing.Size(23, 23);
            this.btnOpenLogFile.TabIndex = 55;
            this.btnOpenLogFile.Text = "?";
            this.btnOpenLogFile.UseVisualStyleBackColor = true;
            this.btnOpenLogFile.Click += new System.EventHandler(this.button2_Click);
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(24, 71);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(29, 13);
            this.label11.TabIndex = 57;
            this.label11.Text = "URL";
            // 
            // txtURL
            // 
            this.txtURL.Location = new System.Drawing.Point(91, 64);
            this.txtURL.Name = "txtURL";
            this.txtURL.Size = new System.Drawing.Size(450, 20);
            this.txtURL.TabIndex = 56;
            // 
            // btnGetDefaultURL
            // 
            this.btnGetDefaultURL.Location = new System.Drawing.Point(549, 63);
            this.btnGetDefaultURL.Name = "btnGetDefaultURL";
            this.btnGetDefaultURL.Size = new System.Drawing.Size(32, 21);
            this.btnGetDefaultURL.TabIndex = 58;
            this.btnGetDefaultURL.Text = "dflt";
            this.btnGetDefaultURL.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnGetDefaultURL.UseVisualStyleBackColor = true;
            this.btnGetDefaultURL.Click += new System.EventHandler(this.btnGetDefaultURL_Click);
            // 
            // chkUpload
            // 
            this.chkUpload.AutoSize = true;
            this.chkUpload.Location = new System.Drawing.Point(92, 208);
            this.chkUpload.Name = "chkUpload";
            this.chkUpload.Size = new System.Drawing.Size(60, 17);
            this.chkUpload.TabIndex = 59;
            this.chkUpload.Text = "Upload";
            this.chkUpload.UseVisualStyleBackColor = true;
            // 
            // btnSendFile
            // 
            this.btnSendFile.BackColor = System.Drawing.Color.LightSteelBlue;
            this.btnSendFile.Location = new System.Drawing.Point(618, 197);
            this.btnSendFile.Name = "btnSendFile";
            this.btnSendFile.Size = new System.Drawing.Size(155, 38);
            this.btnSendFile.TabIndex = 60;
            this.btnSendFile.Text = "Upload now";
            this.btnSendFile.UseVisualStyleBackColor = false;
            this.btnSendFile.Click += new System.EventHandler(this.btnSendFile_Click);
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(157, 210);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(70, 13);
            this.label12.TabIndex = 61;
            this.label12.Text = "File to upload";
            // 
            // txtFileToUpload
            // 
            this.txtFileToUpload.Location = new System.Drawing.Point(233, 207);
            this.txtFileToUpload.Name = "txtFileToUpload";
            this.txtFileToUpload.Size = new System.Drawing.Size(308, 20);
            this.txtFileToUpload.TabIndex = 62;
            // 
            // btnFileToUpload
            // 
            this.btnFileToUpload.Location = new System.Drawing.Point(550, 206);
            this.btnFileToUpload.Name = "btnFileToUpload";
            this.btnFileToUpload.Size = new System.Drawing.Size(31, 21);
            this.btnFileToUpload.TabIndex = 63;
            this.btnFileToUpload.Text = "?";
            this.btnFileToUpload.UseVisualStyleBackColor = true;
            this.btnFileToUpload.Click += new System.EventHandler(this.btnFileToUpload_Click);
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new System.Drawing.Point(24, 150);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(64, 13);
            this.label13.TabIndex = 65;
            this.label13.Text = "Client Name";
            // 
            // txtClientName
            // 
            this.txtClientName.Location = new System.Drawing.Point(91, 143);
            this.txtClientName.Name = "txtClientName";
            this.txtClientName.Size = new System.Drawing.Size(683, 20);
            this.txtClientName.TabIndex = 64;
            // 
            // label14
            // 
            this.label14.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label14.AutoSize = true;
            this.label14.BackColor = System.Drawing.Color.White;
            this.label14.Location = new System.Drawing.Point(426, 246);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(58, 13);
            this.label14.TabIndex = 67;
            this.label14.Text = "ClientCode";
            // 
            // txtClientCodeReturned
            // 
            this.txtClientCodeReturned.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtClientCodeReturned.Location = new System.Drawing.Point(490, 243);
            this.txtClientCodeReturned.Name = "txtClientCodeReturned";
            this.txtClientCodeReturned.Size = new System.Drawing.Size(121, 20);
            this.txtClientCodeReturned.TabIndex = 66;
            // 
            // GARVOVANMessages
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(785, 477);
            this.Controls.Add(this.label14);
            this.Controls.Add(this.txtClientCodeReturned);
            this.Controls.Add(this.label13);
            this.Controls.Add(this.txtClientName);
            this.Controls.Add(this.btnFileToUpload);
            this.Controls.Add(this.txtFileToUpload);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.btnSendFile);
            this.Controls.Add(this.chkUpload);
            this.Controls.Add(this.btnGetDefaultURL);
            this.Controls.Add(this.label11);
            this.Controls.Add(this.txtURL);
            this.Controls.Add(this.btnOpenLogFile);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.txtAuth);
            this.Controls.Add(this.label9);
            this.Controls.Add(this.btnBuildJson);
            this.Controls.Add(this.txtCommandLineSelParams);
            this.Controls.Add(this.chkDebug);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.txtLogFile);
            this.Controls.Add(this.txtFolder);
            this.Controls.Add(this.btnUnread);
            this.Controls.Add(this.btnGetAllMessages);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.txtRequestComments);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtComments);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtParamValue5);
            this.Controls.Add(this.txtParam5);
            this.Controls.Add(this.txtParamValue4);
            this.Controls.Add(this.txtParam4);
            this.Controls.Add(this.txtParamValue3);
            this.Controls.Add(this.txtParam3);
            this.Controls.Add(this.txtParamValue2);
            this.Controls.Add(this.txtParam2);
            this.Controls.Add(this.txtParamValue1);
            this.Controls.Add(this.txtParam1);
            this.Controls.Add(this.txtCopy);
            this.Controls.Add(this.btnMarkUnread);
            this.Controls.Add(this.lblType);
            this.Controls.Add(this.btnDownload);
            this.Controls.Add(this.Label2);
            this.Controls.Add(this.btnMarkRead);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.txtType);
            this.Controls.Add(this.txtID);
            this.Controls.Add(this.txtMessage);
            this.Controls.Add(this.txtClientCode);
            this.Controls.Add(this.btnTest);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "GARVOVANMessages";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "GARVOVAN Messages";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
