// Tests of 006 GARVOVANMessages: its Main (DoWork) against the MessageUpdates service of the SOAP stand-in.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Xunit;

namespace CSharpTests
{
    [Collection("SoapStandIn")]
    public class GARVOVANMessagesTests
    {
        static void Run(string[] args) => Assembly.Load("GARVOVANMessages").EntryPoint.Invoke(null, new object[] { args });

        [Fact]
        public void UploadedFileIsRetrievedOnceIntoTheFolderAndTheResultXml()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "garvovan-" + Path.GetRandomFileName())).FullName;
            string upload = Path.Combine(dir, "note.txt"), folder = Path.Combine(dir, "msgs"), xml = Path.Combine(dir, "all.xml");
            File.WriteAllText(upload, "Hello practice");
            string[] common = { "/client=C6", "/auth=secret", "/URL=http://127.0.0.1:" + SoapStandInFixture.Port + "/MessageUpdates.asmx", "/noflash" };
            string[] retrieve = common.Concat(new[] { "/folder=" + folder, "/logfile=" + xml }).ToArray();
            Run(common.Concat(new[] { "/upload=" + upload, "/ID=M-6" }).ToArray());
            Run(retrieve);
            Run(retrieve);

            string file = Assert.Single(Directory.GetFiles(folder));
            Assert.Equal("Hello practice", File.ReadAllText(file));
            XElement message = Assert.Single(XDocument.Load(xml).Root.Elements("Message"));
            Assert.Equal("M-6", (string)message.Element("ID"));
            Assert.Equal(Path.GetFileName(file), (string)message.Element("File"));
            Assert.Equal("txt", (string)message.Element("MessageType"));
        }
    }
}
