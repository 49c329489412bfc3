// Tests of 006 GARVOVANMessages: its Main (DoWork) against the MessageUpdates service of the SOAP stand-in.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using Xunit;

namespace CSharpTests
{
    [Collection("SoapStandIn")]
    public class GARVOVANMessagesTests
    {
        /// <summary>
        /// Calls the GARVOVANMessages assembly's entry point by reflection, with args as its single
        /// string array.
        /// </summary>
        static void Run(string[] args) => Assembly.Load("GARVOVANMessages").EntryPoint.Invoke(null, new object[] { args });

        [Fact]
        public void UploadedFileIsRetrievedOnceIntoTheFolderAndTheResultXml()
        {
            // The file name holds an ampersand and a space, so its path must come back unchanged
            // through the result XML.
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "garvovan-" + Path.GetRandomFileName())).FullName;
            string upload = Path.Combine(dir, "R&D note.txt"), folder = Path.Combine(dir, "msgs"), xml = Path.Combine(dir, "all.xml");
            File.WriteAllText(upload, "Hello practice");
            string[] common = { "/client=C6", "/auth=secret", "/URL=http://127.0.0.1:" + SoapStandInFixture.Port + "/MessageUpdates.asmx", "/noflash" };
            string[] retrieve = common.Concat(new[] { "/folder=" + folder, "/logfile=" + xml }).ToArray();
            // One upload under ID M-6, then two retrievals with the same arguments; the asserts
            // below require that the second retrieval adds nothing.
            Run(common.Concat(new[] { "/upload=" + upload, "/ID=M-6" }).ToArray());
            Run(retrieve);
            Run(retrieve);

            // Exactly one file in the folder and one Message element mean the message was fetched
            // only once.
            string file = Assert.Single(Directory.GetFiles(folder));
            Assert.Equal("Hello practice", File.ReadAllText(file));
            XElement message = Assert.Single(XDocument.Load(xml).Root.Elements("Message"));
            Assert.Equal("M-6", (string)message.Element("ID"));
            // Comments carries the full path the file was uploaded from.
            Assert.Equal(upload, (string)message.Element("Comments"));
            Assert.Equal(Path.GetFileName(file), (string)message.Element("File"));
            // MessageType is the uploaded file's extension without its dot.
            Assert.Equal("txt", (string)message.Element("MessageType"));
        }

        // "Download by ID" saves the message to a temp file and opens documents only. Opening fails under Mono (no
        // file associations), so a document shows that error; another type is saved and shown as not opened.
        [Theory]
        [InlineData("letter.txt", "Error")]
        [InlineData("setup.bat", "Not opened")]
        public void DownloadByIdOpensDocumentsOnly(string name, string box)
        {
            string upload = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "garvovan-" + Path.GetRandomFileName())).FullName, name);
            File.WriteAllText(upload, "echo Hello practice");
            string url = "/URL=http://127.0.0.1:" + SoapStandInFixture.Port + "/MessageUpdates.asmx";
            // The file is uploaded under its own name as ID, so the download below finds it by
            // that name.
            Run(new[] { "/client=C7", "/auth=secret", url, "/noflash", "/upload=" + upload, "/ID=" + name });

            var shown = new List<string>();
            using (var form = new global::GARVOVANMessages.GARVOVANMessages())
            using (var answer = new Timer { Interval = 200 })
            {
                // The form's text boxes are private fields, read by reflection and cast to the
                // type asked for.
                T Field<T>(string field) => (T)form.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Field<TextBox>("txtURL").Text = url.Substring("/URL=".Length);
                Field<TextBox>("txtAuth").Text = "secret";
                Field<TextBox>("txtClientCode").Text = "C7";
                Field<TextBox>("txtID").Text = name;
                // A Windows Forms Timer ticks on this thread only while a message loop runs, so it
                // can close the dialogs the click shows while they wait; forms of other threads
                // are skipped.
                answer.Tick += delegate
                {
                    foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f != form && !f.InvokeRequired).ToList())
                    {
                        shown.Add(dialog.Text);
                        dialog.Close();
                    }
                };
                answer.Start();
                // The click handler is private and runs synchronously here, returning once its
                // dialogs are closed.
                form.GetType().GetMethod("btnDownload_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
            }
            // Exactly one dialog must have appeared, with the title the case expects.
            Assert.Equal(new[] { box }, shown);
        }
    }
}
