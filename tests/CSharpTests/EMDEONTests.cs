// Tests of 004 EMDEON: each job runs the program's Main against the SOAP stand-in.
using System.IO;
using System.Linq;
using Xunit;

namespace CSharpTests
{
    [Collection("SoapStandIn")]
    public class EMDEONTests
    {
        /// <summary>
        /// A complete 270 eligibility inquiry for payer BVHP1; it is internal because
        /// NeicItsClientTests sends the same text.
        /// </summary>
        internal const string Inquiry270 = "ISA*00*          *00*          *ZZ*PRACTICE       *ZZ*BVHP1          *161101*1200*^*00501*000000001*0*T*:~" +
            "GS*HS*PRACTICE*BVHP1*20161101*1200*1*X*005010X279A1~ST*270*0001*005010X279A1~BHT*0022*13*10001234*20161101*1200~" +
            "HL*1**20*1~NM1*PR*2*BLUE VALLEY HEALTH PLAN*****PI*BVHP1~HL*2*1*21*1~NM1*1P*2*GOOD HEALTH CLINIC*****XX*1234567893~" +
            "HL*3*2*22*0~NM1*IL*1*DOE*JANE****MI*123456789~DMG*D8*19700101~EQ*30~SE*11*0001~GE*1*1~IEA*1*000000001~";

        /// <summary>
        /// A fresh temp folder per test instance keeps the log and X12 files of one test apart from
        /// another's.
        /// </summary>
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "emdeon-" + Path.GetRandomFileName())).FullName;

        /// <summary>
        /// Empty arguments are dropped, so an InlineData of "" means the option is left out; every
        /// run adds the user and a log path, and the log's text is returned.
        /// </summary>
        string Run(params string[] args)
        {
            string log = Path.Combine(dir, "run.log");
            SoapStandInFixture.RunMain("EMDEON", args.Where(a => a != "").Concat(new[] { "/user:practice", "/log:" + log }).ToArray());
            return File.ReadAllText(log);
        }

        [Theory]
        [InlineData("secret", "STATUSCODE=0")]
        [InlineData("wrong", "STATUSCODE=-1\r\nERROR:[-1] Unauthorized")]
        public void AutPingsWithTheCredentials(string password, string expected)
        {
            // The expected text is written with "\r\n" and turned into the platform's newline so
            // it matches the log on any system.
            Assert.Contains(expected.Replace("\r\n", System.Environment.NewLine), Run("/msg:AUT", "/pass:" + password));
        }

        /// <summary>
        /// BVHP1 is answered with or without /test, while the unknown payer NOPE must fail.
        /// </summary>
        [Theory]
        [InlineData("/test", "BVHP1", true)]
        [InlineData("", "BVHP1", true)]
        [InlineData("", "NOPE", false)]
        public void X12SendsThe270AndWritesThe271(string testOrProd, string payer, bool answered)
        {
            string input = Path.Combine(dir, "in.x12"), output = Path.Combine(dir, "out.x12");
            File.WriteAllText(input, Inquiry270);
            string log = Run("/msg:X12", "/pass:secret", testOrProd, "/pid:" + payer, "/in:" + input, "/out:" + output);
            if (answered)
            {
                Assert.Contains("STATUSCODE=0", log);
                // The 271 reply must be written to the output file.
                Assert.Contains("ST*271*0001*005010X279A1~BHT*0022*11*", File.ReadAllText(output));
                Assert.Contains("EB*1**30~SE*11*0001~", File.ReadAllText(output));
            }
            else
            {
                // A refused payer is only logged, and no output file is created.
                Assert.Contains("ERROR:[-1]: Unknown payer id 'NOPE'", log);
                Assert.False(File.Exists(output));
            }
        }

        [Fact]
        public void ListPayorsWritesTheTableAndTheXml()
        {
            string output = Path.Combine(dir, "payers.txt");
            Run("/msg:LISTPAYORS", "/pass:secret", "/out:" + output);
            // The table row has the quoted payer name, then id, type and date, separated by tabs.
            Assert.Contains("\"Northwind Medicaid\"\tNWMCD\tMedicaid\t2016-05-12", File.ReadAllText(output));
            // The XML copy is written beside the table, at the same path with ".xml" added.
            Assert.Contains("<payer-id>NWMCD</payer-id>", File.ReadAllText(output + ".xml"));
        }
    }
}
