using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Serialization;
using Quatezo.CreditCardProcess;

[assembly: InternalsVisibleTo("CSharpTests")]

namespace CreditCardPostingUI
{
    static class Program
    {
        /// <summary>
        /// Reads the CCTransArgs XML file named by the first argument and opens the window of its request.
        /// A request the file fails to give is shown and the program ends.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            if (args.Length == 0)
            {
                MessageBox.Show("Usage: CreditCardPostingUI.exe <CCTransArgs XML file>", "Credit Card");
                return;
            }
            try
            {
                CCTransArgs request = ReadArgs(args[0]);
                if (request.Request != CCTransArgs.RequestType.None)
                    Application.Run(new CreditCardPostingForm(request));
            }
            catch (Exception ex) when (ex is ArgumentException || ex is InvalidRecordException)
            {
                MessageBox.Show(ex.Message, "Credit Card", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        internal static CCTransArgs ReadArgs(string path)
        {
            using (StreamReader reader = new StreamReader(path))
            {
                CCTransArgs request = (CCTransArgs)new XmlSerializer(typeof(CCTransArgs)).Deserialize(reader);
                request.Validate();
                if (request.Request == CCTransArgs.RequestType.Void)
                    request.TransationType = CreditCardTransType.CreditCardVoid;
                else if (request.Request == CCTransArgs.RequestType.Refund)
                    request.TransationType = CreditCardTransType.CreditCardCredit;
                return request;
            }
        }

        /// <summary>
        /// The business object of the request: its connections, the merchant and the request's values.
        /// </summary>
        internal static CreditCardPostingBL CreateBusinessObject(CCTransArgs request)
        {
            CreditCardPostingBL bl = request.CreateBusinessObject(Properties.Settings.Default);
            bl.GatewayInfo = request.GatewayInfo;
            bl.TypeOfTransaction = request.TransationType;
            bl.Account = request.Account;
            bl.Amount = request.Amount;
            bl.CardHolderName = request.PersonName;
            bl.Address = request.Address;
            bl.ZipCode = request.ZipCode;
            return bl;
        }
    }
}
