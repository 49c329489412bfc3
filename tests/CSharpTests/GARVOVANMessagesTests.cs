// Tests of 006 GARVOVANMessages: its Main (DoWork) against the MessageUpdates service of the SOAP stand-in.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Xunit;

namespace CSharpTests
{
    public class GARVOVANMessagesTests
    {
        const int Port = 18046;

        static void Run(string[] args) => Assembly.Load("GARVOVANMessages").EntryPoint.Invoke(null, new object[] { args });

        [Fact]
        public void UploadedFileIsRetrievedOnceIntoTheFolderAndTheResultXml()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "garvovan-" + Path.GetRandomFileName())).FullName;
            string upload = Path.Combine(dir, "note.txt"), folder = Path.Combine(dir, "msgs"), xml = Path.Combine(dir, "all.xml");
            File.WriteAllText(upload, "Hello practice");
            string[] common = { "/client=C6", "/auth=secret", "/URL=http://127.0.0.1:" + Port + "/MessageUpdates.asmx", "/noflash" };
            string[] retrieve = common.Concat(new[] { "/folder=" + folder, "/logfile=" + xml }).ToArray();

            Process standIn = Process.Start(new ProcessStartInfo("mono", "SoapStandIn.exe " + Port + " 60")
            {
                WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory,
                UseShellExecute = false,
                RedirectStandardOutput = true,
            });
            try
            {
                standIn.StandardOutput.ReadLine(); // the "listening" line
                Run(common.Concat(new[] { "/upload=" + upload, "/ID=M-6" }).ToArray());
                Run(retrieve);
                Run(retrieve);
            }
            finally
            {
                standIn.Kill();
            }

            string file = Assert.Single(Directory.GetFiles(folder));
            Assert.Equal("Hello practice", File.ReadAllText(file));
            XElement message = Assert.Single(XDocument.Load(xml).Root.Elements("Message"));
            Assert.Equal("M-6", (string)message.Element("ID"));
            Assert.Equal(Path.GetFileName(file), (string)message.Element("File"));
            Assert.Equal("txt", (string)message.Element("MessageType"));
        }
    }
}
