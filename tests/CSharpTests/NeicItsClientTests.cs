// Tests of 005 NeicItsClient: each job runs the program's Main against the SOAP stand-in's ITS service.
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace CSharpTests
{
    [Collection("SoapStandIn")]
    public class NeicItsClientTests
    {
        /// <summary>
        /// A fresh temp folder per test instance keeps each test's log and files apart.
        /// </summary>
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "neicits-" + Path.GetRandomFileName())).FullName;

        /// <summary>
        /// Empty arguments are dropped, so "" means the option is absent; every run adds the user
        /// and a log path.
        /// </summary>
        string Run(params string[] args)
        {
            string log = Path.Combine(dir, "run.log");
            SoapStandInFixture.RunMain("NeicItsClient", args.Where(a => a != "").Concat(new[] { "/user:practice", "/log:" + log }).ToArray());
            // Platform newlines are turned into "\n" so the expected texts can use "\n" on any
            // system.
            return File.ReadAllText(log).Replace(Environment.NewLine, "\n");
        }

        [Theory]
        [InlineData("/test", "secret", "STATUSCODE=0\nSuccess:User practice authenticated")]
        [InlineData("", "wrong", "STATUSCODE=1\nSTATUSRESPONSE=Invalid user name or password")]
        public void AutAuthenticates(string testOrProd, string password, string expected)
        {
            // The right password, with /test, is accepted, while a wrong one without /test gets
            // status 1 and the service's message.
            Assert.Contains(expected, Run("/msg:AUT", testOrProd, "/pass:" + password));
        }

        [Fact]
        public void X12SendsThe270AndDecodesThe271()
        {
            string input = Path.Combine(dir, "in.x12"), output = Path.Combine(dir, "out.x12");
            // The same 270 inquiry EMDEONTests sends, here through the ITS service.
            File.WriteAllText(input, EMDEONTests.Inquiry270);
            Assert.Contains("STATUSCODE=0", Run("/msg:X12", "/test", "/pass:secret", "/in:" + input, "/out:" + output));
            Assert.Contains("ST*271*0001*005010X279A1~BHT*0022*11*", File.ReadAllText(output));
        }

        [Theory]
        [InlineData("MCD")]
        [InlineData("ELR")]
        public void PutIsFetchedByItsGet(string code)
        {
            string input = Path.Combine(dir, "upload.x12"), output = Path.Combine(dir, "fetched.x12");
            File.WriteAllText(input, "ISA*00*" + code + "~");
            // The upload's own reply file is not checked; only the later GET matters.
            Assert.Contains("STATUSCODE=0", Run("/msg:" + code, "/pass:secret", "/in:" + input, "/out:" + Path.Combine(dir, "reply")));
            // The GET command is the upload's code with "GET" in front, and the log must name the
            // file written.
            Assert.Contains("Report downloaded as " + output, Run("/msg:GET" + code, "/pass:secret", "/out:" + output));
            // The fetched file must equal what was uploaded, byte for byte as text.
            Assert.Equal("ISA*00*" + code + "~", File.ReadAllText(output));
        }

        [Fact]
        public void GetWithNothingStoredLogsTheFailure()
        {
            string output = Path.Combine(dir, "era.835");
            // Nothing was uploaded in this test's run, so the ERA request finds no file.
            string log = Run("/msg:ERA", "/pass:secret", "/out:" + output);
            Assert.Contains("STATUSCODE=2\n", log);
            Assert.Contains("FAILURE \r\n Error Code: =2 \r\n\r\nNo ERA file available", log);
            // A failed fetch writes no output file.
            Assert.False(File.Exists(output));
        }

        [Fact]
        public void UnknownMessageTypeIsReported()
        {
            // An unrecognised /msg value is reported in the log.
            Assert.Contains("INCORRECT PARAMETER MESSAGETYPE PASSED", Run("/msg:BOGUS", "/pass:secret"));
        }
    }
}
