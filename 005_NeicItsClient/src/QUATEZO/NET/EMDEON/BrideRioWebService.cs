/*
 * Runs as a command-line client that picks one remote operation from a message-type argument,
 * calls it on one of two ITSWS web service objects, and reports the outcome in a log file and a
 * small status window. Main checks a registry release value, parses the arguments into
 * AppArguments, opens the user's log, forces TLS 1.2, optionally probes connectivity through
 * wininet, then dispatches on the upper-cased message type. Uploads pass the input file through
 * encodeStringAsBase64, and fetched replies are Base64-decoded into the output file.
 * getErrorMessage picks the failure codes that also raise a credential message box, and exceptions
 * thrown inside Main's main try block end in adsitserror.log.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using evleza.com.changehealthcare.its.cert;
using NeicItsClient;
using CommandLine;
using Microsoft.Win32;

//PURPOSE : API CLIENT FOR CALLING EMDEON WEBSERVICES. CMD LINE. C#

namespace QUATEZO.NET.EMDEON
{
    /// <summary>
    /// Holds the whole program as static members with no instance state, so Main calls each helper
    /// directly and the only shared data are the locals inside Main.
    /// </summary>
    internal class BrideRioWebService
    {
        //Use of InternetGetConnectedState
        [DllImport("wininet.dll")]
        private static extern
           bool InternetGetConnectedState(out int Description, int ReservedValue);

        /// <summary>
        /// Imports the wininet check that takes a host name; IsConnectedToInternet calls it only as
        /// a fallback after the general state query has reported no connection, passing Flags and
        /// ReservedValue straight through to the native function.
        /// </summary>
        [DllImport("wininet.dll")]
        private static extern bool InternetCheckConnection(
          string Description,
          int Flags,
          int ReservedValue
          );

        //Creating a function that uses the API function...
        public static bool IsConnectedToInternet()
        {
            // Desc receives the state flags written by the native call; only the boolean result
            // decides connectivity, and the flags themselves are never read afterwards.
            var Desc = 0;
            // The state query runs first, and a true result is returned as is, so the host probe
            // below runs only on machines that report themselves offline.
            var Conn = InternetGetConnectedState(out Desc, 0);
            // Only when the state query says false does the code probe a fixed host name with flag
            // value 1, and whatever that probe returns becomes the final answer.
            if (Conn == false)
                Conn = InternetCheckConnection("www.status-check.example", 1, 0);
            // Example: state true gives true without probing; state false and probe true gives
            // true; both false gives false, which makes Main log the no-connection message and
            // return when the check is enabled.
            return Conn;
        }

        /// <summary>
        /// Reads the Release value under the framework setup key in the 32-bit registry view of
        /// HKEY_LOCAL_MACHINE and reports whether it is at least 379893. Main calls it once before
        /// any log exists and again after the user's log is open, so both exits are recorded
        /// somewhere.
        /// </summary>
        private static bool dotNetVer4_5_2_OrMore()
        {
            // The subkey path is relative to HKEY_LOCAL_MACHINE, which OpenBaseKey selects below;
            // the trailing backslash is part of the string handed to OpenSubKey.
            const string subkey = @"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\";

            // The using block disposes the opened subkey when the check returns; when OpenSubKey
            // returns null because the key is absent, the using statement simply skips disposal.
            using (
                var ndpKey =
                    RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                            RegistryView.Registry32).OpenSubKey(subkey))
            {
                // Short-circuit order matters: a missing key or missing Release value returns
                // false before the unboxing cast runs, and that cast requires Release to be stored
                // as a 32-bit integer. Example: Release 379893 gives true, 379892 gives false, no
                // key gives false.
                return ndpKey != null && ndpKey.GetValue("Release") != null &&
                       ((int)ndpKey.GetValue("Release") >= 379893);
            }
        }


        /// <summary>
        /// Returns true for a fixed set of eleven ITSWS error codes, one of them negative, and
        /// false for everything else. Every caller in Main uses a true result only to decide
        /// whether to show the Incorrect User Name/Password box; the failure is logged either way.
        /// Example: 2015 gives true, 2016 gives false.
        /// </summary>
        public static bool getErrorMessage(int iErrorCode)
        {
            // The stacked case labels all fall through to one return true, so adding a code to the
            // credential set means adding one more label here and every caller that consults this
            // method picks it up.
            switch (iErrorCode)
            {
                case (2015):
                case (-10):
                case (2020):
                case (2025):
                case (211):
                case (2030):
                case (2800):
                case (2815):
                case (2830):
                case (2860):
                case (2870):
                    return true;

                // Zero, the success value in Main, would land here as false, but Main never asks
                // about it because each caller tests ErrorCode against zero before reaching this
                // method.
                default:
                    return false;
            }
        }

        /// <summary>
        /// Reads the whole file named by inputFileName and returns its bytes as one Base64 string,
        /// which Main passes as the payload to SendRequest and PutFile. Failures are written to
        /// logFile and rethrown, and because this call is evaluated as an argument, the web call
        /// never starts when the read fails.
        /// </summary>
        public static string encodeStringAsBase64(string inputFileName, StreamWriter logFile)
        {
            string ret;
            FileStream inputFile;
            Byte[] fileContents;
            try
            {
                // FileMode.Open means a missing file or an invalid name throws here; the catch
                // below logs the message and the exception then propagates out to Main.
                inputFile = new FileStream(inputFileName, FileMode.Open, FileAccess.Read);
                // The buffer is sized from the stream length at open time, so the whole file is
                // held in memory at once; an empty file yields a zero-length buffer and, later, an
                // empty Base64 string.
                fileContents = new Byte[inputFile.Length];
                // One Read call asks for the full length starting at offset 0; the long length is
                // cast to int for the count, so the file has to fit in a single array.
                inputFile.Read(fileContents, 0, (int)inputFile.Length);
                // The stream is closed before encoding starts, so the input file is released
                // before any network traffic begins.
                inputFile.Close();
            }
            catch (Exception e)
            {
                // Writes the exception message to the caller's log before rethrowing; the bare
                // throw keeps the original stack trace for Main's outer handler.
                logFile.WriteLine("Error in base64Encode " + e.Message);
                throw;
            }
            try
            {
                // Encodes every byte of the buffer. Example: a file holding the three ASCII bytes
                // abc becomes YWJj; each group of three input bytes maps to four output
                // characters, and an empty file gives an empty string.
                ret = Convert.ToBase64String(fileContents, 0, fileContents.Length);
            }
            catch (ArgumentNullException argx)
            {
                // Same log-then-rethrow pattern as the read step, but only ArgumentNullException
                // is caught here; other exception types from the conversion pass through without a
                // log line.
                logFile.WriteLine("Error in base64Encode" + argx.Message);
                throw;
            }

            // The caller receives plain Base64 text without line breaks, since this ToBase64String
            // overload inserts none.
            return ret;
        }

        /// <summary>
        /// Windows Forms components such as the status form and MessageBox need a single-threaded
        /// apartment on the main thread. Main returns nothing, so every outcome is reported only
        /// through logs, the status window and message boxes, never through an exit code.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            // This first framework check runs before the arguments are parsed, so it cannot use
            // the user's log path; it writes a fixed log in the working directory instead and
            // stops.
            if (!dotNetVer4_5_2_OrMore())
            {
                const string logfilename2 = "adsitserror.log";
                // FileMode.Create truncates any earlier adsitserror.log, so after this path the
                // file holds only the one framework message.
                var logFile2 = new FileStream(logfilename2, FileMode.Create, FileAccess.Write);
                var logWrite2 = new StreamWriter(logFile2);
                logWrite2.WriteLine("Required dotNet Framework 4.5.2 or more not found.");
                // Flushing and closing before the message box appears puts the message on disk
                // even if the process is ended while the box is still open.
                logWrite2.Flush();
                logWrite2.Close();
                // MessageBox.Show blocks until the user clicks OK, so the process ends only after
                // the message has been acknowledged.
                MessageBox.Show("Microsoft .Net Framework 4.5.2 or more is required to continue..", "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Hand);
                // Returning here skips everything else, including the status window, which has not
                // been created yet.
                return;
            }

            // pa is filled in place by Parser.ParseArgumentsWithUsage below; every later step
            // reads credentials, paths, message type and the test switch from it.
            var pa = new AppArguments();
            // The status form is created and shown outside the try block, before any network work,
            // so the user sees progress and the outer catch can still write an exception message
            // into it.
            var sf = new StatusForm();
            sf.Show();
            sf.SetStatusText1("Loading Service. Please wait...");
            sf.SetStatusText2("");
            // Two result and client pairs exist side by side: the unqualified ITSWS and ITSReturn
            // are used when pa.testorProd is true, the fully qualified pair otherwise, and PSO,
            // PSS and their GET forms always use the fully qualified pair.
            var oitsreturn = new ITSReturn();
            var oITS = new ITSWS();
            var oITS_Prod = new evleza.com.changehealthcare.its.ITSWS();
            var oitsreturn_prod = new evleza.com.changehealthcare.its.ITSReturn();

            // This fixed name is the error log: a parsed run deletes it at the start, and only the
            // outer catch creates it again, so its presence after a run points to an exception.
            const string logfilename = "adsitserror.log";
            FileStream logFile;
            StreamWriter logWrite;
            bool bCheckNet;
            string outputFileName;

            try
            {
                // When parsing fails nothing is logged and no log file is opened; control drops
                // straight to sf.Dispose at the end of Main.
                if (Parser.ParseArgumentsWithUsage(args, pa))
                {
                    // FileMode.Create overwrites a log left by any earlier run with the same path;
                    // this stream stays open for the whole dispatch and is closed only in the
                    // finally below.
                    logFile =
                        new FileStream(pa.outputLogFilePath, FileMode.Create, FileAccess.Write);
                    logWrite = new StreamWriter(logFile);

                    // The finally attached to this try closes the user's log on every exit,
                    // including the early returns and any rethrown exception, and it runs before
                    // the outer catch.
                    try
                    {
                        // Header line with local date and time; the matching footer is written in
                        // the finally, so each opened log is bracketed by start and end
                        // timestamps.
                        logWrite.WriteLine("Logging Starts..." + DateTime.Now.ToShortDateString() + " " +
                                           DateTime.Now.ToLongTimeString());
                        // The protocol setting is logged as found and again after it is forced, so
                        // the log shows both the process default and the value actually used.
                        logWrite.WriteLine(ServicePointManager.SecurityProtocol);
                        // Assigning replaces every enabled protocol with TLS 1.2 alone for later
                        // connections made through ServicePointManager in this process; it is set
                        // here, before any web service call below.
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
                        logWrite.WriteLine(ServicePointManager.SecurityProtocol);

                        // Repeats the framework check now that the user's log is open, so the
                        // reason for stopping is recorded there; the return still runs the finally
                        // but leaves Main before sf.Dispose.
                        if (!dotNetVer4_5_2_OrMore())
                        {
                            logWrite.WriteLine("Error Exit : Cannot find installed version of dot Net framework 4.5.2 or more");
                            sf.SetStatusText2("Cannot find installed version of dot Net framework 4.5.2 or more");
                            return;
                        }

                        // Detailed tracing echoes the parsed arguments for diagnosis; the password
                        // is written only as asterisks, so it never reaches the log file.
                        if (pa.trace)
                        {
                            logWrite.WriteLine("\r\nFOLLOWING PARAMETERS WERE PASSED...");
                            logWrite.WriteLine("     ***********");
                            logWrite.WriteLine("USERNAME:" + pa.username);
                            logWrite.WriteLine("PASSWORD:" + "********");
                            logWrite.WriteLine("MSGTYPE:" + pa.messagetype);
                            logWrite.WriteLine("INPUTFILE:" + pa.inputFilePath);
                            logWrite.WriteLine("OUTPUTRPT:" + pa.outputFilePath);
                            logWrite.WriteLine("TEST:" + pa.testorProd);
                            logWrite.WriteLine("DETAILEDLOG:" + pa.trace);
                            logWrite.WriteLine("     ***********");
                        }
                        try
                        {
                            // Removes a report left by an earlier run; File.Delete ignores a
                            // missing file, and any other exception such as a locked file or
                            // invalid path is swallowed so cleanup never stops the run.
                            File.Delete(pa.outputFilePath);
                        }
                        catch (Exception ex)
                        {
                        }
                        try
                        {
                            // Removes a stale adsitserror.log, so after a run that completes
                            // without an exception no such file remains in the working directory.
                            File.Delete(logfilename);
                        }
                        catch (Exception ex)
                        {
                        }
                        // outputFileName is the target for every decoded reply below; an empty
                        // argument falls back to temp.rpt in the working directory, while a name
                        // such as report.rpt is kept unchanged.
                        outputFileName = pa.outputFilePath;
                        if (outputFileName == "")
                        {
                            outputFileName = "temp.rpt";
                        }
                        bCheckNet = true;
                        // The connectivity check is on by default and controlled by the
                        // IGNORENETCHECK app setting; when the key exists, the check runs only if
                        // its value upper-cases to FALSE. Example: key missing runs the check;
                        // false or False runs it; true or any other text skips it.
                        if (System.Configuration.ConfigurationSettings.AppSettings["IGNORENETCHECK"] != null)
                        {
                            bCheckNet = System.Configuration.ConfigurationSettings.AppSettings["IGNORENETCHECK"].
                                            ToUpper() ==
                                        @"FALSE";
                        }

                        // With the check enabled and no connection, the run logs the reason and
                        // returns without touching the service; the finally still writes the
                        // footer and closes the log.
                        if (bCheckNet && !IsConnectedToInternet())
                        {
                            logWrite.WriteLine(@"OOOPS  No Internet Connection....Quiting program");
                            sf.SetStatusText2("OOOPS  No Internet Connection....Quiting program");
                            return;
                        }

                        // The message type is upper-cased before matching, so aut and AUT select
                        // the same case; a null message type throws here and ends in the outer
                        // catch, and an unknown value reaches default.
                        switch (pa.messagetype.ToUpper())
                        {

                            // AUT only calls Authenticate: no file is read and no output file is
                            // written, so it tests the credentials against whichever client
                            // pa.testorProd selects.
                            case "AUT":
                                //=============================================
                                logWrite.WriteLine("MESSAGE TYPE : AUT");
                                sf.SetStatusText1("MESSAGE TYPE : AUT");
                                logWrite.WriteLine("Authenticating UserName and Password...");

                                // True selects the unqualified client and false the fully
                                // qualified one; every two-branch case below repeats this split
                                // with otherwise identical handling.
                                if (pa.testorProd)
                                {
                                    try
                                    {
                                        // Authenticate returns an ITSReturn; ErrorCode 0 is the
                                        // only value Main treats as success, and for any other
                                        // value the Response text is logged and shown as the
                                        // reason.
                                        oitsreturn = oITS.Authenticate(pa.username, pa.password);
                                        var sResponse = oitsreturn.Response;
                                        logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                        if (oitsreturn.ErrorCode == 0)
                                        {
                                            // Authentication Success
                                            logWrite.WriteLine("Success:" + sResponse);
                                            sf.SetStatusText1("Success:" + sResponse);
                                        }
                                        else
                                        {
                                            // Authentication Failure
                                            if (getErrorMessage(oitsreturn.ErrorCode))
                                            {
                                                // The box appears only for codes getErrorMessage
                                                // lists and blocks until dismissed; other nonzero
                                                // codes are only logged and shown in the status
                                                // text.
                                                MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                            }
                                            logWrite.WriteLine("Failure due to:" + sResponse);
                                            sf.SetStatusText1("Failure due to:" + sResponse);
                                        }
                                        // Logged after either outcome; a null Response would throw
                                        // NullReferenceException here, leave the switch through
                                        // the finally, and reach the outer catch.
                                        logWrite.WriteLine("STATUSRESPONSE=" + oitsreturn.Response.ToString());
                                    }
                                    catch (Exception ex1)
                                    {
                                        // The bare rethrow passes the exception on unchanged, with
                                        // its stack trace, to the handler around the switch and
                                        // then to the outer catch.
                                        throw;
                                    }
                                }
                                else
                                {
                                    try
                                    {
                                        // The fully qualified client is called with the same
                                        // arguments; unlike the branch above, STATUSRESPONSE is
                                        // logged before the outcome and the status window keeps
                                        // its earlier text.
                                        oitsreturn_prod = oITS_Prod.Authenticate(pa.username, pa.password);
                                        var sResponse = oitsreturn_prod.Response;
                                        logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                        logWrite.WriteLine("STATUSRESPONSE=" + oitsreturn_prod.Response.ToString());
                                        if (oitsreturn_prod.ErrorCode == 0)
                                        {
                                            logWrite.WriteLine(" Success:" + sResponse);
                                            // Authentication Success
                                        }
                                        else
                                        {
                                            if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                            {
                                                MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                            }
                                            logWrite.WriteLine(" Failure due to:" + sResponse);
                                            // Authentication Failure
                                        }
                                    }
                                    catch (Exception ex1)
                                    {
                                        throw;
                                    }
                                }
                                //=============================================

                                break;


                            // X12 sends the input file through SendRequest with the X12 label and,
                            // on success, writes the Base64-decoded reply to outputFileName; it is
                            // the only case that calls SendRequest.
                            case "X12":
                                //=============================================
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");
                                sf.SetStatusText1("MESSAGE TYPE : X12 (REALTIME)");
                                if (pa.testorProd)
                                {

                                    // encodeStringAsBase64 runs before SendRequest is invoked, so
                                    // a missing or unreadable input file is logged and thrown here
                                    // and no request is sent.
                                    oitsreturn = oITS.SendRequest(pa.username, pa.password, "X12",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // The log receives the full Base64 reply as
                                        // STATUSRESPONSE, so it grows by roughly four thirds of
                                        // the decoded report size; a 3 MB report adds about 4 MB
                                        // of text.
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);
                                        // The old report is removed before File.Create; a locked
                                        // file makes the delete throw, and that exception travels
                                        // through the finally to the outer handler.
                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        // The using block closes the new file even if decoding
                                        // throws, which in that case leaves an empty file at
                                        // outputFileName.
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            // Decoding runs inside the using block; a reply that
                                            // is not valid Base64 throws FormatException and the
                                            // run ends in the outer catch. Example: reply YWJj
                                            // writes the three bytes abc.
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            // Only listed codes raise the box; the full error code
                                            // and the reply text go to the log on every failure
                                            // regardless.
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same request through the fully qualified client; the decode,
                                    // file replacement and failure handling after it match the
                                    // branch above.
                                    oitsreturn_prod = oITS_Prod.SendRequest(pa.username, pa.password, "X12",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);
                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;
                            // MCT uploads the input file with PutFile under the MCT code and only
                            // logs the reply; nothing is written to outputFileName, and unlike
                            // most upload cases no failure code raises the credential box.
                            case "MCT":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE : MCT (BATCH CLAIM SEND TEST)");
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");

                                // The test switch picks the client exactly as in AUT; both
                                // branches log the same way and neither touches the output file.
                                if (pa.testorProd)
                                {

                                    // The third argument to PutFile is the message code, and the
                                    // same code string is what GETMCT later passes to GetFile.
                                    oitsreturn = oITS.PutFile(pa.username, pa.password, "MCT",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    // Success and failure are only written to the log; the status
                                    // window keeps showing the Sending File text it got above.
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                                           oitsreturn.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // The fully qualified client receives the identical upload; a
                                    // failed read of the input file again throws before the call
                                    // is made.
                                    oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "MCT",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                               oitsreturn_prod.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;


                            // GETMCT fetches with GetFile under the MCT code and writes the
                            // decoded reply to outputFileName. Like MCT, it never raises the credential
                            // box.
                            case "GETMCT":
                                //=============================================
                                sf.SetStatusText2("MESSAGE TYPE : MCT (BATCH CLAIM RECEIVE TEST)");
                                // The status line names outputFileName, the local file the fetched
                                // reply will be written to, rather than the input file.
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");

                                if (pa.testorProd)
                                {

                                    // GetFile takes only credentials and a code, no payload; on
                                    // success the Response text itself is the downloaded content
                                    // in Base64 form.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "MCT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);

                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        // Deleting first means that if decoding fails afterwards,
                                        // outputFileName holds an empty file rather than the
                                        // report from an earlier run.
                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            // A reply that is not Base64 throws FormatException
                                            // here, after the log line above has already recorded
                                            // a SUCCESS status.
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client; failures on
                                    // this side also skip the credential box and are only logged.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "MCT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // HCT mirrors MCT with the HCT code: upload the encoded input file,
                            // log the outcome, write no output file and raise no credential box.
                            case "HCT":
                                //=============================================
                                sf.SetStatusText2("MESSAGE TYPE : HCT (BATCH CLAIM SEND TEST)");
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");
                                // Branch selection follows pa.testorProd exactly as in MCT; only
                                // the code string passed to PutFile differs.
                                if (pa.testorProd)
                                {

                                    // The input file is read and encoded at this point, so the
                                    // input path is only needed for upload cases and fetch cases
                                    // never open it.
                                    oitsreturn = oITS.PutFile(pa.username, pa.password, "HCT",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                                           oitsreturn.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Upload through the fully qualified client with the same HCT
                                    // code and the same logging.
                                    oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "HCT",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                               oitsreturn_prod.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // GETHCT has the same shape as GETMCT under the HCT code: fetch,
                            // decode into outputFileName, no credential box.
                            case "GETHCT":
                                //=============================================
                                sf.SetStatusText2("MESSAGE TYPE : HCT (BATCH CLAIM RECEIVE TEST)");
                                // As in GETMCT, the status shows the local output file name while
                                // the HCT reply is fetched.
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {

                                    // Fetch under HCT; the reply is decoded into outputFileName
                                    // only when ErrorCode is zero.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "HCT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);

                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        // Removing the earlier file first keeps an old report from
                                        // surviving a failed decode.
                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client, with the same
                                    // decode into outputFileName on success.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "HCT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // MCD uploads under the MCD code. Unlike MCT and HCT, it writes the
                            // message type and file name to the log as well as the status window,
                            // and listed failure codes raise the credential box.
                            case "MCD":
                                //=============================================

                                logWrite.WriteLine("MESSAGE TYPE : MCD (BATCH CLAIM SEND PROD)");
                                logWrite.WriteLine("Sending File " + pa.inputFilePath + ". Please wait...");

                                sf.SetStatusText1("MESSAGE TYPE : MCD (BATCH CLAIM SEND PROD)");
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");

                                if (pa.testorProd)
                                {
                                    // If encoding fails, the exception leaves the switch, passes
                                    // through the finally that closes the log, and reaches the
                                    // outer catch, so no upload happens.
                                    oitsreturn = oITS.PutFile(pa.username, pa.password, "MCD",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Put File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                                           oitsreturn.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            // A listed code shows the box with the service's reply
                                            // appended after the fixed credential text; the same
                                            // reply is logged on the next statement.
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Upload through the fully qualified client; on success only
                                    // the reply is logged and no output file is produced.
                                    oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "MCD",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                               oitsreturn_prod.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // GETMCD fetches under the MCD code and writes the decoded reply to
                            // outputFileName. Known credential codes raise the box.
                            case "GETMCD":
                                //=============================================

                                sf.SetStatusText1("MESSAGE TYPE : GETMCD (BATCH CLAIM RECEIVE PROD)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                // The same test switch picks the client; both branches decode a
                                // successful reply into outputFileName.
                                if (pa.testorProd)
                                {

                                    // Fetch under MCD; success replaces outputFileName with the
                                    // decoded reply.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "MCD");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);

                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);


                                        // Deleting first means a failed decode leaves either no
                                        // file or an empty one, never the previous report.
                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            // Unlike GETMCT and GETHCT, this fetch consults
                                            // getErrorMessage, so listed codes interrupt the run
                                            // with a blocking box.
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client, with the same
                                    // credential box and decode handling.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "MCD");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);


                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // HCD uploads under the HCD code with the same handling as MCD,
                            // including the credential box, but logs no extra message-type lines.
                            case "HCD":
                                //=============================================

                                sf.SetStatusText1("MESSAGE TYPE : HCD (BATCH CLAIM SEND PROD)");
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");
                                if (pa.testorProd)
                                {

                                    // The payload is the whole input file as one Base64 string
                                    // built by encodeStringAsBase64.
                                    oitsreturn = oITS.PutFile(pa.username, pa.password, "HCD",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);

                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Put File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                                           oitsreturn.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Upload through the fully qualified client; a nonzero
                                    // ErrorCode is logged together with the reply text.
                                    oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "HCD",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                               oitsreturn_prod.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // GETHCD fetches under the HCD code, writes the decoded reply to
                            // outputFileName, and shows the credential box for listed failure
                            // codes.
                            case "GETHCD":
                                //=============================================

                                sf.SetStatusText1("MESSAGE TYPE :GET HCD (BATCH CLAIM RECEIVE PROD)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {

                                    // A successful fetch logs the full Base64 reply before writing
                                    // the decoded bytes to disk.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "HCD");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);

                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        // File.Create makes a new empty file that the using block
                                        // closes after the decoded bytes are written.
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "HCD");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;

                            // AEV uploads the input file under the AEV code and only logs the
                            // reply; no output file is written, and listed failure codes raise the
                            // credential box.
                            case "AEV":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :AEV (BATCH ELIGIBILITY PROD)");
                                sf.SetStatusText2("Put File " + outputFileName + ". Please wait...");

                                if (pa.testorProd)
                                {

                                    // The input file is read and encoded before PutFile is called;
                                    // a missing file stops the run before any request is made.
                                    oitsreturn = oITS.PutFile(pa.username, pa.password, "AEV",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Put File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                                           oitsreturn.Response);
                                      
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Upload through the fully qualified client with the same
                                    // logging and credential box.
                                    oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "AEV",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                               oitsreturn_prod.Response);
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================

                                break;

                            // GETAEV fetches under the AEV code and writes the decoded reply to
                            // outputFileName.
                            case "GETAEV":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :GET ERA (BATCH RECEIVE ELIG PROD)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {
                                    // Fetch under AEV; success decodes the reply into
                                    // outputFileName after removing any earlier file there.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "AEV");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "AEV");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;
                            // AET performs only a fetch: GetFile under the AET code, with the
                            // decoded reply written to outputFileName; the input file path is not
                            // used.
                            case "AET":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :AEV (BATCH ELIGIBILITY TEST MODE)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {
                                    // ErrorCode zero leads to the decode and file write; any other
                                    // value only logs and may raise the credential box.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "AET");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "AET");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;

                            // ERA is a fetch only: GetFile under the ERA code, with the decoded
                            // reply written to outputFileName.
                            case "ERA":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :AEV (BATCH RECON PROD)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {
                                    // The reply is Base64 text; success writes its decoded bytes
                                    // to outputFileName, replacing any earlier file.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "ERA");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "ERA");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;
                            // ERT is a fetch under the ERT code with the same decode and
                            // credential handling as ERA; no input file is read.
                            case "ERT":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :AEV (BATCH RECON TEST)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {
                                    // Example: an ErrorCode of 2800 is nonzero and listed, so the
                                    // box appears and the failure is logged; 0 writes the decoded
                                    // report instead.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "ERT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "ERT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;

                            // ELR reads and uploads the input file. Unlike the other PutFile
                            // cases, it decodes a successful reply into outputFileName, so that reply
                            // has to be Base64 text.
                            case "ELR":
                                sf.SetStatusText1("MESSAGE TYPE :ELR (BATCH ELIGIBILITY ROSTER PROD)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");

                                if (pa.testorProd)
                                {
                                    // The input file is encoded and uploaded first, and only a
                                    // zero ErrorCode leads to the decode, so the reply must be
                                    // Base64 text whenever the upload succeeds.
                                    oitsreturn = oITS.PutFile(pa.username, pa.password, "ELR",
                                                              encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Put File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        // An earlier report at outputFileName is removed before
                                        // the decoded reply is written, as in the fetch cases.
                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }

                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Production branch: same upload and same decode of the reply
                                    // into outputFileName.
                                    oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "ELR",
                                                                      encodeStringAsBase64(pa.inputFilePath, logWrite));
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);

                                    // Zero is the only value that leads to writing outputFileName;
                                    // every other code follows the failure path below.
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;

                            // ELT is a fetch only under the ELT code, with the decoded reply
                            // written to outputFileName.
                            case "ELT":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :AEV (ELIGIBILITY ROSTER TEST MODE)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {
                                    // Fetch under ELT; the input file path is not read in this
                                    // case.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "ELT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "ELT");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;
                            // GETELR fetches under the ELR code and writes the decoded reply to
                            // outputFileName.
                            case "GETELR":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE :GET ELR (BATCH RECEIVE ELIG ROSTER PROD)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");
                                if (pa.testorProd)
                                {
                                    // Fetch under the ELR code; ELR itself also writes
                                    // outputFileName, so both operations target the same output
                                    // path.
                                    oitsreturn = oITS.GetFile(pa.username, pa.password, "ELR");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn.ErrorCode);
                                    if (oitsreturn.ErrorCode == 0)
                                    {
                                        // Get File Success
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn.ErrorCode + " \r\n\r\n" + oitsreturn.Response);
                                    }
                                }
                                else
                                {
                                    // Same fetch through the fully qualified client.
                                    oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "ELR");
                                    logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                    if (oitsreturn_prod.ErrorCode == 0)
                                    {
                                        logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                    outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                        if (File.Exists(outputFileName))
                                        {
                                            File.Delete(outputFileName);
                                        }
                                        using (FileStream fs = File.Create(outputFileName))
                                        {
                                            Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                            fs.Write(decodeString, 0, decodeString.Length);
                                        }
                                    }
                                    else
                                    {
                                        // operation Failure
                                        if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                        {
                                            MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                        }
                                        logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                        + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                    }
                                }
                                //=============================================
                                break;


                            // PSO has no branch on pa.testorProd: it always uploads through the
                            // fully qualified client, logs the reply, writes no output file and
                            // raises the credential box for listed codes.
                            case "PSO":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE : PSO (BATCH CLAIM SCRUB )");
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");

                                // Because the switch is ignored, passing the test setting still
                                // sends this file through the fully qualified client.
                                oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "PSO",
                                                                  encodeStringAsBase64(pa.inputFilePath, logWrite));
                                logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                if (oitsreturn_prod.ErrorCode == 0)
                                {
                                    logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                                       oitsreturn_prod.Response);
                                }
                                else
                                {
                                    // operation Failure
                                    if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                    {
                                        MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                    }
                                    logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                    + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                }

                                //=============================================

                                break;


                            // GETPSO also goes only to production; the decoded reply is written to
                            // outputFileName.
                            case "GETPSO":
                                //=============================================
                                sf.SetStatusText2("MESSAGE TYPE : PSO (BATCH CLAIM SCRUB)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");

                                // Fetch under PSO through the fully qualified client only; success
                                // decodes the reply into outputFileName.
                                oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "PSO");
                                logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                if (oitsreturn_prod.ErrorCode == 0)
                                {
                                    logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                    if (File.Exists(outputFileName))
                                    {
                                        File.Delete(outputFileName);
                                    }
                                    using (FileStream fs = File.Create(outputFileName))
                                    {
                                        Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                        fs.Write(decodeString, 0, decodeString.Length);
                                    }
                                }
                                else
                                {
                                    // operation Failure
                                    if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                    {
                                        MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                    }
                                    logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                    + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                }

                                //=============================================
                                break;


                            // PSS, like PSO, always uploads through the fully qualified client and
                            // only logs the reply, with the credential box for listed codes.
                            case "PSS":
                                //=============================================
                                sf.SetStatusText1("MESSAGE TYPE : PSS (BATCH CLAIM SCRUB AND SUBMIT )");
                                sf.SetStatusText2("Sending File " + pa.inputFilePath + ". Please wait...");

                                // The encoded input file is the whole payload; a read failure
                                // stops the run before PutFile is called.
                                oitsreturn_prod = oITS_Prod.PutFile(pa.username, pa.password, "PSS",
                                                                  encodeStringAsBase64(pa.inputFilePath, logWrite));
                                logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                if (oitsreturn_prod.ErrorCode == 0)
                                {
                                    logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nSTATUSRESPONSE:" +
                                           oitsreturn_prod.Response);
                                }
                                else
                                {
                                    // operation Failure
                                    if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                    {
                                        MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                    }
                                    logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                    + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                }

                                //=============================================

                                break;

                            // GETPSS fetches under the PSS code through the fully qualified client
                            // only and writes the decoded reply to outputFileName.
                            case "GETPSS":
                                //=============================================
                                sf.SetStatusText2("MESSAGE TYPE : PSS (BATCH CLAIM SCRUB AND SUBMIT)");
                                sf.SetStatusText2("Get File " + outputFileName + ". Please wait...");

                                // The test switch plays no part here; the fully qualified client
                                // is always used.
                                oitsreturn_prod = oITS_Prod.GetFile(pa.username, pa.password, "PSS");
                                logWrite.WriteLine("STATUSCODE=" + oitsreturn_prod.ErrorCode);
                                if (oitsreturn_prod.ErrorCode == 0)
                                {
                                    logWrite.WriteLine("Response Received with status: SUCCESS: \r\n\r\nReport downloaded as " +
                                outputFileName + "\r\n\r\nSTATUSRESPONSE:" + oitsreturn_prod.Response);

                                    if (File.Exists(outputFileName))
                                    {
                                        File.Delete(outputFileName);
                                    }
                                    using (FileStream fs = File.Create(outputFileName))
                                    {
                                        Byte[] decodeString = Convert.FromBase64String(oitsreturn_prod.Response);
                                        fs.Write(decodeString, 0, decodeString.Length);
                                    }
                                }
                                else
                                {
                                    // operation Failure
                                    if (getErrorMessage(oitsreturn_prod.ErrorCode))
                                    {
                                        MessageBox.Show("Incorrect User Name/Password.\r\n" + oitsreturn_prod.Response);
                                    }
                                    logWrite.WriteLine("Response Received with status: FAILURE \r\n Error Code: ="
                                    + oitsreturn_prod.ErrorCode + " \r\n\r\n" + oitsreturn_prod.Response);
                                }

                                //=============================================

                                break;
                            default:
                                sf.SetStatusText2(
                                    "\r\n INCORRECT PARAMETER MESSAGETYPE PASSED...");
                                logWrite.WriteLine(
                                    "\r\n INCORRECT PARAMETER MESSAGETYPE PASSED...");
                                break;
                        }

                    }
                    catch (Exception)
                    {
                        // Rethrowing lets the finally close the user's log with its footer before
                        // the outer handler writes adsitserror.log.
                        throw;
                    }
                    finally
                    {
                        // The footer is written on normal completion, early returns and rethrown
                        // exceptions alike, so each opened log ends with End Logging and a
                        // timestamp.
                        logWrite.WriteLine("\r\nEnd Logging..." + DateTime.Now.ToShortDateString() + " " +
                                           DateTime.Now.ToLongTimeString());
                        // Flush pushes buffered text into logFile before the writer and then the
                        // underlying stream are closed.
                        logWrite.Flush();
                        logWrite.Close();
                        logFile.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                // The outer handler recreates adsitserror.log with FileMode.Create, so only the
                // latest exception message is kept; it also catches failures from argument parsing
                // and from opening the user's log, when no user log exists yet.
                var logFile1 = new FileStream(logfilename, FileMode.Create, FileAccess.Write);
                var logWrite1 = new StreamWriter(logFile1);
                // The format puts the exception message first. Example: a message Could not find
                // file x. produces Could not find file x. Exception caught.
                logWrite1.WriteLine("{0} Exception caught.", ex.Message);
                sf.SetStatusText2(ex.Message);
                logWrite1.Flush();
                logWrite1.Close();
                logFile1.Close();
            }

            // Reached after a normal run, a handled exception or failed argument parsing; the
            // early returns inside the inner try leave Main before this point.
            sf.Dispose();
        }
    }
}
