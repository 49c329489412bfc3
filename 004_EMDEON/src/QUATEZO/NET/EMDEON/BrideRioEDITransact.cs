/*
 * Runs as a command-line tool that talks to a gateway's SOAP services and reports its outcome
 * through a log file and a small status form. Main first checks the installed .NET Framework
 * release in the registry. It then parses arguments into AppArguments, opens the log, forces TLS
 * 1.2 and, unless turned off in configuration, checks internet connectivity. Next it branches on
 * the message type. AUT pings the payer-list service with the credentials. X12 sends an input
 * file's text as an eligibility inquiry to the test or production service and saves the raw reply.
 * LISTPAYORS saves the payer list as a tab-separated report plus its raw XML. Outcomes are logged
 * as STATUSCODE=0 or STATUSCODE=-1, and exceptions that escape go to adsitserror.log.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Configuration;
using System.Net;
using System.Runtime.InteropServices ;
using System.Xml;
using CommandLine;
using services = zennovan.com.gatewayedi.services;
using testservices = zennovan.com.gatewayedi.testservices;
using payorservices = zennovan.com.gatewayedi.payorservices;

/// <summary>
/// CommandLine.Parser.ParseArgumentsWithUsage fills these public fields from the Argument
/// attributes. Any option not given keeps the initializer value shown here, so only user, pass and
/// msg have to be supplied.
/// </summary>
class AppArguments
{
    [Argument(ArgumentType.AtMostOnce , ShortName = "t", HelpText = "Log detailed trace message")]
    public bool trace = false;

    /// <summary>
    /// Read only in the X12 branch, where true selects the testservices proxy. AUT and LISTPAYORS
    /// always use payorservices whatever this value is.
    /// </summary>
    [Argument(ArgumentType.AtMostOnce, ShortName = "test", HelpText = "If this goes to the TEST Site. Leave blank for Production ")]
    public bool testorProd = false;

    [Argument(ArgumentType.Required, ShortName = "user", HelpText = "User Name=")]
    public string username = "";

    [Argument(ArgumentType.Required, ShortName = "pass", HelpText = "Password=")]
    public string password = "";

    /// <summary>
    /// Main upper-cases this before matching AUT, X12 or LISTPAYORS, so "x12" also works. Any other
    /// value matches no case, and the run writes only the start and end log lines.
    /// </summary>
    [Argument(ArgumentType.Required, ShortName = "msg", HelpText = "Message Type  ")]
    public string messagetype = "AUT";

    [Argument(ArgumentType.AtMostOnce, ShortName = "pid", HelpText = "Gateway Payor ID")]
    public string payorid = "";

    /// <summary>
    /// Only the X12 branch reads this. A missing or unreadable file makes getFileAsText return an
    /// empty string, which is then sent as the inquiry body.
    /// </summary>
    [Argument(ArgumentType.AtMostOnce, ShortName = "in", HelpText = "Input File Name (For every message type except AUT)")]
    public string inputFilePath = "";

    /// <summary>
    /// Main deletes this file at start-up. An empty value is replaced by temp.rpt, and LISTPAYORS
    /// also writes a sibling file with ".xml" appended.
    /// </summary>
    [Argument(ArgumentType.AtMostOnce, ShortName = "out", HelpText = "Output File Name (For GET message types)")]
    public string outputFilePath = "neic.out";

    /// <summary>
    /// Main opens this with FileMode.Create, so each run truncates the previous log.
    /// </summary>
    [Argument(ArgumentType.AtMostOnce, ShortName = "log", HelpText = "Log File Name")]
    public string outputLogFilePath = "neicits.log";
}

namespace QUATEZO.NET.EMDEON
{
    /// <summary>
    /// Contains the program entry point along with the connectivity, payer-parsing, file-reading
    /// and framework-check helpers it uses.
    /// </summary>
    class BrideRioWebService
    {
        /// <summary>
        /// The WinINet imports below back IsConnectedToInternet.
        /// </summary>
        [DllImport("wininet.dll")]
        private static extern bool InternetGetConnectedState(out int Description, int ReservedValue);
        [DllImport("wininet.dll")]
        private static extern bool InternetCheckConnection(string Description, int Flags, int ReservedValue);
       
        /// <summary>
        /// Returns true when WinINet reports a connected state. Otherwise it falls back to
        /// InternetCheckConnection against a fixed host with flag 1 (FLAG_ICC_FORCE_CONNECTION) and
        /// returns that result. The connection-description flags in Desc are ignored.
        /// </summary>
        public static bool IsConnectedToInternet()
        {
            int Desc;
            bool test = InternetGetConnectedState(out Desc, 0);
            if (test == false)
            {
                test = InternetCheckConnection("www.connectivity-check.example", 1, 0);
            }
            return test;
        }

        /// <summary>
        /// Maps a service error code to true for the listed codes and false for everything else.
        /// The listed codes cover an unreachable, down or timed-out payer or network, a
        /// communications exception (-10), too many subscribers, and an oversized payload. For
        /// example, 2800 returns true and 0 returns false.
        /// </summary>
        public static bool getErrorMessage(int iErrorCode)
        {
            switch (iErrorCode)
            {
                 // ALL THIS ONLY WORKS FOR ELIGIBILITY.PLEASE CHECK THE DOCUMENTATION FOR OTHER TYPES OF TRANSACTIONS
                case 211://211	 No response received from plan -this error will appear if the plan is down
                    return true;
                case 2020://2020	 Payer Not Responding – Error handling transaction
                    {
                        return true;
                    }
                case 2030://2030	 Cannot Connect with Payer - Error occurred while the system tried to transmit the Request to the plan’s respective network.
                    {
                        return true;
                    }
                case 2015://2015	 Timeout while Obtaining LockCannot Connect with Payer - Error occurred while the system tried to transmit the Request to the plan’s respective network.
                    {
                        return true;
                    }
                case -10: //-10 Communications exception caught
                    {
                        return true;
                    }
                case 2025://2025	 Timeout while invoking Payer - The plan’s respective network timed out while the system tried to transmit the Request to the plan.
                    {
                        return true;
                    }
                case 2860://2860	 No response received from plan - The plan’s respective network did not receive response from plan
                    {
                        return true;
                    }
                case 2800://2800	Payer is Down - The plan’s respective network indicated the plan is temporarily unavailable.
                    return true;
                case 2815://2815	No response received from plan - The plan’s respective network did not receive response from plan
                    return true;

                case 2830://2830	Element length and format error  -Too many subscribers in 270 from plan’s network.
                    return true ;
                case 2870://2870  Too large of payload
                    return true;

                default:
                    return false;
            }
        }


        /// <summary>
        /// Returns a list of payers
        /// </summary>
        private static List<Payer> GetListOfPayers(string xml, int count)
        {
            // Parses every element named "payer" at any depth. It reads the payer-name, payer-id
            // and last-modified-date child text and the type attribute of each. doc.LoadXml throws
            // on malformed XML, and that exception propagates to the LISTPAYORS catch, which logs
            // STATUSCODE=-1.
            List<Payer> payerList = new List<Payer>();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);

            XmlNodeList rootNodes = doc.GetElementsByTagName("payer");
            foreach (XmlNode node in rootNodes)
            {
                Payer payer = new Payer();
                // If any of the three child nodes or the type attribute is missing, dereferencing
                // it throws. The empty catch then drops that payer silently and parsing continues
                // with the next one.
                try
                {
                    XmlNode payerNameNode = node.SelectSingleNode("./payer-name");
                    XmlNode payerIdNode = node.SelectSingleNode("./payer-id");
                    XmlNode lastModifiedNode = node.SelectSingleNode("./last-modified-date");
                    payer.Name = payerNameNode.InnerText;
                    payer.ID = payerIdNode.InnerText;
                    payer.LastModified = lastModifiedNode.InnerText;
                    payer.Type = node.Attributes["type"].Value;
                    // Reached only after all four values were read, so a partly filled Payer never
                    // enters the list.
                    payerList.Add(payer);
                }
                catch (Exception)
                {
                }
            }
            return payerList;
        }

        #region IsGood

        /// <summary>
        /// Opens the 32-bit registry view of HKLM NDP\v4\Full and compares its Release value with
        /// 379893, the threshold this method treats as 4.5.2. A missing key or missing Release
        /// value returns false. The (int) cast expects the value to be stored as a DWORD.
        /// </summary>
        private static bool dotNetVer4_5_2_OrMore()
        {
            using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full\\"))
            {
                return (key != null) && (key.GetValue("Release") != null) && ((int)key.GetValue("Release") >= 379893);
            }
        }

        /// <summary>
        /// Reads the whole file into one byte array and returns it as Base64 text, so an empty file
        /// gives an empty string. Open and read failures, and a null array passed to
        /// ToBase64String, are written to logFile and then rethrown. The caller therefore still has
        /// to handle them.
        /// </summary>
        public static string encodeStringAsBase64(string inputFileName, StreamWriter logFile)
        {
            string asBase64String;
            byte[] binaryContent;
            try
            {
                //read binary content from the file
                FileStream readFile = new FileStream(inputFileName, FileMode.Open, FileAccess.Read);
                binaryContent = new byte[readFile.Length];
                readFile.Read(binaryContent, 0, (int)readFile.Length);
                readFile.Close();
            }
            catch (Exception ex)
            {
                logFile.WriteLine("Error in base64Encode " + ex.Message);
                throw;
            }

            try
            {
                // convert it into base64
                asBase64String = System.Convert.ToBase64String(binaryContent, 0, binaryContent.Length);
            }
            catch (System.ArgumentNullException ex)
            {
                logFile.WriteLine("Error in base64Encode" + ex.Message);
                throw;
            }
            return asBase64String;
        }
        #endregion

        /// <summary>
        /// Returns the file's full text. It returns an empty string when the file does not exist,
        /// or when reading fails after a message box has shown the exception. Callers cannot tell
        /// an empty file from a missing one.
        /// </summary>
        public static string getFileAsText(string filePath)
        {
            try
            {
                if (System.IO.File.Exists(filePath))
                {
                    using (System.IO.StreamReader sr = new System.IO.StreamReader(filePath))
                    {
                        return sr.ReadToEnd();
                    }
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
            return String.Empty;
        }
        /// <summary>
        /// STAThread is the threading model Windows Forms expects for the status form and the
        /// message boxes.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // Checked before arguments are parsed. On failure the reason goes to adsitserror.log
            // and a dialog, and Main returns before any other work, including creating the status
            // form.
            if (!dotNetVer4_5_2_OrMore())
            {
                FileStream logFile3 = new FileStream("adsitserror.log", FileMode.Create, FileAccess.Write);
                StreamWriter t4 = new StreamWriter(logFile3);
                t4.WriteLine("Required dotNet Framework 4.5.2 or more not found.");
                t4.Flush();
                t4.Close();

                MessageBox.Show("Microsoft .Net Framework 4.5.2 or more is required to continue..", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            AppArguments options = new AppArguments();
            // Shown without a modal loop and updated through SetStatusText1 and SetStatusText2 as
            // the run progresses.
            StatusForm statusForm = new StatusForm();

            statusForm.Show();
            statusForm.SetStatusText1("Loading Service. Please wait...");
            statusForm.SetStatusText2("");

            
            // Both eligibility proxies are created up front. Only the X12 branch uses them,
            // choosing one by options.testorProd.
            testservices.Eligibility wsProxy = new testservices.Eligibility();
            services.Eligibility wsProdProxy = new services.Eligibility();
            try
            {
                // A false result means the arguments did not parse. Main then skips all logging
                // and work and goes straight to disposing the status form.
                if (CommandLine.Parser.ParseArgumentsWithUsage(args, options))
                {

                    // Create a log file
                    FileStream logFile = new FileStream(options.outputLogFilePath, FileMode.Create, FileAccess.Write);
                    StreamWriter t = new StreamWriter(logFile);
                    try
                    {

                        t.WriteLine("Logging Starts..." + System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString());

                        // The protocol setting is logged before and after the change so both
                        // appear in the log. The assignment replaces the whole set of protocols
                        // with TLS 1.2 alone for every later web-service call in this process.
                        t.WriteLine(System.Net.ServicePointManager.SecurityProtocol);
                        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
                        t.WriteLine(System.Net.ServicePointManager.SecurityProtocol);

                        if (!dotNetVer4_5_2_OrMore())
                        {
                            t.WriteLine("Error Exit : Cannot find installed version of dot Net framework 4.5.2 or more");
                            statusForm.SetStatusText2("Cannot find installed version of dot Net framework 4.5.2 or more");
                            return;
                        }

                        // Echoes the parsed options into the log. The password is always written
                        // as asterisks, never as its value.
                        if (options.trace)
                        {
                            t.WriteLine("\r\nFOLLOWING PARAMETERS WERE PASSED...");
                            t.WriteLine("     ***********");
                            t.WriteLine("USERNAME:" + options.username);
                            t.WriteLine("PASSWORD:********");
                            t.WriteLine("PAYORID:" + options.payorid);
                            t.WriteLine("MSGTYPE:" + options.messagetype);
                            t.WriteLine("INPUTFILE:" + options.inputFilePath);
                            t.WriteLine("OUTPUTRPT:" + options.outputFilePath);
                            t.WriteLine("TEST:" + options.testorProd);
                            t.WriteLine("DETAILEDLOG:" + options.trace);
                            t.WriteLine("     ***********");

                        }

                        // At the start delete the file if it exists
                        try
                        {
                            // File.Delete does not throw for a missing file, so this catch
                            // swallows other failures, such as a locked file or an invalid path,
                            // and the run continues.
                            System.IO.File.Delete(options.outputFilePath);
                        }
                        catch (System.Exception)
                        {
                            // do nothing. file didnt exist. if it did we dont care. 
                        }
                        try
                        {
                            // Removes any error log left by an earlier run. Only this run's
                            // failures, written by the catch blocks at the end of Main, will then
                            // appear in it.
                            System.IO.File.Delete("adsitserror.log");
                        }
                        catch (System.Exception)
                        {
                            // do nothing. file didnt exist. if it did we dont care. 
                        }

                                // Only an explicitly empty -out value reaches the temp.rpt
                                // fallback. Omitting the option keeps the default neic.out.
                                String outputFileName = options.outputFilePath;
                        if (outputFileName == "")
                        {
                            outputFileName = "temp.rpt";
                        }


                        // checkNet stays true unless IGNORENETCHECK is present with a value other
                        // than "FALSE" in any letter case. Absent or "False" keeps the check,
                        // while "true" or "yes" skips it.
                        bool checkNet = true;
                        if (ConfigurationManager.AppSettings["IGNORENETCHECK"] != null)
                        {
                            checkNet = ConfigurationManager.AppSettings["IGNORENETCHECK"].ToUpper() == "FALSE";
                        }

                        // Check for Network Connectivity.....
                        if(checkNet==true && IsConnectedToInternet() == false)
                        {
                                t.WriteLine("OOOPS  No Internet Connection....Quiting program");
                                statusForm.SetStatusText2("OOOPS  No Internet Connection....Quiting program");
                                return ;
                        }
                        // There is no default case, so an unknown message type ends the run with
                        // only the start and end log lines.
                        switch (options.messagetype.ToUpper())
                        {
                            #region AUTHENTICATE SERVICE
                            case "AUT":
                                {

                                    // AUT authenticates by sending the credentials in the SOAP
                                    // header of a Ping call to the payer-list service.
                                    payorservices.PayerList wsProxy2 = new payorservices.PayerList();
                                    wsProxy2.AuthSOAPHeaderValue = new payorservices.AuthSOAPHeader();
                                    wsProxy2.AuthSOAPHeaderValue.User = options.username;
                                    wsProxy2.AuthSOAPHeaderValue.Password = options.password;
                                    t.WriteLine("MESSAGE TYPE : AUT");
                                    statusForm.SetStatusText1("MESSAGE TYPE : AUT");
                                    {

                                        t.WriteLine("Authenticating UserName and Password...");
                                        String pingResult = "";
                                        try
                                        {
                                            pingResult = wsProxy2.Ping();
                                            // STATUSCODE=0 is logged only when the reply contains
                                            // "Pong". Any other reply is logged as PING RESULT
                                            // alone, with no STATUSCODE line.
                                            if (pingResult.Contains("Pong"))
                                            {
                                                t.WriteLine("STATUSCODE=0");
                                                t.WriteLine("Success:");
                                                statusForm.SetStatusText1("Success");
                                            }
                                            t.WriteLine("PING RESULT=" + pingResult);
                                        }
                                        catch (System.Exception ex)
                                        {

                                            // Any exception from Ping, such as rejected
                                            // credentials or a network failure, is reported as
                                            // STATUSCODE=-1 along with the exception message.
                                            t.WriteLine("STATUSCODE=-1");
                                            t.WriteLine("ERROR:[-1] " + ex.Message);
                                            statusForm.SetStatusText1("Error Authenticating");
                                        }
                                    }
                                }
                                break;
                            #endregion
                            #region INQUIRY BY X12 DATA
                            case "X12":
                                {
                                    statusForm.SetStatusText2("Sending File " + options.inputFilePath + ". Please wait...");
                                    statusForm.SetStatusText1("MESSAGE TYPE : X12 (ELIG REALTIME)");

                                    // Test-site path. The production branch below repeats the same
                                    // steps with the services namespace types.
                                    if (options.testorProd)
                                    {
                                        wsProxy.AuthSOAPHeaderValue = new testservices.AuthSOAPHeader();
                                        wsProxy.AuthSOAPHeaderValue.User = options.username;
                                        wsProxy.AuthSOAPHeaderValue.Password = options.password;
                                        testservices.WSX12EligibilityInquiry inquiry = new testservices.WSX12EligibilityInquiry();
                                        testservices.WSX12EligibilityResponse response = null;
                                        inquiry.GediPayerID = options.payorid;
                                        inquiry.X12Input = getFileAsText(options.inputFilePath);
                                        // RawPayerData makes ResponseAsRawString carry the payer's
                                        // raw reply, which is what the success path writes to the
                                        // output file.
                                        inquiry.ResponseDataType = testservices.WSResponseDataType.RawPayerData;
                                        try
                                        {
                                            // Any exception leaves response null. The dialog
                                            // appears only when the message mentions
                                            // "Unauthorized", but the null check below logs the
                                            // credentials error whatever the real cause was.
                                            response = wsProxy.DoInquiryByX12Data(inquiry);
                                        }
                                        catch (Exception exp)
                                        {
                                            if (exp.Message.Contains("Unauthorized"))
                                            {
                                                MessageBox.Show("Incorrect UserName or Password");
                                            }
                                        }
                                        //Display the server's response.

                                        if (response == null)
                                        {
                                            // A null response removes any output file, so no stale
                                            // report survives. Main then returns, and the finally
                                            // block closes the log.
                                            t.WriteLine("STATUSCODE=-1");
                                            t.WriteLine("ERROR:[-1] Incorrect UserName or Password ");
                                            if (System.IO.File.Exists(outputFileName))
                                            {
                                                System.IO.File.Delete(outputFileName);
                                            }
                                            return;
                                        }
                                        // On success the raw reply replaces the output file.
                                        // Closing outputSw flushes the text before the using block
                                        // closes the stream.
                                        if (response.SuccessCode == testservices.SuccessCode.Success)
                                        {
                                            t.WriteLine("STATUSCODE=0");
                                            t.WriteLine("Response Received with status: SUCCESS: \r\n\r\n" + "Report downloaded as " + outputFileName + "\r\n\r\n" + "STATUSRESPONSE:" + response.ResponseAsRawString);
                                            if (System.IO.File.Exists(outputFileName))
                                            {
                                                System.IO.File.Delete(outputFileName);
                                            }
                                            using (FileStream outputFs = System.IO.File.Create(outputFileName))
                                            {
                                                StreamWriter outputSw = new StreamWriter(outputFs);
                                                outputSw.Write(response.ResponseAsRawString);
                                                outputSw.Close();
                                            }
                                        }
                                        else
                                        {
                                            // On failure nothing is written to the output file.
                                            // The ExtraProcessingInfo messages are joined with no
                                            // separator and logged after the raw reply.
                                            t.WriteLine("Response Received with status: FAILURE \r\n Error Code: = -1 \r\n\r\n" + response.ResponseAsRawString);
                                            t.WriteLine("STATUSCODE=-1");
                                            String responseText = "";
                                            foreach (String s in response.ExtraProcessingInfo.AllMessages)
                                            {
                                                responseText += s;
                                            }

                                            t.WriteLine("ERROR:[-1] " + response.ResponseAsRawString + responseText);

                                        }
                                    }
                                    else // Prod
                                    {

                                        // Production path. It sets up the header, inquiry,
                                        // response handling and output writing exactly as the test
                                        // path does, against the production service.
                                        wsProdProxy.AuthSOAPHeaderValue = new services.AuthSOAPHeader();
                                        wsProdProxy.AuthSOAPHeaderValue.User = options.username;
                                        wsProdProxy.AuthSOAPHeaderValue.Password = options.password;
                                        services.WSX12EligibilityInquiry inquiry = new services.WSX12EligibilityInquiry();
                                        services.WSX12EligibilityResponse response = null;
                                        inquiry.GediPayerID = options.payorid;
                                        // As in the test path, a missing input file sends an empty
                                        // X12 body rather than stopping the run.
                                        inquiry.X12Input = getFileAsText(options.inputFilePath);
                                        inquiry.ResponseDataType = services.WSResponseDataType.RawPayerData;
                                        try
                                        {
                                            // As in the test path, any exception leaves response
                                            // null, and that case is handled as a credentials
                                            // error below.
                                            response = wsProdProxy.DoInquiryByX12Data(inquiry);
                                        }
                                        catch (Exception exp)
                                        {
                                            if (exp.Message.Contains("Unauthorized"))
                                            {
                                                MessageBox.Show("Incorrect UserName or Password");
                                            }
                                        }
                                        //Display the server's response.

                                        if (response == null)
                                        {
                                            t.WriteLine("STATUSCODE=-1");
                                            t.WriteLine("ERROR:[-1] Incorrect UserName or Password ");
                                            if (System.IO.File.Exists(outputFileName))
                                            {
                                                System.IO.File.Delete(outputFileName);
                                            }
                                            return;
                                        }
                                        // On success the production reply replaces the output
                                        // file, flushed by closing outputSw.
                                        if (response.SuccessCode == services.SuccessCode.Success)
                                        {
                                            t.WriteLine("STATUSCODE=0");
                                            t.WriteLine("Response Received with status: SUCCESS: \r\n\r\n" + "Report downloaded as " + outputFileName + "\r\n\r\n" + "STATUSRESPONSE:" + response.ResponseAsRawString);
                                            if (System.IO.File.Exists(outputFileName))
                                            {
                                                System.IO.File.Delete(outputFileName);
                                            }
                                            using (FileStream outputFs = System.IO.File.Create(outputFileName))
                                            {
                                                StreamWriter outputSw = new StreamWriter(outputFs);
                                                outputSw.Write(response.ResponseAsRawString);
                                                outputSw.Close();
                                            }
                                        }
                                        else
                                        {
                                            // On failure no output file is written, and the joined
                                            // processing messages are logged with the raw reply.
                                            t.WriteLine("Response Received with status: FAILURE \r\n Error Code: = -1 \r\n\r\n" + response.ResponseAsRawString);
                                            t.WriteLine("STATUSCODE=-1");
                                            String responseText = "";
                                            foreach (String s in response.ExtraProcessingInfo.AllMessages)
                                            {
                                                responseText += s;
                                            }

                                            t.WriteLine("ERROR:[-1]: " + response.ResponseAsRawString + responseText);

                                        }
                                    }
                                }
                                break;
                            #endregion
                            #region Get All Payors
                            case "LISTPAYORS":
                                {
                                    // LISTPAYORS authenticates the same way as AUT, through the
                                    // payer-list service's SOAP header.
                                    payorservices.PayerList wsProxy2 = new payorservices.PayerList();
                                    wsProxy2.AuthSOAPHeaderValue = new payorservices.AuthSOAPHeader();
                                    wsProxy2.AuthSOAPHeaderValue.User = options.username;
                                    wsProxy2.AuthSOAPHeaderValue.Password = options.password;
                                    t.WriteLine("MESSAGE TYPE : LISTPAYORS");
                                    statusForm.SetStatusText1("MESSAGE TYPE : LISTPAYORS");

                                    {

                                        t.WriteLine("Retrieving Payor IDS...");
                                        try
                                        {
                                            // The service returns the whole payer list as one XML
                                            // string. GetListOfPayers turns it into Payer objects
                                            // and drops any payer missing a field.
                                            String listPayers = wsProxy2.GetXMLPayerList();
                                            List<Payer> payerList = GetListOfPayers(listPayers, 10);
                                            // Both outputs are cleared first. With the default,
                                            // neic.out and neic.out.xml are deleted before being
                                            // recreated.
                                            if (System.IO.File.Exists(outputFileName))
                                            {
                                                System.IO.File.Delete(outputFileName);
                                            }
                                            if (System.IO.File.Exists(outputFileName + ".xml"))
                                            {
                                                System.IO.File.Delete(outputFileName + ".xml");
                                            }
                                            FileStream outputFs = new FileStream(outputFileName, FileMode.Create, FileAccess.Write);
                                            StreamWriter outputSw = new StreamWriter(outputFs);
                                            // Report rows are tab-separated. The name is wrapped
                                            // in double quotes, followed by ID, type and
                                            // last-modified date.
                                            outputSw.WriteLine("Name \tID\tTYPE\tLast Modified Date");
                                            outputSw.WriteLine("-------------------------------------------------------------------");
                                            foreach (Payer payr in payerList)
                                            {
                                                outputSw.WriteLine("\"" + payr.Name + "\"\t" + payr.ID + "\t" + payr.Type + "\t" + payr.LastModified);
                                            }
                                            outputSw.Close();
                                            // The unparsed XML is saved beside the report, so it
                                            // also keeps payers the parser skipped.
                                            FileStream outputFs1 = new FileStream(outputFileName + ".xml", FileMode.Create, FileAccess.Write);
                                            StreamWriter outputSw1 = new StreamWriter(outputFs1);
                                            outputSw1.WriteLine(listPayers);
                                            outputSw1.Close();
                                        }
                                        catch (System.Exception ex)
                                        {

                                            // A failure while fetching, parsing or writing is
                                            // logged as STATUSCODE=-1 with the exception message.
                                            // A report file already created may be left partly
                                            // written.
                                            t.WriteLine("STATUSCODE=-1");
                                            t.WriteLine("ERROR:[-1]" + ex.Message);
                                            statusForm.SetStatusText1("Error Retrieving PayorIDS.");
                                        }
                                    }
                                }
                                break;
                            #endregion

                        }

                    }

                    catch (System.Exception)
                    {
                        // Rethrowing keeps the original exception. The finally block runs first,
                        // and then the outer catch blocks record the exception in adsitserror.log.
                        throw;
                    }

                    finally
                    {

                        // Runs on every exit from the inner try, so the end line is written and
                        // the log is closed even after an early return or an exception.
                        t.WriteLine("\r\nEnd Logging..." + System.DateTime.Now.ToShortDateString() + " " + System.DateTime.Now.ToLongTimeString());
                        t.Flush();
                        t.Close();
                        logFile.Close();
                    }
                }
            }
            catch (System.ArgumentException exc)
            {
                // ArgumentException from the parser, or from work rethrown by the inner block, is
                // written to a new adsitserror.log and shown on the status form.
                FileStream logFile3 = new FileStream("adsitserror.log", FileMode.Create, FileAccess.Write);
                StreamWriter t4 = new StreamWriter(logFile3);
                t4.WriteLine("{0} Argument Exception caught.", exc.Message);
                statusForm.SetStatusText2(exc.Message);
                t4.Flush();
                t4.Close();
                logFile3.Close();
            }
            catch (Exception e)
            {
                // Any other exception is recorded the same way, and the run then continues to
                // dispose the form instead of terminating.
                FileStream logFile2 = new FileStream("adsitserror.log", FileMode.Create, FileAccess.Write);
                StreamWriter t3 = new StreamWriter(logFile2);
                t3.WriteLine("{0} Exception caught.", e.Message);
                statusForm.SetStatusText2(e.Message);
                t3.Flush();
                t3.Close();
                logFile2.Close();
            }
            // Reached after the normal path, after a failed argument parse, and after either catch
            // block. A return from inside the inner try skips this line.
            statusForm.Dispose();

        }
    }
}
