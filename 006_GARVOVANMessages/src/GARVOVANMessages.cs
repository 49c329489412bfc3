using GARVOVANMessages.GARVOVANMessagesWebReference;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Security;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace GARVOVANMessages
{
    public partial class GARVOVANMessages
    {
        #region logging

        void LogError(string msg)
        {
            string txt = DateTime.Now.ToString("MM/dd/yyyy hh:mm:ss:fff tt") + "  | ERR |  " + msg;
            System.Diagnostics.Trace.WriteLine(txt);
        }
        void LogMessage(string msg)
        {
            string txt = DateTime.Now.ToString("MM/dd/yyyy hh:mm:ss:fff tt") + "  |  " + msg;
            System.Diagnostics.Trace.WriteLine(txt);
        }


        #endregion
        public void DoWork(string[] args)
        {
            bool showForm = false;
            bool withFlash = true;
            frmFlash fl;

            DBG = false; // flags if we are in debugging mode - set false by default

            if (args.Length == 0)
            {
                fl = new frmFlash();

                LogError("No command line arguments supplied. Will exit.");
                FlashStatus(true, false, fl,
                     @"ERROR! " +
                "\n\n" +
                      @"Required parameters are missing. " +
                "\n\n" +
                      @"Application will exit.", false);

                Thread.Sleep(2000);
                fl.Close();
                return;
            }

            string auth = String.Empty;
            string CC = String.Empty;
            string CN = String.Empty;
            string comments = String.Empty;
            string SelectionParams = String.Empty;
            string Target = String.Empty;
            string Log = String.Empty;
            string URL = String.Empty;
            string ID = String.Empty;
            string Upload = String.Empty;

            foreach (string s in args)
            {
                if (s.IndexOf("debug mode", StringComparison.OrdinalIgnoreCase) >= 0 ||
                    s.IndexOf("/DBG", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    DBG = true;
                }

                if (s.IndexOf("/show", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    showForm = true;
                }

                if (s.IndexOf("/noflash", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    withFlash = false;
                }

                if (HasToken(s, "/auth="))
                {
                    auth = GetValue(s, "/auth=");
                }

                if (HasToken(s, "/client="))
                {
                    CC = GetValue(s, "/client=");
                }

                if (HasToken(s, "/clientname="))
                {
                    CN = GetValue(s, "/clientname=");
                }

                if (HasToken(s, "/comments="))
                {
                    comments = GetValue(s, "/comments=");
                }

                if (HasToken(s, "/params="))
                {
                    SelectionParams = GetValue(s, "/params=");
                }

                if (HasToken(s, "/folder="))
                {
                    Target = GetValue(s, "/folder=");
                }

                if (HasToken(s, "/logfile="))
                {
                    Log = GetValue(s, "/logfile=");
                }

                if (HasToken(s, "/URL="))
                {
                    URL = GetValue(s, "/URL=");
                }

                if (HasToken(s, "/ID="))
                {
                    ID = GetValue(s, "/ID=");
                }

                if (HasToken(s, "/upload="))
                {
                    Upload = GetValue(s, "/upload=");
                }
            }



            bool isUpload = false;
            isUpload = !String.IsNullOrEmpty(Upload);

            if (showForm)
            {
                txtClientCode.Text = CC;
                txtClientName.Text = CN;
                txtAuth.Text = auth;
                txtRequestComments.Text = comments;
                txtFolder.Text = Target;
                txtLogFile.Text = Log;
                txtCommandLineSelParams.Text = SelectionParams;
                txtURL.Text = URL;

                this.chkUpload.Checked = false;
                if (!String.IsNullOrEmpty(Upload))
                {
                    this.chkUpload.Checked = true;
                    txtFileToUpload.Text = Upload;
                    txtID.Text = ID;
                }


                this.ShowDialog();
                return;
            }

            if (isUpload)
            {
                UploadOneFile(URL, auth, CC, comments, ID, Upload, withFlash);
            }
            else
            {

                RetrieveAllMessages(URL, auth, CC, CN, comments, SelectionParams,
                                       ref  Target, ref Log, withFlash);

            }


            Close();
        }

        bool HasToken(string txt, string token)
        {
            return (txt.IndexOf(token, StringComparison.OrdinalIgnoreCase) >= 0);
        }

        string GetValue(string txt, string token)
        {
            if (txt.Length >= token.Length)
            {
                return txt.Substring(token.Length);
            }

            return String.Empty;
        }

        #region main methods
        bool RetrieveAllMessages(string URL, string auth, string ClientCode, string ClientName, string Comments, string SelectionParams,
                                     ref string TargetFolder, ref string resFilenamePath,
                                     bool withFlash)
        {
            bool bContinue = true;
            int receivedMessageCnt = 0;

            string prevMessageID = "";

            frmFlash fl = new frmFlash();

            try
            {

                MessageRequest req = new MessageRequest();
                req.Authentication = auth;
                req.ClientCode = ClientCode;
                req.ClientName = ClientName;
                req.Comments = Comments;
                req.Parameters = SelectionParams;

                if (String.IsNullOrEmpty(req.ClientCode))
                {
                    req.ClientCode = "-1"; // to test that we get nothing back
                }

                this.Cursor = Cursors.WaitCursor;
                LogMessage("Retrieve messages for client: " + req.ClientCode + "; client name: " + req.ClientName + "; params: " + req.Parameters);
                while (bContinue)
                {
                    MessageResponse resp
                             = GetOneMessage(req, URL);

                    if (resp == null)
                    {
                        bContinue = false;
                        continue;
                    }

                    receivedMessageCnt++;

                    if (DBG)
                    {
                        LogMessage("Response - " + resp.ID + "; " + resp.MessageType + "; " + resp.Comments + "; response recvd cnt: " + receivedMessageCnt);
                    }





                    FlashStatus(withFlash, false, fl,
                         @"Message received (" + receivedMessageCnt + ")" + "\n\n" +
                                 resp.ID + "\n" +
                                 resp.MessageType + "\n" +
                                 resp.Comments,
                            false);

                    //---------------------------
                    //  Request one message by ID, so the Response has the actual content
                    //
                    req.ID = resp.ID;

                    //  Get the full message from the server
                    //
                    bool bDuplicateID = false;
                    if (prevMessageID == resp.ID)
                    {
                        bDuplicateID = true;
                        bContinue = false;
                    }


                    if (!bDuplicateID)
                    {
                        FlashStatus(withFlash, false, fl,
                                 @"File message...", false);

                        bool bFiled = FileThisMessage(req,
                                               resp,
                                               URL,
                                               ref TargetFolder,
                                               ref resFilenamePath);

                        //  Mark message read, once it is filed
                        //
                        if (bFiled)
                        {
                            MarkMessageRead(req, URL);
                        }

                        FlashStatus(withFlash, false, fl,
                                    @"Notify server...", false);
                    }


                    if (receivedMessageCnt >= 100)
                    {
                        bContinue = false; //stop
                    }


                    if (bDuplicateID)
                    {
                        receivedMessageCnt--;
                    }

                    prevMessageID = resp.ID;
                }


                string s = (receivedMessageCnt != 1 ? "s" : "");
                string txt = string.Empty;

                bool blink = false;
                if (receivedMessageCnt == 0)
                {
                    txt = "  No new messages.";
                    blink = true;
                }
                else
                {
                    txt = "\n\n" + receivedMessageCnt + " message" + s + " downloaded.\n\nFiled in " + resFilenamePath;
                }

                FlashStatus(withFlash, false, fl,
                                    txt,
                                    blink);

                if (withFlash)
                {
                    Thread.Sleep(1000);
                }

                LogMessage("Retrieved " + receivedMessageCnt + ", filed in " + resFilenamePath);

                this.Cursor = Cursors.Default;
                fl.Close();

                return true;
            }
            catch (Exception e)
            {
                LogError(e.ToString());
                this.Cursor = Cursors.Default;

                if (DBG)
                {
                    FlashStatus(withFlash, true, fl,
                              "ERROR:\n\n" + e.ToString(), false);
                    if (withFlash)
                    {
                        Thread.Sleep(5000);
                    }

                }
                else
                {
                    FlashStatus(withFlash, false, fl,
                                    "STATUS:\n\n" + "*** no messages ***", false);
                    if (withFlash)
                    {
                        Thread.Sleep(1000);
                    }
                }

                fl.Close();
                return false;
            }






        }


        bool UploadOneFile(string URL, string Auth, string ClientCode, string Comments, string MessageID, string fileToUpload, bool withFlash)
        {
            frmFlash fl = new frmFlash();

            string encodedFileContent = String.Empty;
            this.Cursor = Cursors.WaitCursor;
            try
            {
                byte[] bytes = null;

                using (FileStream fs =
                                new FileStream(fileToUpload,
                                                FileMode.Open,
                                                FileAccess.Read))
                {
                    bytes = new byte[fs.Length];
                    fs.Read(bytes, 0, (int)fs.Length);
                }

                encodedFileContent = Convert.ToBase64String(bytes);
            }
            catch (Exception ex)
            {
                LogError("Could not read file from disk. Error: " + ex.ToString() +
                         "\nID:" + MessageID + " file:" + fileToUpload);
                this.Cursor = Cursors.Default;

                if (DBG)
                {
                    FlashStatus(withFlash, true, fl,
                              "ERROR:\n\nCould not read file from disk \n\n" + ex.ToString(), false);
                    if (withFlash)
                    {
                        Thread.Sleep(5000);
                    }

                }
                else
                {
                    FlashStatus(withFlash, false, fl,
                                     "STATUS:\n\n" + "*** file from disk ***", false);
                    if (withFlash)
                    {
                        Thread.Sleep(1000);
                    }
                }

                fl.Close();
                return false;
            }






            MessageUpdates wu = new MessageUpdates();
            MessageContentPublish mcp = new MessageContentPublish();

            if (!String.IsNullOrEmpty(URL))
            {
                wu.Url = URL;
            }

            mcp.ClientCode = ClientCode;
            mcp.ID = MessageID;
            mcp.Comments = fileToUpload;
            mcp.ContentType = Path.GetExtension(fileToUpload).Replace(".", "");
            mcp.Content = encodedFileContent;
            mcp.Authentication = Auth;


            FlashStatus(withFlash, false, fl,
                                 "Trasfer \n" + fileToUpload, false);

            try
            {
                wu.UploadContent(mcp);
                LogMessage("Upload complete. ID:" + MessageID + " file:" + fileToUpload + " " + encodedFileContent.Length + " bytes.");

                FlashStatus(withFlash, false, fl,
                                 "Complete \n" + encodedFileContent.Length, false);

                this.Cursor = Cursors.Default;

                if (withFlash)
                {
                    Thread.Sleep(1000);
                }

                fl.Close();
                return true;

            }
            catch (Exception e1)
            {

                LogError(e1.ToString());
                this.Cursor = Cursors.Default;

                LogError("ID:" + MessageID + " file:" + fileToUpload + " " + encodedFileContent.Length + " " + e1.ToString());

                if (DBG)
                {
                    FlashStatus(withFlash, true, fl,
                              "ERROR:\n\n" + e1.ToString(), false);
                    if (withFlash)
                    {
                        Thread.Sleep(5000);
                    }

                }
                else
                {
                    FlashStatus(withFlash, false, fl,
                                    "STATUS:\n\n" + "*** upload ***", false);
                    if (withFlash)
                    {
                        Thread.Sleep(1000);
                    }
                }

                fl.Close();
                return false;
            }



        }




        void FlashStatus(bool withFlash, bool showRed, frmFlash fl, string txt, bool centeralign = false)
        {
            if (withFlash)
            {

                if (fl != null)
                {
                    if (showRed)
                    {
                        fl.BackColor = System.Drawing.Color.LightSalmon;
                        fl.Left -= fl.Width / 2;
                        fl.Size = new System.Drawing.Size(2 * fl.Width, 2 * fl.Height);
                    }
                    else
                    {
                        fl.BackColor = System.Drawing.Color.LightSteelBlue;
                    }

                    fl.Show();
                    fl.ShowStatus(txt, centeralign);

                    int mSecs = 100;
                    if (DBG)
                    {
                        mSecs = 1000;
                    }


                    Thread.Sleep(mSecs);

                }
            }
        }

        MessageResponse GetOneMessage(MessageRequest req, string URL)
        {

            if (DBG)
            {
                LogMessage("GetLatestMessage" +
                                       " - clientcode: " + req.ClientCode +
                                       "; clientname: " + req.ClientName +
                                       "; params: " + req.Parameters);
            }

            MessageUpdates wu = new MessageUpdates();
            if (!String.IsNullOrEmpty(URL))
            {
                wu.Url = URL;
            }


            return wu.GetLatestMessage(req);

        }

        bool MarkMessageRead(MessageRequest req, string URL)
        {
            MessageUpdates wu = new MessageUpdates();
            if (!String.IsNullOrEmpty(URL))
            {
                wu.Url = URL;
            }

            bool bRez = false;
            bool bXMLResult = false;
            wu.ReadMessagebyId(req, out bRez, out bXMLResult);

            return bRez;

        }

        // Message types that "Download by ID" opens; any other type could be a program, so it is only saved.
        static readonly string[] DocumentTypes = { "txt", "pdf", "rtf", "doc", "docx", "xls", "xlsx", "csv", "xml", "jpg", "jpeg", "png", "gif", "bmp", "tif", "tiff" };

        private static string MessageFileExtension(string messageType)
        {
            if (String.IsNullOrEmpty(messageType))
            {
                return String.Empty;
            }

            char[] invalid = Path.GetInvalidFileNameChars();
            StringBuilder sb = new StringBuilder(messageType.Length);
            foreach (char c in messageType)
            {
                sb.Append(Array.IndexOf(invalid, c) >= 0 ? '_' : c);
            }
            return sb.ToString();
        }

        bool FileThisMessage(MessageRequest req,
                                       MessageResponse resp,
                                       string URL,
                                       ref string TargetFolder, ref string ResFileNamePath)
        {
            MessageResponse res;
            if (String.IsNullOrEmpty(resp.Content))
            {
                MessageUpdates wu = new MessageUpdates();
                if (!String.IsNullOrEmpty(URL))
                {
                    wu.Url = URL;
                }

                res = wu.GetMessageById(req);

                if (DBG)
                {
                    LogMessage("GetMessageById" +
                                      " - clientcode: " + req.ClientCode +
                                      "; ID: " + req.ID);
                }
            }
            else
            {
                res = resp;
            }

            if (res != null)
            {
                byte[] byteArray;
                try
                {
                    byteArray = System.Convert.FromBase64String(res.Content);
                }
                catch
                {
                    // Will do it in loose mode.
                    //
                    string content = res.Content;
                    byte[] toEncodeAsBytes = System.Text.Encoding.UTF8.GetBytes(content);
                    string returnValue = System.Convert.ToBase64String(toEncodeAsBytes);
                    byteArray = System.Convert.FromBase64String(returnValue);

                }

                if (TargetFolder.Length == 0)
                {
                    TargetFolder = Application.StartupPath;
                }

                if (ResFileNamePath.Length == 0)
                {
                    ResFileNamePath = Path.Combine(Application.StartupPath, "GARVOVANMessages.xml");
                }

                try
                {
                    if (!Directory.Exists(TargetFolder))
                    {
                        Directory.CreateDirectory(TargetFolder);
                    }
                }
                catch (Exception e)
                {
                    LogError("Folder " + TargetFolder + " --- " + e.ToString());
                    LogError("*** Will use " + Application.StartupPath);
                    TargetFolder = Application.StartupPath;
                }

                //  Create the content file
                //


                string sFileNamePart, sFileNamePath;
                do // a name already taken (an earlier message in the same 1/100 s) waits for the next one
                {
                    sFileNamePart = DateTime.Now.ToString("yyMMdd_hh-mm-ss-ff") + "." + MessageFileExtension(res.MessageType);
                    sFileNamePath = Path.Combine(TargetFolder, sFileNamePart);
                }
                while (File.Exists(sFileNamePath));

                FileStream fileToSave = new FileStream(sFileNamePath, FileMode.OpenOrCreate);
                fileToSave.Write(byteArray, 0, byteArray.Length);
                fileToSave.Close();



                // Now append the message info to the result file
                //
                string sExistingResultFile = String.Empty;
                if (File.Exists(ResFileNamePath)) // adding to other content?
                {
                    sExistingResultFile = File.ReadAllText(ResFileNamePath);
                    sExistingResultFile = sExistingResultFile.Replace("</AllMessages>", "");
                }
                else
                {
                    sExistingResultFile = "<AllMessages>";
                }


                StringBuilder sb = new StringBuilder();

                string ccN = string.Empty;
                if (!String.IsNullOrEmpty(resp.ClientCode))
                {
                    ccN = resp.ClientCode;
                }

                sb.Append(sExistingResultFile);
                sb.Append(Environment.NewLine);
                sb.Append("<Message>");

                sb.Append("<DateTime>" + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString() + "</DateTime>");
                sb.Append("<ClientCode>" + SecurityElement.Escape(ccN) + "</ClientCode>");
                sb.Append("<ID>" + SecurityElement.Escape(resp.ID) + "</ID>");
                sb.Append("<Comments>" + SecurityElement.Escape(resp.Comments) + "</Comments>");
                sb.Append("<MessageType>" + SecurityElement.Escape(resp.MessageType) + "</MessageType>");
                sb.Append("<File>" + SecurityElement.Escape(sFileNamePart) + "</File>");

                sb.Append("</Message>");
                sb.Append(Environment.NewLine);
                sb.Append("</AllMessages>");

                try
                {
                    File.WriteAllText(ResFileNamePath, sb.ToString());
                }
                catch (Exception ex)
                {
                    LogError("File " + ResFileNamePath + " --- " + ex.ToString());
                    string fallback = Path.Combine(Application.StartupPath, "GARVOVANMessages.xml");
                    LogError("*** Will use " + fallback);
                    ResFileNamePath = fallback;
                    File.WriteAllText(ResFileNamePath, sb.ToString());
                }



            }


            return res != null;
        }



        #endregion main methods



        #region window events
        private void btnTest_Click(object sender, EventArgs e)
        {

            try
            {
                MessageRequest req = new MessageRequest();
                req.Authentication = txtAuth.Text;
                req.ClientCode = txtClientCode.Text;
                req.ClientName = txtClientName.Text;
                req.ID = "";
                req.Comments = txtRequestComments.Text;

                req.Parameters = BuildParamsJsn();



                MessageResponse resp = null;

                MessageUpdates wu = new MessageUpdates();
                if (!String.IsNullOrEmpty(txtURL.Text))
                {
                    wu.Url = txtURL.Text;
                }
                resp = wu.GetLatestMessage(req);

                if (resp != null)
                {
                    StringBuilder sb = new StringBuilder();

                    sb.AppendFormat("ID={0} , Type={1} , Message={2}", resp.ID, resp.MessageType, resp.Content);
                    txtID.Text = resp.ID;
                    txtType.Text = resp.MessageType;
                    txtComments.Text = resp.Comments;
                    txtMessage.Text = DateTime.Now.ToLongTimeString() + "   ***   \n" + resp.Content;
                    txtClientCodeReturned.Text = resp.ClientCode;
                }
                else
                {
                    txtID.Text = "";
                    txtType.Text = "";
                    txtMessage.Text = "";
                    txtComments.Text = "";
                    txtMessage.Text = "";
                    txtClientCodeReturned.Text = "";
                    MessageBox.Show("No messages.", "Nothing retrieved");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "Error");
            }

        }

        private void btnDownload_Click(object sender, EventArgs e)
        {
            try
            {
                MessageRequest req = new MessageRequest();


                req.Authentication = txtAuth.Text;
                req.ClientCode = txtClientCode.Text;
                req.ClientName = txtClientName.Text;
                req.ID = txtID.Text;


                MessageResponse resp = null;

                MessageUpdates wu = new MessageUpdates();
                if (!String.IsNullOrEmpty(txtURL.Text))
                {
                    wu.Url = txtURL.Text;
                }


                resp = wu.GetMessageById(req);

                if (resp != null)
                {
                    txtID.Text = resp.ID;
                    txtType.Text = resp.MessageType;

                    if (resp.Content.Length > 2000)
                    {
                        txtMessage.Text = ("Length: " + resp.Content.Length + " ....  " +
                            resp.Content.Substring(0, 1000));
                    }
                    else
                    {
                        txtMessage.Text = resp.Content;
                    }

                    txtComments.Text = resp.Comments;

                    byte[] byteArray;
                    try
                    {
                        byteArray = System.Convert.FromBase64String(resp.Content);
                    }
                    catch
                    {
                        // Will do it in loose mode.
                        //
                        string content = resp.Content;
                        byte[] toEncodeAsBytes = System.Text.Encoding.UTF8.GetBytes(content);
                        string returnValue = System.Convert.ToBase64String(toEncodeAsBytes);
                        byteArray = System.Convert.FromBase64String(returnValue);

                    }


                    string filename = System.IO.Path.GetTempFileName();
                    string filewithextension = filename + "." + MessageFileExtension(resp.MessageType);
                    File.Move(filename, filewithextension);

                    FileStream fileToSave = new FileStream(filewithextension, FileMode.OpenOrCreate);
                    fileToSave.Write(byteArray, 0, byteArray.Length);
                    fileToSave.Close();

                    string msgType = string.Empty;
                    if (!String.IsNullOrEmpty(resp.MessageType))
                    {
                        msgType = resp.MessageType.ToLower();
                    }

                    if (Array.IndexOf(DocumentTypes, msgType) >= 0)
                    {
                        Process.Start(filewithextension);
                    }
                    else
                    {
                        MessageBox.Show("Saved as " + filewithextension, "Not opened");
                    }


                }
                else
                {
                    txtID.Text = "";
                    txtType.Text = "";
                    txtMessage.Text = "";
                    txtComments.Text = "";
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "Error");
            }

        }

        private void btnMarkRead_Click(object sender, EventArgs e)
        {
            MessageRequest req = new MessageRequest();
            MessageUpdates wu = new MessageUpdates();
            if (!String.IsNullOrEmpty(txtURL.Text))
            {
                wu.Url = txtURL.Text;
            }

            req.Authentication = txtAuth.Text;
            req.ClientCode = txtClientCode.Text;
            req.ID = txtID.Text;


            bool bRez = false;
            bool bXMLResult = false;
            wu.ReadMessagebyId(req, out bRez, out bXMLResult);

            MessageBox.Show(bRez + Environment.NewLine + bXMLResult, "Message Read result");
        }

        private void btnMarkUnread_Click(object sender, EventArgs e)
        {

            MessageRequest req = new MessageRequest();
            MessageUpdates wu = new MessageUpdates();
            if (!String.IsNullOrEmpty(txtURL.Text))
            {
                wu.Url = txtURL.Text;
            }

            req.Authentication = txtAuth.Text;
            req.ClientCode = txtClientCode.Text;
            req.ID = txtID.Text;


            bool bRez = false;
            bool bXMLResult = false;
            wu.UnReadMessagebyId(req, out bRez, out bXMLResult);

            MessageBox.Show(bRez + Environment.NewLine + bXMLResult, "Message Unread result");


        }

        private void btnGetAllMessages_Click(object sender, EventArgs e)
        {
            txtCommandLineSelParams.Text = BuildParamsJsn();
            string targetFolder = txtFolder.Text;
            string resXMLFile = txtLogFile.Text;

            RetrieveAllMessages(txtURL.Text, txtAuth.Text, txtClientCode.Text, txtClientName.Text, txtRequestComments.Text, BuildParamsJsn(),
                    ref targetFolder, ref resXMLFile, true);


            txtFolder.Text = targetFolder;
            txtLogFile.Text = resXMLFile;

            if (chkDebug.Checked)
            {
                if (MessageBox.Show("Do you want to open the log?", "Message Update Check Done", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    OpenLog();
                }
            }



        }

        private void btnUnread_Click(object sender, EventArgs e)
        {
            string[] strlines = txtCopy.Lines;
            foreach (string s in strlines)
            {
                MessageRequest req = new MessageRequest();
                MessageUpdates wu = new MessageUpdates();
                if (!String.IsNullOrEmpty(txtURL.Text))
                {
                    wu.Url = txtURL.Text;
                }
                req.Authentication = txtAuth.Text;
                req.ClientCode = txtClientCode.Text;
                req.ID = s;


                bool bRez = false;
                bool bXMLResult = false;
                wu.UnReadMessagebyId(req, out bRez, out bXMLResult);
            }
        }

        string Escaped(string txt)
        {
            return txt.Replace("\\", "\\\\").Replace("\"", "\\\"");
        }
        string BuildParamsJsn()
        {
            string jsn = string.Empty;

            string start = "{";
            string end = "}";
            string qt = "\"";

            Dictionary<string, string> prms = new Dictionary<string, string>();

            if (txtParam1.Text.Length > 0)
            {
                if (!prms.ContainsKey(txtParam1.Text))
                {
                    prms.Add(txtParam1.Text, txtParamValue1.Text);
                }
            }

            if (txtParam2.Text.Length > 0)
            {
                if (!prms.ContainsKey(txtParam2.Text))
                {
                    prms.Add(txtParam2.Text, txtParamValue2.Text);
                }
            }

            if (txtParam3.Text.Length > 0)
            {
                if (!prms.ContainsKey(txtParam3.Text))
                {
                    prms.Add(txtParam3.Text, txtParamValue3.Text);
                }
            }

            if (txtParam4.Text.Length > 0)
            {
                if (!prms.ContainsKey(txtParam4.Text))
                {
                    prms.Add(txtParam4.Text, txtParamValue4.Text);
                }
            }

            if (txtParam5.Text.Length > 0)
            {
                if (!prms.ContainsKey(txtParam5.Text))
                {
                    prms.Add(txtParam5.Text, txtParamValue5.Text);
                }
            }

            foreach (KeyValuePair<string, string> kvp in prms)
            {
                jsn = jsn + qt + Escaped(kvp.Key) +
                            qt + ":" +
                            qt + Escaped(kvp.Value) +
                            qt + ",";
            }

            if (jsn.EndsWith(","))
            {
                jsn = jsn.Substring(0, jsn.Length - 1);
            }

            if (jsn.Length > 0)
            {
                jsn = start + jsn + end;
            }

            return jsn;
        }

        private void chkDebug_CheckedChanged(object sender, EventArgs e)
        {
            DBG = chkDebug.Checked;
        }

        private void btnBuildJson_Click(object sender, EventArgs e)
        {
            txtCommandLineSelParams.Text = BuildParamsJsn();
        }

        private void button1_Click(object sender, EventArgs e)
        {
            try
            {
                Process explore = new Process();
                explore.StartInfo.FileName = txtFolder.Text;
                explore.Start();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error");
            }
        }

        private void button2_Click(object sender, EventArgs e)
        {
            OpenLog();
        }

        void OpenLog()
        {
            try
            {
                Process explore = new Process();
                explore.StartInfo.FileName = txtLogFile.Text;
                explore.Start();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error");
            }

        }

        private void btnGetDefaultURL_Click(object sender, EventArgs e)
        {
            MessageUpdates wu = new MessageUpdates();
            this.txtURL.Text = wu.Url;
        }

        private void btnFileToUpload_Click(object sender, EventArgs e)
        {
            string filename = string.Empty;

            OpenFileDialog myDlg = new OpenFileDialog();
            if (txtFileToUpload.Text.Length > 0)
            {
                myDlg.InitialDirectory = Path.GetDirectoryName(txtFileToUpload.Text);
            }
            myDlg.FileName = Path.GetFileName(txtFileToUpload.Text);
            DialogResult res = myDlg.ShowDialog();
            if (res == DialogResult.OK)
            {
                txtFileToUpload.Text = myDlg.FileName;
            }
        }

        private void btnSendFile_Click(object sender, EventArgs e)
        {
            bool bRez = false;
            if (File.Exists(txtFileToUpload.Text))
            {
                bRez = UploadOneFile(txtURL.Text, txtAuth.Text, txtClientCode.Text, txtFileToUpload.Text, txtID.Text, txtFileToUpload.Text, true);
                {
                    MessageBox.Show((bRez ? "All good." : "We have a problem!"), "Status");
                }
            }
            else
            {
                MessageBox.Show("File not found.", "Error");
            }
        }

        #endregion

    }
}
