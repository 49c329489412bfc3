// Stand-in for the payment gateway's CreditCard web service (001 sends sales, voids and credits to it): approves a
// sale whose card number passes the Luhn check and whose expiry (MMYY) has not passed, and keeps each approved sale
// in memory so that a void or a credit can act on it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace SoapStandIn
{
    public class CreditCardService : ISoapService
    {
        static readonly XNamespace Ns = "http://webservices.primerchants.com/CreditCard.asmx";

        class Sale
        {
            public string MerchantId, AuthCode, RefId;
            public decimal Remaining;
            public bool Voided, Credited;
        }

        static readonly Dictionary<int, Sale> Sales = new Dictionary<int, Sale>();
        static readonly Random Codes = new Random();
        static int lastId = 100000;

        public string Path => "/CreditCard.asmx";

        public XElement Invoke(string operation, XElement request, XElement header)
        {
            Func<string, string> arg = name => Arg(request, name);
            XElement[] result;
            switch (operation)
            {
                case "CreditCardSale":
                    result = Approve(arg("MerchantID"), arg("RegKey"), Amount(arg("Amount")), arg("CardNumber"),
                        arg("CardExpirationDate"), arg("RefID"));
                    break;
                case "VoidCreditCardSale":
                    result = Void(arg("MerchantID"), arg("TransID"));
                    break;
                case "CreditCardCredit":
                    result = Credit(arg("MerchantID"), Amount(arg("Amount")), arg("TransID"), arg("RefID"));
                    break;
                default:
                    throw new InvalidOperationException("Unknown operation " + operation);
            }
            return Response(Ns, operation, result);
        }

        internal static string Arg(XElement request, string name)
        {
            return (string)request.Element(request.Name.Namespace + name) ?? "";
        }

        internal static decimal Amount(string text)
        {
            decimal amount;
            return decimal.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, out amount) ? amount : 0;
        }

        internal static XElement Response(XNamespace ns, string operation, IEnumerable<XElement> result)
        {
            return new XElement(ns + (operation + "Response"),
                new XElement(ns + (operation + "Result"), result.Select(e => new XElement(ns + e.Name.LocalName, e.Value))));
        }

        /// <summary>The fields of a sale's status, in the order of the client's types; status is a StatusCode name.</summary>
        internal static XElement[] DebitStatus(string authCode, string message, string status, string refId, int transId)
        {
            string now = XmlConvert.ToString(DateTime.Now, XmlDateTimeSerializationMode.RoundtripKind);
            return new[]
            {
                new XElement("AuthCode", authCode), new XElement("AVSCode", authCode.Length > 0 ? "Y" : ""),
                new XElement("CVV2Code", ""), new XElement("Message", message), new XElement("Status", status),
                new XElement("PostedDate", now), new XElement("SettledDate", now), new XElement("RefID", refId),
                new XElement("TransID", transId)
            };
        }

        /// <summary>A sale, approved or declined by the card number, expiry and amount.</summary>
        internal static XElement[] Approve(string merchantId, string regKey, decimal amount, string cardNumber, string expiry, string refId)
        {
            string reason = merchantId.Length == 0 || regKey.Length == 0 ? "Merchant credentials are required"
                : amount <= 0 ? "Invalid amount"
                : !Luhn(cardNumber) ? "Invalid card number"
                : Expired(expiry) ? "Card expired" : null;
            if (reason != null)
            {
                return DebitStatus("", reason, "Declined", refId, 0);
            }
            lock (Sales)
            {
                var sale = new Sale
                {
                    MerchantId = merchantId, RefId = refId, Remaining = amount,
                    AuthCode = Codes.Next(100000, 999999).ToString(CultureInfo.InvariantCulture)
                };
                Sales.Add(++lastId, sale);
                return DebitStatus(sale.AuthCode, "Approved", "Authorized", refId, lastId);
            }
        }

        static Sale Find(string merchantId, string transId, out int id)
        {
            Sale sale;
            return int.TryParse(transId, out id) && Sales.TryGetValue(id, out sale) && sale.MerchantId == merchantId && !sale.Voided
                ? sale : null;
        }

        static XElement[] Void(string merchantId, string transId)
        {
            lock (Sales)
            {
                int id;
                Sale sale = Find(merchantId, transId, out id);
                if (sale == null || sale.Credited)
                {
                    return DebitStatus("", sale == null ? "Transaction not found" : "Transaction has credits", "Declined", "", id);
                }
                sale.Voided = true;
                return DebitStatus(sale.AuthCode, "Voided", "Voided", sale.RefId, id);
            }
        }

        static XElement[] Credit(string merchantId, decimal amount, string transId, string refId)
        {
            lock (Sales)
            {
                int id;
                Sale sale = Find(merchantId, transId, out id);
                string reason = sale == null ? "Transaction not found"
                    : amount <= 0 || amount > sale.Remaining ? "Invalid credit amount" : null;
                int creditId = 0;
                if (reason == null)
                {
                    sale.Remaining -= amount;
                    sale.Credited = true;
                    creditId = ++lastId;
                }
                string now = XmlConvert.ToString(DateTime.Now, XmlDateTimeSerializationMode.RoundtripKind);
                return new[]
                {
                    new XElement("CreditID", creditId), new XElement("TransID", id),
                    new XElement("Message", reason ?? "Approved"), new XElement("Status", reason == null ? "Authorized" : "Declined"),
                    new XElement("PostedDate", now), new XElement("SettledDate", now), new XElement("RefID", refId)
                };
            }
        }

        static bool Luhn(string number)
        {
            if (number.Length < 13 || !number.All(char.IsDigit))
            {
                return false;
            }
            int sum = 0;
            for (int i = 0; i < number.Length; i++)
            {
                int digit = number[number.Length - 1 - i] - '0';
                if (i % 2 == 1)
                {
                    digit = digit * 2 > 9 ? digit * 2 - 9 : digit * 2;
                }
                sum += digit;
            }
            return sum % 10 == 0;
        }

        static bool Expired(string mmyy)
        {
            int month, year;
            if (mmyy.Length != 4 || !int.TryParse(mmyy.Substring(0, 2), out month) || !int.TryParse(mmyy.Substring(2), out year)
                || month < 1 || month > 12)
            {
                return true;
            }
            return new DateTime(2000 + year, month, 1).AddMonths(1) <= DateTime.Today;
        }
    }
}
