// Stand-in for the payment gateway's Recurring web service (001's cards on file): keeps card profiles in memory by
// merchant and RefID, answers them with the card number masked, and runs a sale on a profile's card through the
// CreditCard stand-in's rules, so that it can be voided or credited there.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SoapStandIn
{
    public class RecurringService : ISoapService
    {
        static readonly XNamespace Ns = "http://webservices.primerchants.com/Recurring.asmx";

        class Profile
        {
            public string MerchantId, CardNumber, Expiry, Name, Address, Zip, RefId, ProfileType, Status;
        }

        static readonly Dictionary<int, Profile> Profiles = new Dictionary<int, Profile>();
        static int lastId;

        public string Path => "/Recurring.asmx";

        public XElement Invoke(string operation, XElement request, XElement header)
        {
            Func<string, string> arg = name => CreditCardService.Arg(request, name);
            lock (Profiles)
            {
                Profile profile;
                int id;
                switch (operation)
                {
                    case "AddAutoOrManualRecurring":
                        return Add(operation, arg);
                    case "EditAutoOrManualRecurring":
                        profile = Find(arg("MerchantID"), arg("RecurringID"), out id);
                        if (profile != null)
                        {
                            Edit(profile, arg);
                        }
                        return Result(operation, profile == null ? 0 : id, profile == null ? "Profile not found" : "Profile updated");
                    case "GetRecurringIDByRefID":
                        id = Profiles.Where(p => p.Value.MerchantId == arg("MerchantID") && p.Value.RefId == arg("RefID"))
                            .Select(p => p.Key).FirstOrDefault();
                        return CreditCardService.Response(Ns, operation, new[] { new XElement("RecurringID", id) });
                    case "GetRecurringProfileInfo":
                        profile = Find(arg("MerchantID"), arg("RecurringID"), out id) ?? new Profile();
                        return CreditCardService.Response(Ns, operation, new[]
                        {
                            new XElement("AccountNumber", Mask(profile.CardNumber)), new XElement("NameOnAccount", profile.Name),
                            new XElement("ExpirationDate", profile.Expiry), new XElement("ZipCode", profile.Zip),
                            new XElement("BillingAddress", profile.Address), new XElement("RefID", profile.RefId),
                            new XElement("ProfileType", profile.ProfileType), new XElement("Status", profile.Status)
                        });
                    case "ProcessCreditCardManualRecurring":
                        profile = Find(arg("MerchantID"), arg("RecurringID"), out id);
                        XElement[] status = profile == null || profile.Status != "Y"
                            ? CreditCardService.DebitStatus("", profile == null ? "Profile not found" : "Profile is inactive", "Declined", "", 0)
                            : CreditCardService.Approve(profile.MerchantId, arg("RegKey"), CreditCardService.Amount(arg("Amount")),
                                profile.CardNumber, profile.Expiry, arg("RefID"));
                        return CreditCardService.Response(Ns, operation, status.Where(e => e.Name.LocalName != "RefID"));
                    default:
                        throw new InvalidOperationException("Unknown operation " + operation);
                }
            }
        }

        XElement Add(string operation, Func<string, string> arg)
        {
            if (Profiles.Values.Any(p => p.MerchantId == arg("MerchantID") && p.RefId == arg("RefID")))
            {
                return Result(operation, 0, "A profile with this RefID exists");
            }
            if (arg("CardNumber").Length < 13 || arg("RefID").Length == 0)
            {
                return Result(operation, 0, "Card number and RefID are required");
            }
            var profile = new Profile { MerchantId = arg("MerchantID"), Status = "Y" };
            Edit(profile, arg);
            Profiles.Add(++lastId, profile);
            return Result(operation, lastId, "Profile added");
        }

        /// <summary>Takes each field the request gives; an empty one keeps the profile's value.</summary>
        static void Edit(Profile profile, Func<string, string> arg)
        {
            Func<string, string, string> take = (name, current) => arg(name).Length > 0 ? arg(name) : current;
            profile.CardNumber = take("CardNumber", profile.CardNumber);
            profile.Expiry = take("CardExpirationDate", profile.Expiry);
            profile.Name = take("NameOnAccount", profile.Name);
            profile.Address = take("BillingAddress", profile.Address);
            profile.Zip = take("BillingZipCode", profile.Zip);
            profile.RefId = take("RefID", profile.RefId);
            profile.ProfileType = take("ProfileType", profile.ProfileType);
            profile.Status = take("Status", profile.Status);
        }

        static Profile Find(string merchantId, string recurringId, out int id)
        {
            Profile profile;
            return int.TryParse(recurringId, out id) && Profiles.TryGetValue(id, out profile) && profile.MerchantId == merchantId
                ? profile : null;
        }

        static XElement Result(string operation, int id, string notes)
        {
            return CreditCardService.Response(Ns, operation, new[] { new XElement("RecurringID", id), new XElement("Notes", notes) });
        }

        static string Mask(string number)
        {
            return string.IsNullOrEmpty(number) ? "" : new string('*', number.Length - 4) + number.Substring(number.Length - 4);
        }
    }
}
