/*
 * Holds one credit card transaction and drives it through a SOAP payment gateway as a sale, a void
 * or a refund, either with the card data carried by the object or with a card profile stored at
 * the gateway. ProcessTransaction dispatches on the inherited TypeOfTransaction to ProcessSale,
 * ProcessVoid or ProcessRefund. Each of these first calls ValidateRecord, then calls the gateway
 * and stores the response in one of three status objects that the result properties read back. The
 * CardOnFile methods look up, create, edit or deactivate a gateway profile keyed by a reference id
 * built from the account number. GatewayInfo must be set before any gateway call, and TransMode
 * chooses whether calls go to the certification endpoint.
 */
using System;
using System.Data;
using System.Text;
using System.Diagnostics;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

using System.IO;
using System.Net;

using System.IO.IsolatedStorage;

using Quatezo.DataProvider;

using Quatezo.CreditCardProcess.com.primerchants.CreditCardService;
using Quatezo.CreditCardProcess.com.primerchants.Recurring;

using StatusCode = Quatezo.CreditCardProcess.com.primerchants.CreditCardService.StatusCode;
using StatusRec = Quatezo.CreditCardProcess.com.primerchants.Recurring.StatusCode;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Marked serializable for binary formatting, while LogInIsolatedStorage uses XmlSerializer,
    /// which writes public read/write properties and skips those marked XmlIgnore; both mechanisms
    /// therefore decide what a saved error record contains.
    /// </summary>
    [Serializable]
    public class CreditTransactionInfo : CreditCardInfo
    {
        /// <summary>
        /// Raised synchronously inside ProcessSale, once per sale whose gateway status is
        /// Authorized or Settled, before ProcessSale returns; handlers receive this instance as
        /// sender and run while the gateway call's using block is still open.
        /// </summary>
        public event EventHandler<EventArgs> OnCardAuthorized;
        ///<summary>
        ///Results from the payment gateway
        ///</summary>
        private BankCardDebitStatus _saleStatus = new BankCardDebitStatus();
        /// <summary>
        /// Response of a card-on-file sale; the result properties below read this object instead of
        /// _saleStatus whenever UseCardOnFile is true, so both objects start non-null and callers
        /// can read results before any call.
        /// </summary>
        private CCSaleDebitResponse _saleStatusRec = new CCSaleDebitResponse();
        /// <summary>
        /// Holds the mode set through TransMode, but the gateway calls test _testMode, which the
        /// TransMode setter keeps in step.
        /// </summary>
        private ProcessMode _transMode = ProcessMode.Production;

        ///<summary>
        ///Results from the payment gateway for a credit
        ///</summary>
        private BankCardCreditStatus _creditStatus = new BankCardCreditStatus();

        /// <summary>
        /// Sent to the gateway as the transaction account and, for card-on-file work, used as the
        /// base of the profile reference id; ValidateRecord rejects null, empty or "0".
        /// </summary>
        private string _account;        //accout number

        /// <summary>
        /// Setting Amount through its property also overwrites _effectAmount, so any effective
        /// amount must be assigned after the amount.
        /// </summary>
        private decimal _amount;        //Dollar amount of the sale

        CardPostMethod _postMethod;

        /// <summary>
        /// Excluded from binary serialization and, through XmlIgnore on GatewayInfo, from the XML
        /// error snapshot, so a deserialized record has no gateway data and fails ValidateRecord
        /// until GatewayInfo is set again.
        /// </summary>
        [NonSerialized] //don't need to serialize the merchant info for saving errors
        PaymentGatewayInfo _payGateway;

        /// <summary>
        /// Zero means no database row has been recorded for this transaction; IsNew keys off this
        /// value.
        /// </summary>
        private int _dbInternalId;      //internal transaction Id from database posting method
        private string _errorMessage;   //error message due to exception
        private Exception _errorMsgObj; //error object due to exception

        //Async update specific operations
        string _postErrorMsg;
        Exception _postErrorMsgObj;

        private int _entity;            //patient's entitiy for this transaction
        /// <summary>
        /// Starts equal to the amount each time Amount is set and can then be changed on its own,
        /// for example after a partial refund.
        /// </summary>
        private decimal _effectAmount;     //effective amount after the transaction
        private decimal _refundAmount;  //refund amount

        //specific setting for the payment gateway test mode
        private ProcessMode _testMode = ProcessMode.Production;

        /// <summary>
        /// Leaves GatewayInfo null, so ValidateRecord, and with it every Process method, throws
        /// until a gateway is assigned.
        /// </summary>
        public CreditTransactionInfo()
            : base()
        {
            Initialize();
        }

        /// <summary>
        /// The gateway object is stored by reference, so later changes to it are seen by this
        /// transaction.
        /// </summary>
        public CreditTransactionInfo(PaymentGatewayInfo src)
            : base()
        {
            _payGateway = src;
            Initialize();
        }

        //Set internal default values
        void Initialize()
        {
            // Defaults shared by both constructors: automatic posting and entity 1, which callers
            // may overwrite afterwards.
            PostingMethod = CardPostMethod.Automatic;
            Entity = 1;
        }

        public int Entity
        {
            get { return _entity; }
            set { _entity = value; }
        }

        /// <summary>
        /// Indicates whether the credit card transaction record has been successfully saved
        /// </summary>
        public bool IsNew()
        {
            // Returns true once a nonzero database id has been assigned and false while
            // DBInternalId is still 0.
            return (DBInternalId != 0);
        }

        #region Payment gateway results
        public string ProcessMessage
        {
            get
            {
                // The card-on-file flag picks which response object supplies the message, so after
                // a sale the text comes from the same call that set the status.
                if (this.UseCardOnFile)
                    return this._saleStatusRec.Message;
                else
                    return this._saleStatus.Message;
            }
        }
        /// <summary>
        /// Reads only the direct-card response; for card-on-file sales ProcessedStatusRec holds the
        /// status instead, and DisplayProcessStatus picks between them.
        /// </summary>
        public StatusCode ProcessedStatus
        {
            get { return this._saleStatus.Status; }
        }
        public Quatezo.CreditCardProcess.com.primerchants.Recurring.StatusCode ProcessedStatusRec
        {
            get { return this._saleStatusRec.Status; }
        }

        /// <summary>
        /// The setter also copies the value into _testMode, which each gateway call checks to
        /// decide whether to redirect its client to the certification endpoint.
        /// </summary>
        public ProcessMode TransMode
        {
            get { return _transMode; }
            set
            {
                _transMode = value;
                SetTransModeValue(value);
            }
        }


        /// <summary>
        /// Excluded from the XML snapshot, so a record restored from isolated storage has id 0 and
        /// IsNew returns false for it.
        /// </summary>
        [XmlIgnore]
        public int DBInternalId
        {
            get { return _dbInternalId; }
            set { _dbInternalId = value; }
        }

        /// <summary>
        /// Replaced wholesale by ProcessSale with the card-on-file response; assigning null here
        /// would make the result properties that read it throw.
        /// </summary>
        public CCSaleDebitResponse CardTransactionStatusRec
        {
            get { return this._saleStatusRec; }
            set { this._saleStatusRec = value; }
        }

        /// <summary>
        /// get/Set the result from the payment gateway
        /// </summary>
        public BankCardDebitStatus CardTransactionStatus
        {
            get { return this._saleStatus; }
            set { this._saleStatus = value; }
        }
        public BankCardCreditStatus CreditTransactionStatus
        {
            get { return this._creditStatus; }
            set { this._creditStatus = value; }
        }
        /// <summary>
        /// Returns an empty string rather than throwing when no gateway has been assigned, as do
        /// the other merchant properties below.
        /// </summary>
        public string MerchantId
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantId;
            }
        }
        /// <summary>
        /// Reads and writes the same field that is marked NonSerialized, so it is dropped by both
        /// kinds of serialization.
        /// </summary>
        [XmlIgnore]
        public PaymentGatewayInfo GatewayInfo
        {
            get { return _payGateway; }
            set { _payGateway = value; }
        }
        /// <summary>
        /// Reads from the response that matches UseCardOnFile; ProcessVoid and ProcessRefund send
        /// this value to the gateway, and ValidateRecord rejects 0 for anything other than a sale.
        /// </summary>
        public int TransactionId
        {
            get
            {
                if (this.UseCardOnFile)
                {
                    return _saleStatusRec.TransID;
                }
                else
                    return this._saleStatus.TransID;
            }
            set
            {
                // Written into both responses so the id is found whichever way UseCardOnFile is
                // set when it is read, for example when a stored transaction id is reloaded before
                // a void.
                this._saleStatus.TransID = value;
                this._saleStatusRec.TransID = value;
            }
        }

        #endregion

        #region Sale info.
        public string Account
        {
            get { return _account; }
            set { _account = value; }
        }
        /// <summary>
        /// Setting 50 makes both Amount and EffectiveAmount 50; a later EffectiveAmount = 30
        /// changes only the effective value.
        /// </summary>
        public decimal Amount
        {
            get { return this._amount; }
            set
            {
                this._amount = value;
                EffectiveAmount = value;
            }
        }
        public decimal EffectiveAmount
        {
            get { return _effectAmount; }
            set { _effectAmount = value; }
        }
        public decimal RefundAmount
        {
            get { return this._refundAmount; }
            set { this._refundAmount = value; }
        }
        /// <summary>
        /// Returns the posted date from the response that matches UseCardOnFile; after a refund,
        /// the non-card-on-file branch reads the credit's date copied in by
        /// SwapStatusCreditToDebit.
        /// </summary>
        public DateTime DateOfPost
        {
            get
            {
                if (this.UseCardOnFile)
                {
                    return this._saleStatusRec.PostedDate;
                }
                else
                    return this._saleStatus.PostedDate;
            }
        }
        public DateTime DateOfSettle
        {
            get
            {
                if (this.UseCardOnFile)
                {
                    return this._saleStatusRec.SettledDate;
                }
                else
                {
                    return this._saleStatus.SettledDate;
                }
            }
        }
        /// <summary>
        /// For direct-card transactions this is the debit response's code, which after a refund
        /// holds the credit id as text.
        /// </summary>
        public string AuthCode
        {
            get
            {
                if (this.UseCardOnFile)
                {
                    return this._saleStatusRec.AuthCode;
                }
                else
                {
                    return this._saleStatus.AuthCode;
                }
            }
        }
        #endregion

        public CardPostMethod PostingMethod
        {
            get { return _postMethod; }
            set { _postMethod = value; }
        }
        public string ErrorMessage
        {
            get { return _errorMessage; }
            set { _errorMessage = value; }
        }
        /// <summary>
        /// Kept apart from ErrorMessage so that a failure while posting the record can be reported
        /// without overwriting the gateway error text.
        /// </summary>
        [XmlIgnore]
        public string PostingError
        {
            get { return _postErrorMsg; }
            set { _postErrorMsg = value; }
        }

        #region Display helpers

        /// <summary>
        /// The "C" format uses the current culture's currency symbol and decimal rules, so the same
        /// amount can display differently on differently configured machines.
        /// </summary>
        [XmlIgnore]
        public string DisplayAmount
        {
            get { return Amount.ToString("C"); }
        }
        [XmlIgnore]
        public string DisplayPostDate
        {
            get
            {
                // Blank for any post date before today's midnight; a sale posted yesterday
                // therefore shows nothing, while one posted today shows the full date and time.
                if (this.DateOfPost >= System.DateTime.Today)
                    return this.DateOfPost.ToString();
                else
                    return String.Empty;
            }
        }
        [XmlIgnore]
        public string DisplayProcessStatus
        {
            get
            {
                // Shows the enum name of whichever status matches the card-on-file flag, for
                // example "Authorized" or "Declined".
                if (this.UseCardOnFile)
                {
                    return this.ProcessedStatusRec.ToString();
                }
                else
                {
                    return this.ProcessedStatus.ToString();
                }
            }
        }
        /// <summary>
        /// Excluded from the XML snapshot because exceptions are not XML-serializable; only the
        /// ErrorMessage text survives in a saved record.
        /// </summary>
        [XmlIgnore]
        public Exception ErrorMsgObject
        {
            get { return _errorMsgObj; }
            set { _errorMsgObj = value; }
        }
        [XmlIgnore]
        public Exception PostErrorMsgObject
        {
            get { return _postErrorMsgObj; }
            set { _postErrorMsgObj = value; }
        }
        [XmlIgnore]
        public string MerchantName
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantName;
            }
        }
        [XmlIgnore]
        public string MerchantAdd1
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantAddress1;
            }
        }
        [XmlIgnore]
        public string MerchantAdd2
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantAddress2;
            }
        }
        [XmlIgnore]
        public string MerchantCity
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantCity;
            }
        }
        [XmlIgnore]
        public string MerchantState
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantState;
            }
        }
        [XmlIgnore]
        public string MerchantZip
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantZip;
            }
        }
        [XmlIgnore]
        public string MerchantPhone
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantPhone;
            }
        }
        [XmlIgnore]
        public string MerchantCityStateZip
        {
            get
            {
                // Joins the three parts as "City, ST 12345"; empty parts still leave the
                // separators, so a merchant with only a zip yields ", " followed by a space and
                // the zip.
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantCity + ", " + GatewayInfo.MerchantState + " " + GatewayInfo.MerchantZip;
            }
        }
        [XmlIgnore]
        public string MerchantCode
        {
            get
            {
                if (GatewayInfo == null)
                    return string.Empty;
                else
                    return GatewayInfo.MerchantCode;
            }
        }
        #endregion

        #region inner methods
        //Post internery: _creditStatus -> _saleStatus
        private void SwapStatusCreditToDebit()
        {
            // Copies the refund response into the debit response so that ProcessMessage, AuthCode,
            // DateOfPost and TransactionId, which read _saleStatus for direct-card transactions,
            // report the refund.
            if (_creditStatus != null && _saleStatus != null)
            {
                _saleStatus.Message = _creditStatus.Message;
                _saleStatus.PostedDate = _creditStatus.PostedDate;
                _saleStatus.Status = _creditStatus.Status;
                _saleStatus.RefID = _creditStatus.RefID;
                _saleStatus.SettledDate = _creditStatus.SettledDate;
                // The credit id is stored as text in the authorization code slot, so AuthCode
                // shows the credit id after a refund.
                _saleStatus.AuthCode = _creditStatus.CreditID.ToString();
                // Replaces the sale's transaction id with the credit's, so once a refund is
                // processed TransactionId returns the credit's id, for example 2002 instead of the
                // original sale's 1001.
                _saleStatus.TransID = _creditStatus.TransID;
            }
        }
        /// <summary>
        /// Sole writer of _testMode besides its initializer, which ties the endpoint choice to
        /// TransMode.
        /// </summary>
        private void SetTransModeValue(ProcessMode val)
        {
            _testMode = val;
        }
        #endregion

        #region inner tracing methods

        private void TraceBankCardDebitStatus()
        {
            if (_saleStatus != null)
            {
                Trace.WriteLine("****** DebitStatus ******");
                // One builder is reused for each line, and setting Length to 0 clears it before
                // the next AppendFormat, so each trace line holds only its own field.
                StringBuilder str = new StringBuilder();
                str.AppendFormat("Auth Code :{0}", _saleStatus.AuthCode);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("AVS Code  :{0}", _saleStatus.AVSCode);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("CVV2 Code :{0}", _saleStatus.CVV2Code);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Message   :{0}", _saleStatus.Message);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Status    :{0}", _saleStatus.Status);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Account   :{0}", _account);
                System.Diagnostics.Trace.WriteLine(str.ToString());
            }
        }
        /// <summary>
        /// Same trace as TraceBankCardDebitStatus but over the card-on-file response, which
        /// ProcessSale calls after its card-on-file branch.
        /// </summary>
        private void TraceBankCardDebitStatusRec()
        {
            if (_saleStatusRec != null)
            {
                Trace.WriteLine("****** DebitStatus Recurring ******");
                StringBuilder str = new StringBuilder();
                str.AppendFormat("Auth Code :{0}", _saleStatusRec.AuthCode);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("AVS Code  :{0}", _saleStatusRec.AVSCode);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("CVV2 Code :{0}", _saleStatusRec.CVV2Code);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Message   :{0}", _saleStatusRec.Message);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Status    :{0}", _saleStatusRec.Status);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Account   :{0}", _account);
                System.Diagnostics.Trace.WriteLine(str.ToString());
            }
        }

        /// <summary>
        /// Traces the credit id, transaction id and message of the refund response; ProcessRefund
        /// calls it after SwapStatusCreditToDebit has copied that response.
        /// </summary>
        private void TraceBankCardCreditStatus()
        {
            if (_saleStatus != null)
            {
                Trace.WriteLine("****** CreditStatus ******");
                StringBuilder str = new StringBuilder();

                str.AppendFormat("Credit Id :{0}", _creditStatus.CreditID);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Trans Id  :{0}", _creditStatus.TransID);
                System.Diagnostics.Trace.WriteLine(str.ToString());
                str.Length = 0;

                str.AppendFormat("Message   :{0}", _creditStatus.Message);
                System.Diagnostics.Trace.WriteLine(str.ToString());
            }
        }
        #endregion
        /// <summary>
        /// Validate the required information to processed the Credit Card transaction
        /// </summary>
        public override void ValidateRecord()
        {
            // Inherited card checks run first, so their exceptions take precedence over the
            // gateway and amount checks below.
            base.ValidateRecord();
            if (GatewayInfo == null)
            {
                throw new InvalidRecordException("Merchant information is required");
            }
            // Delegates merchant validation to the gateway object, which may throw its own
            // exception type.
            GatewayInfo.ValidateRecord();
            // A sale needs an account and a positive amount; every other type instead needs an
            // existing transaction id.
            if (TypeOfTransaction == CreditCardTransType.CreditCardSale)
            {
                // An account of "0" is treated like an empty one.
                if (String.IsNullOrEmpty(Account) || Account.CompareTo("0") == 0)
                {
                    throw new InvalidRecordException("Please enter the patient's account number which is required");
                }
                // The checks reject zero first and negatives second, so each case gets its own
                // message; for example 0 gives "Amount is required" and -5 gives "Amount cannot be
                // negative".
                if (Amount.CompareTo(0) == 0)
                {
                    throw new InvalidRecordException("Amount is required");
                }
                if (Amount < 0)
                {
                    throw new InvalidRecordException("Amount cannot be negative");
                }
            }
            else
            {
                // Voids and refunds refer to an earlier gateway transaction, so they need its id;
                // a void needs nothing else from this method.
                if (TransactionId == 0)
                {
                    throw new InvalidRecordException("Authorized transId cannot be zero");
                }
                if (TypeOfTransaction == CreditCardTransType.CreditCardCredit)
                {
                    if (RefundAmount.CompareTo(0) == 0)
                    {
                        throw new InvalidRecordException("Refund amount is required");
                    }
                    if (RefundAmount < 0)
                    {
                        throw new InvalidRecordException("Refund amount cannot be negative");
                    }

                    // A refund equal to the original amount passes; with Amount 50, RefundAmount
                    // 50 is accepted while 60 is rejected.
                    if (RefundAmount > Amount)
                    {
                        throw new InvalidRecordException("Refund amount cannot be more than the payment amount");
                    }
                    // Refunds also require the account because ProcessRefund passes it to the
                    // gateway.
                    if (String.IsNullOrEmpty(Account) || Account.CompareTo("0") == 0)
                    {
                        throw new InvalidRecordException("Invalid account number");
                    }
                }
            }
        }

        #region Card on File operations
        /// <summary>
        /// Get the card profile from the payment gateway based the account number
        /// </summary>
        /// <param name="Account">patient's account number which is used as the RefId for registering the card with the payment gateway</param>
        /// <returns></returns>
        public CardOnFileInfo CardOnFileGetProfile(string Account)
        {
            // Every failure path returns null with ErrorMessage and ErrorMsgObject set, while a
            // profile that does not exist returns null without touching them;
            // CardOnFileCreateOrEditProfile relies on that difference.
            try
            {
                Recurring prof = new Recurring();
                // Slashes become dashes and the NSP value is appended, so if NSP were "N" the
                // account "12/34" would be looked up as "12-34-N"; CardOnFileCreateOrEditProfile
                // builds the same id for new profiles.
                string lookupRefId = Account.Replace('/', '-') + "-" + NSP;
                // Only the Test mode switches the client to the certification endpoint; any other
                // mode keeps the client's default address.
                if (_testMode == ProcessMode.Test)
                {
                    prof.Url = "https://ws.cert.transfirst.com/recurring.asmx";
                }
                // A null GatewayInfo throws here and is reported through the catch block like a
                // gateway failure.
                GetRecurringIDResponse res = prof.GetRecurringIDByRefID(GatewayInfo.MerchantId, GatewayInfo.RegKey, lookupRefId);
                CardOnFileInfo card = new CardOnFileInfo();
                // The gateway returns id 0 when nothing is registered under the reference id,
                // which this method reports as null.
                card.ID = res.RecurringID.ToString();
                //If card profile exists, request the information about the specified profile from the soap server
                if (card.ID != "0")
                {
                    RecurringProfile profR = prof.GetRecurringProfileInfo(GatewayInfo.MerchantId, GatewayInfo.RegKey, card.ID);
                    card.CardNumber = profR.AccountNumber;
                    // Both fields receive the account number exactly as the gateway returns it;
                    // CardOnFileEditProfile checks for a '*' in such a number to avoid sending it
                    // back.
                    card.Last4Digits = profR.AccountNumber;
                    card.NameOnAccount = profR.NameOnAccount;
                    card.ExpirationDate = profR.ExpirationDate;
                    card.ZipCode = profR.ZipCode;
                    card.ProfileType = profR.ProfileType;
                    card.BillingAddress = profR.BillingAddress;
                    card.RefID = profR.RefID;
                    // Status "N" marks the profile inactive; any other value, including null,
                    // counts as active.
                    card.Inactive = profR.Status == "N";
                    return card;
                }
                // Null here means no profile is registered, with no error recorded.
                return null;
            }
            catch (Exception err)
            {
                // The full exception and its message are traced, and a prefixed message is kept
                // for display.
                Trace.WriteLine(err.ToString());
                Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("Get recurring profile error. {0}", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                return null;
            }
        }

        /// <summary>
        /// Create a card profile for the specified patient in the payment gateway
        /// </summary>
        /// <param name="cardProfile"></param>
        /// <returns></returns>
        public bool CardOnFileCreateProfile(CardOnFileInfo cardProfile)
        {
            // A null profile returns false without setting ErrorMessage.
            if (cardProfile == null)
                return false;
            try
            {
                Recurring prof = new Recurring();
                if (_testMode == ProcessMode.Test)
                {
                    prof.Url = "https://ws.cert.transfirst.com/recurring.asmx";
                }
                RecurringResponse res = new RecurringResponse();
                // Adds a credit card profile keyed by cardProfile.RefID with its number, expiry,
                // name, billing address and zip; the remaining positional arguments are fixed
                // literals.
                res = prof.AddAutoOrManualRecurring(GatewayInfo.MerchantId, GatewayInfo.RegKey,
                                    "CC", cardProfile.CardNumber,
                                    cardProfile.ExpirationDate, "", "",
                                    cardProfile.NameOnAccount, "0", cardProfile.BillingAddress,
                                    cardProfile.ZipCode, cardProfile.RefID, "", "",
                                    "", "", "1", "", "", "");
                System.Diagnostics.Trace.WriteLine(cardProfile.RefID + ":" + res.Notes + " " + res.RecurringID);
                // A returned id of 0 is the failure signal; any nonzero id counts as success.
                if (res.RecurringID == 0)
                {
                    //Indicate creating card profile failed. Most like duplicated refId is used.
                    //warrning is returned. The SOAP server won't overwrite the card profile.
                    ErrorMessage = res.Notes;
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch (Exception err)
            {
                Trace.WriteLine(err.ToString());
                Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("CardOnFileCreateProfile error. {0}", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                return false;
            }
        }
        /// <summary>
        /// Edit the existing card profile in the payment gateway
        /// </summary>
        /// <param name="cardProfile"></param>
        /// <returns></returns>
        public bool CardOnFileEditProfile(CardOnFileInfo cardProfile, bool UpdateCard)
        {
            // Returns false for a null profile without recording an error.
            if (cardProfile == null)
                return false;
            try
            {
                Recurring prof = new Recurring();
                if (_testMode == ProcessMode.Test)
                {
                    prof.Url = "https://ws.cert.transfirst.com/recurring.asmx";
                }
                RecurringResponse res = new RecurringResponse();
                string accNo = string.Empty;
                string accExp = string.Empty;
                // Card number and expiry are sent only when UpdateCard is true; otherwise both
                // stay empty so only the name, address, zip and reference id are changed.
                if (UpdateCard)
                {
                    accNo = cardProfile.CardNumber;
                    accExp = cardProfile.ExpirationDate;
                    //It is the last 4 digits card number, don't update this info.
                    if (accNo.IndexOf('*') >= 0)
                    {
                        accNo = string.Empty;
                        accExp = string.Empty;
                    }
                }
                // Targets the profile by cardProfile.ID; the final argument is "Y" here, whereas
                // CardOnFileMarkInactive passes "N" in the same position.
                res = prof.EditAutoOrManualRecurring(GatewayInfo.MerchantId, GatewayInfo.RegKey,
                    cardProfile.ID, "", accNo, accExp, "", "",
                    cardProfile.NameOnAccount, "", cardProfile.BillingAddress,
                    cardProfile.ZipCode, cardProfile.RefID, "", "",
                    "", "", "", "", "", "", "Y");
                System.Diagnostics.Trace.WriteLine(cardProfile.RefID + ":" + res.RecurringID + " " + res.Notes);
                // Success is judged only by a positive returned id; the gateway's notes are traced
                // but not stored in ErrorMessage.
                return (res.RecurringID > 0);
            }
            catch (Exception err)
            {
                System.Diagnostics.Trace.WriteLine(err.ToString());
                System.Diagnostics.Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("Get CardOnFileEditProfile error. {0}", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                return false;
            }
        }

        /// <summary>
        /// Based on the holder based on the registered account number, then either add or edit a new profile in the payment gateway
        /// </summary>
        /// <param name="Account">the holder based on the registered account number</param>
        /// <returns>true indicates the operations of add or edit successfully</returns>
        public bool CardOnFileCreateOrEditProfile(string Account, bool UpdateCard)
        {
            try
            {
                // The current error object is captured before the lookup so a new failure can be
                // told apart by reference from any error left by earlier calls.
                Exception lastError = ErrorMsgObject;
                CardOnFileInfo cardProfile = CardOnFileGetProfile(Account);
                // A failed lookup is not taken for a missing profile.
                if (cardProfile == null && ErrorMsgObject != lastError)
                    return false;
                CardOnFileInfo newCard = new CardOnFileInfo();
                // Uses the same reference id rule as CardOnFileGetProfile, so the profile that is
                // found and the one that is created share a key.
                string lookupRefId = Account.Replace('/', '-') + "-" + NSP;
                newCard.RefID = lookupRefId;
                // Card details come from the inherited card fields of this transaction, not from
                // the profile that was found.
                newCard.CardNumber = CardNumber;
                newCard.ExpirationDate = ExpiryInfo;
                newCard.BillingAddress = Address;
                newCard.ZipCode = ZipCode;
                newCard.NameOnAccount = CardHolderName;
                // An existing profile is edited in place by its gateway id; with UpdateCard false
                // only its name, address and zip change.
                if (cardProfile != null)
                {
                    newCard.ID = cardProfile.ID;
                    return CardOnFileEditProfile(newCard, UpdateCard);
                }
                else
                {
                    // Creating happens only after a lookup that found nothing without an error,
                    // which avoids a duplicate profile that the gateway would reject.
                    return CardOnFileCreateProfile(newCard);
                }
            }
            catch (Exception err)
            {
                // Catches failures outside the called methods, such as a null Account in the
                // Replace call.
                System.Diagnostics.Trace.WriteLine(err.ToString());
                System.Diagnostics.Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("CardOnFileAddOrEditProfile error. {0}", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                return false;
            }
        }
        /// <summary>
        /// Mark the profile of the specified holder inactive in the payment gateway
        /// </summary>
        /// <param name="Account">the holder based on the registered account number</param>
        /// <returns>true indicates the operations of mark inactive successfully</returns>
        public bool CardOnFileMarkInactive(string Account)
        {
            try
            {
                // Returns false both when no profile exists and when the lookup fails; only the
                // failure sets ErrorMessage.
                CardOnFileInfo cardProfile = CardOnFileGetProfile(Account);
                if (cardProfile == null)
                    return false;
                Recurring prof = new Recurring();
                if (_testMode == ProcessMode.Test)
                {
                    prof.Url = "https://ws.cert.transfirst.com/recurring.asmx";
                }
                RecurringResponse res = new RecurringResponse();
                // Sends only the profile id and reference id with empty card fields, so the edit
                // changes the status values and leaves the card data as it was.
                res = prof.EditAutoOrManualRecurring(GatewayInfo.MerchantId, GatewayInfo.RegKey,
                    cardProfile.ID, "", "", "", "", "", "", "", "",
                    "", cardProfile.RefID, "", "", "",
                    "", "1", "", "", "", "N");
                System.Diagnostics.Trace.WriteLine("profile set inactive: " + res.Notes);
                // A positive returned id is the only success signal, as in CardOnFileEditProfile.
                return (res.RecurringID > 0);
            }
            catch (Exception err)
            {
                System.Diagnostics.Trace.WriteLine(err.ToString());
                System.Diagnostics.Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("Get CardOnFileEditProfile error. {0}", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                return false;
            }
        }

        #endregion
        #region Payment processing
        /// <summary>
        /// Process a credit card sale transaction through the payment gateway
        /// </summary>
        /// <returns></returns>
        public virtual ProcessStatus ProcessSale()
        {
            // Starts as NotAuthorized, which is returned if a status falls through without being
            // set.
            ProcessStatus procStatus = ProcessStatus.NotAuthorized;
            // Called outside the try block, so an InvalidRecordException reaches the caller
            // instead of becoming a Failed result.
            ValidateRecord();
            try
            {
                // Card-on-file sales charge the stored profile by CardOnFileID; otherwise the card
                // number, holder, expiry, address, zip and track data of this object are sent.
                if (this.UseCardOnFile)
                {
                    using (Recurring recProfile = new Recurring())
                    {
                        if (_testMode == ProcessMode.Test)
                        {
                            recProfile.Url = "https://ws.cert.transfirst.com/recurring.asmx";
                        }
                        // The amount goes to this gateway call as text made by decimal.ToString,
                        // which follows the current culture's number format.
                        this.CardTransactionStatusRec = recProfile.ProcessCreditCardManualRecurring(GatewayInfo.MerchantId,
                            GatewayInfo.RegKey,
                            this.CardOnFileID,
                            Amount.ToString(),
                            Account.ToString(),
                            string.Empty);
                        // Settled and Authorized count as success; the listed refusal states map
                        // to NotAuthorized; any other status value maps to Failed.
                        switch (this.CardTransactionStatusRec.Status)
                        {
                            case StatusRec.Settled:
                            case StatusRec.Authorized:
                                procStatus = ProcessStatus.Authorized;
                                // The handler runs only on success and before CardType is set, so
                                // a handler reading CardType sees its previous value.
                                if (OnCardAuthorized != null)
                                    OnCardAuthorized(this, new EventArgs());
                                break;
                            case StatusRec.Declined:
                            case StatusRec.Voided:
                            case StatusRec.Canceled:
                            case StatusRec.Qued:
                            case StatusRec.NotAuthorized:
                                procStatus = ProcessStatus.NotAuthorized;
                                // In this branch the gateway message is kept on refusals as well
                                // as on failures.
                                this.ErrorMessage = CardTransactionStatusRec.Message;
                                break;
                            default:
                                procStatus = ProcessStatus.Failed;
                                this.ErrorMessage = CardTransactionStatusRec.Message;
                                break;
                        }
                        // The card type is derived from the stored last digits because no full
                        // card number is used for card-on-file sales.
                        this.CardType = GetCardType(CardOnFile4Digits);
                    }
                    // Traced after the using block so the client is already disposed; only the
                    // stored response is read.
                    TraceBankCardDebitStatusRec();
                }
                else
                {
                    using (CreditCard cardProc = new CreditCard())
                    {
                        if (_testMode == ProcessMode.Test)
                        {
                            cardProc.Url = "https://ws.cert.transfirst.com/creditcard.asmx";
                        }
                        // The response replaces _saleStatus, which the result properties read for
                        // direct-card transactions.
                        this.CardTransactionStatus = cardProc.CreditCardSale(
                                                        GatewayInfo.MerchantId, GatewayInfo.RegKey,
                                                        Amount, CardNumber, CardHolderName,
                                                        ExpiryInfo, Account.ToString(),
                                                        Address, ZipCode, Track1Data);

                        switch (this.CardTransactionStatus.Status)
                        {
                            case StatusCode.Settled:
                            case StatusCode.Authorized:
                                procStatus = ProcessStatus.Authorized;

                                if (OnCardAuthorized != null)
                                    OnCardAuthorized(this, new EventArgs());
                                break;
                            case StatusCode.Declined:
                            case StatusCode.Voided:
                            case StatusCode.Canceled:
                            case StatusCode.Qued:
                            case StatusCode.NotAuthorized:
                                // Unlike the card-on-file branch, a refusal here leaves
                                // ErrorMessage unchanged; callers read ProcessMessage for the
                                // reason.
                                procStatus = ProcessStatus.NotAuthorized;
                                break;
                            default:
                                procStatus = ProcessStatus.Failed;
                                this.ErrorMessage = CardTransactionStatus.Message;
                                break;
                        }
                    }
                    // Runs only when the gateway call returned; on an exception the catch blocks
                    // trace the error instead.
                    TraceBankCardDebitStatus();
                }
            }
            catch (WebException err)
            {
                // A WebException means the request did not reach the gateway or got no usable
                // answer; its Status is traced to tell timeouts from connection failures.
                System.Diagnostics.Trace.WriteLine(err.ToString());
                System.Diagnostics.Trace.WriteLine(err.Message);
                System.Diagnostics.Trace.WriteLine(err.Status.ToString());
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("Unable to connect to the payment gateway.\n\n{0}\nPlease check your internet connection and try again.", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                procStatus = ProcessStatus.Failed;
            }
            catch (SoapException err)
            {
                // SoapException is caught before the general Exception handler, which must come
                // last, so gateway faults get their own message.
                System.Diagnostics.Trace.WriteLine(err.ToString());
                System.Diagnostics.Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("Unable to submit the transaction in the payment gateway.\n\n{0}\nPayment gateway may be down or has a problem.Please try again later.", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                procStatus = ProcessStatus.Failed;
            }
            catch (Exception err)
            {
                System.Diagnostics.Trace.WriteLine(err.ToString());
                System.Diagnostics.Trace.WriteLine(err.Message);
                StringBuilder msg = new StringBuilder();
                msg.AppendFormat("Couldn't submit the transaction throuh payment gateway.\n{0}\nPayment gateway may be down or has a problem.\nPlease try again later.", err.Message);
                ErrorMessage = msg.ToString();
                ErrorMsgObject = err;
                msg = null;
                procStatus = ProcessStatus.Failed;
            }
            return procStatus;
        }
        /// <summary>
        /// Process a credit card void transaction through the payment gateway
        /// </summary>
        /// <returns></returns>
        public virtual ProcessStatus ProcessVoid()
        {
            // Voids always use the direct-card client and the transaction id, regardless of
            // UseCardOnFile.
            ProcessStatus procStatus = ProcessStatus.NotAuthorized;
            // Validation failures propagate to the caller rather than producing a Failed status.
            ValidateRecord();
            // The client is created outside the try, so a failure constructing it also propagates.
            using (CreditCard cardProc = new CreditCard())
            {
                if (_testMode == ProcessMode.Test)
                {
                    cardProc.Url = "https://ws.cert.transfirst.com/creditcard.asmx";
                }
                try
                {
                    // The response replaces _saleStatus, so after a void the result properties
                    // report the void.
                    this.CardTransactionStatus = cardProc.VoidCreditCardSale(GatewayInfo.MerchantId, GatewayInfo.RegKey,
                        TransactionId.ToString());
                    // Success for a void is the status Voided, which is mapped to Authorized to
                    // signal that the request was accepted.
                    switch (this.CardTransactionStatus.Status)
                    {
                        case StatusCode.Voided:
                            procStatus = ProcessStatus.Authorized;
                            break;
                        // A transaction that is still Authorized or Settled after the call was not
                        // voided, so these count as NotAuthorized like a decline.
                        case StatusCode.Settled:
                        case StatusCode.Authorized:
                        case StatusCode.Declined:
                        case StatusCode.Qued:
                        case StatusCode.NotAuthorized:
                            procStatus = ProcessStatus.NotAuthorized;
                            break;
                        // Canceled is not listed above, so a Canceled status comes here and
                        // returns Failed, as does any unlisted value; ErrorMessage is not set on
                        // this path.
                        default:
                            procStatus = ProcessStatus.Failed;
                            break;
                    }
                    TraceBankCardDebitStatus();
                }
                catch (WebException err)
                {
                    System.Diagnostics.Trace.WriteLine(err.ToString());
                    // An XML snapshot of this transaction is written before ErrorMessage is
                    // updated, so the saved record holds the state as it was when the call failed.
                    LogInIsolatedStorage();
                    StringBuilder msg = new StringBuilder();
                    msg.AppendFormat("Unable to connect to the payment gateway.\n{0}\nPlease check your internet connection and try again.", err.Message);
                    ErrorMessage = msg.ToString();
                    ErrorMsgObject = err;
                    msg = null;
                    procStatus = ProcessStatus.Failed;
                }
                catch (SoapException err)
                {
                    System.Diagnostics.Trace.WriteLine(err.ToString());
                    LogInIsolatedStorage();
                    StringBuilder msg = new StringBuilder();
                    msg.AppendFormat("Unable to submit the transaction in the payment gateway.\n{0}\nPayment gateway may be down or has a problem.Please try again later.", err.Message);
                    ErrorMessage = msg.ToString();
                    ErrorMsgObject = err;
                    msg = null;
                    procStatus = ProcessStatus.Failed;
                }
                catch (Exception err)
                {
                    System.Diagnostics.Trace.WriteLine(err.ToString());
                    LogInIsolatedStorage();
                    StringBuilder msg = new StringBuilder();
                    msg.AppendFormat("Couldn't submit the transaction throuh payment gateway.\n{0}\nPayment gateway may be down or has a problem.\nPlease try again later.", err.Message);
                    ErrorMessage = msg.ToString();
                    ErrorMsgObject = err;
                    msg = null;
                    procStatus = ProcessStatus.Failed;
                }
            }
            return procStatus;
        }
        /// <summary>
        /// Process refunds through payment gateway
        /// </summary>
        /// <returns></returns>
        public virtual ProcessStatus ProcessRefund()
        {
            // Starts as NotAuthorized, which is returned if a status falls through without being
            // set.
            ProcessStatus procStatus = ProcessStatus.NotAuthorized;
            // ValidateRecord enforces a positive refund no larger than Amount and a nonzero
            // transaction id before the call.
            ValidateRecord();
            using (CreditCard cardProc = new CreditCard())
            {
                if (_testMode == ProcessMode.Test)
                {
                    cardProc.Url = "https://ws.cert.transfirst.com/creditcard.asmx";
                }
                try
                {
                    // Refunds RefundAmount against the original TransactionId; the response goes
                    // into the credit status, not the sale status.
                    this.CreditTransactionStatus = cardProc.CreditCardCredit(GatewayInfo.MerchantId, GatewayInfo.RegKey,
                        RefundAmount, TransactionId.ToString(), Account.ToString());
                    // Must follow the assignment above so the copied values come from this
                    // refund's response rather than an earlier one.
                    SwapStatusCreditToDebit();
                    // Same mapping as a sale: Settled or Authorized is success, listed refusals
                    // are NotAuthorized, and anything else is Failed with the gateway message
                    // kept.
                    switch (this.CreditTransactionStatus.Status)
                    {
                        case StatusCode.Settled:
                        case StatusCode.Authorized:
                            procStatus = ProcessStatus.Authorized;
                            break;
                        case StatusCode.Declined:
                        case StatusCode.Voided:
                        case StatusCode.Canceled:
                        case StatusCode.Qued:
                        case StatusCode.NotAuthorized:
                            procStatus = ProcessStatus.NotAuthorized;
                            break;
                        default:
                            procStatus = ProcessStatus.Failed;
                            this.ErrorMessage = CreditTransactionStatus.Message;
                            break;
                    }
                    // Traces the credit response fields, which at this point also sit in the sale
                    // status.
                    TraceBankCardCreditStatus();
                }
                catch (WebException err)
                {
                    System.Diagnostics.Trace.WriteLine(err.ToString());
                    // Writes the same isolated-storage snapshot as ProcessVoid before the error
                    // fields are set.
                    LogInIsolatedStorage();
                    StringBuilder msg = new StringBuilder();
                    msg.AppendFormat("Unable to connect to the payment gateway.\n{0}\nPlease check your internet connection and try again.", err.Message);
                    ErrorMessage = msg.ToString();
                    ErrorMsgObject = err;
                    msg = null;
                    procStatus = ProcessStatus.Failed;
                }
                catch (SoapException err)
                {
                    System.Diagnostics.Trace.WriteLine(err.ToString());
                    LogInIsolatedStorage();
                    StringBuilder msg = new StringBuilder();
                    msg.AppendFormat("Unable to submit the transaction in the payment gateway.\n{0}\nPayment gateway may be down or has a problem.Please try again later.", err.Message);
                    ErrorMessage = msg.ToString();
                    ErrorMsgObject = err;
                    msg = null;
                    procStatus = ProcessStatus.Failed;
                }
                catch (Exception err)
                {
                    System.Diagnostics.Trace.WriteLine(err.ToString());
                    LogInIsolatedStorage();
                    StringBuilder msg = new StringBuilder();
                    msg.AppendFormat("Could not submit the transaction through payment gateway.\n{0}\nPayment gateway may be down or has a problem.\nPlease try again later.", err.Message);
                    ErrorMessage = msg.ToString();
                    ErrorMsgObject = err;
                    msg = null;
                    procStatus = ProcessStatus.Failed;
                }
            }
            return procStatus;
        }
        /// <summary>
        /// Pay the transaction through payment gateway based on the recorded transaction type( sale/void/refund)
        /// </summary>
        /// <returns></returns>
        public ProcessStatus ProcessTransaction()
        {
            // An unknown type keeps this Failed value.
            ProcessStatus procStatus = ProcessStatus.Failed;
            // Each branch validates inside the called method, so an invalid record throws out of
            // this method instead of returning a status.
            switch (this.TypeOfTransaction)
            {
                case CreditCardTransType.CreditCardSale:
                    procStatus = ProcessSale();
                    break;
                case CreditCardTransType.CreditCardVoid:
                    procStatus = ProcessVoid();
                    break;
                case CreditCardTransType.CreditCardCredit:
                    procStatus = ProcessRefund();
                    break;
                // No gateway call is made for an unknown type; only the message is set.
                default:
                    this.ErrorMessage = "Unknown transaction type";
                    break;
            }
            return procStatus;
        }
        #endregion

        /// <summary>
        /// Get the authorized transaction list by the specified search criteria
        /// </summary>
        /// <param name="tableName">database table name</param>
        /// <param name="filter">search criteria expression</param>
        /// <param name="order">list order</param>
        /// <param name="commparams">database common params, depend on different database impl.</param>
        /// <param name="isVoidableTransList">Indicate whether this is a voidable transaction list</param>
        /// <returns>Return a datatable conforming to the specified transaction list request</returns>
        internal protected virtual DataTable GetAuthorizedTransList(string tableName, string filter, string order, string commparams, bool isVoidableTransList)
        {
            // Virtual default that returns an empty table named after tableName; code that queries
            // real data lives in overrides.
            return new DataTable(tableName);
        }
        /// <summary>
        /// Get the voidable transaction list by the start time of before the transaction's authorized time
        /// </summary>
        /// <param name="tableName">database table name</param>
        /// <param name="tm">start time</param>
        /// <param name="merchantIds">specified merchant's acct name</param>
        /// <param name="entity">patient's entity</param>
        /// <returns></returns>
        public virtual DataTable VoidableTransList(string tableName, DateTime tm, string[] merchantIds, int entity)
        {
            // The default ignores its arguments and returns an empty table with a fixed name
            // rather than tableName.
            return new DataTable("CCTRANQUEUE");
        }
        /// <summary>
        /// Get the refundable transaction list by start and end time
        /// </summary>
        /// <param name="tableName">database table name</param>
        /// <param name="fromDate">start time</param>
        /// <param name="toDate">end time</param>
        /// <param name="merchantIds">specified merchant's acct name</param>
        /// <param name="entity">patient's entity</param>
        /// <returns></returns>
        public virtual DataTable RefundableTransList(string tableName, DateTime fromDate, DateTime toDate, string[] merchantIds, int entity)
        {
            // Like VoidableTransList, the default returns an empty table with the same fixed name
            // whatever the date range.
            return new DataTable("CCTRANQUEUE");
        }

        /// <summary>
        /// Get all the authorized transaction in the transaction table by start and end time
        /// </summary>
        /// <param name="fromDate">start time</param>
        /// <param name="toDate">end time</param>
        /// <returns>Return list of the credit transaction data based on the query criteria</returns>
        public virtual TransactionQueueDataSet GetTransactionSummary(string tableName, DateTime fromDate, DateTime toDate)
        {
            // Returns null by default, so callers of the base class must check for null before
            // using the result.
            return null;
        }
        /// <summary>
        /// Get all the authorized transaction in the transaction table with the transaction type creditcredit(refund)
        /// </summary>
        /// <param name="fromDate">start time</param>
        /// <param name="toDate">end time</param>
        /// <returns>Return list of the credit transaction data based on the query criteria</returns>
        public virtual TransactionQueueDataSet GetCreditTransList(DateTime fromDate, DateTime toDate)
        {
            // Returns null by default, as GetTransactionSummary does.
            return null;
        }

        private void LogInIsolatedStorage()
        {
            // Uses the runtime type, so a derived class's public read/write properties are also
            // written.
            XmlSerializer ser = new XmlSerializer(GetType());
            // The store is closed when the block ends, even when opening the stream throws.
            using (IsolatedStorageFile isoStore = IsolatedStorageFile.GetMachineStoreForAssembly())
            {
                try
                {
                    // Failures creating the folder are only traced, so the write below is still
                    // attempted and fails on its own if the folder is missing.
                    isoStore.CreateDirectory("Quatezo");
                }
                catch (IsolatedStorageException err)
                {
                    Trace.WriteLine("Creating 'Quatezo' folder in machine IsolatedStorage failed, " + err.Message);
                }
                catch (Exception err)
                {
                    Trace.WriteLine("Creating 'Quatezo' folder in machine IsolatedStorage failed, " + err.Message);
                }
                StringBuilder sb = new StringBuilder();
                // The name is the current time in file-time ticks, for example
                // "Quatezo\\133000000000000000.cdt", which keeps files from successive errors
                // apart.
                sb.AppendFormat("Quatezo\\{0}.cdt", DateTime.Now.ToFileTime().ToString());
                // CreateNew throws if a file with that name already exists, so two snapshots
                // written within the same tick cannot overwrite each other.
                IsolatedStorageFileStream isoStream = new IsolatedStorageFileStream(sb.ToString(), FileMode.CreateNew, isoStore);
                try
                {
                    // Writes every public read/write property not marked XmlIgnore, including the
                    // card fields inherited from the base class.
                    ser.Serialize(isoStream, this);
                }
                catch (InvalidOperationException err)
                {
                    // XmlSerializer wraps the real cause in InnerException, so only that inner
                    // message is traced, and nothing is traced when it is null.
                    if (err.InnerException != null)
                    {
                        Trace.WriteLine("Serializing authorized transaction data failed.\nInvalid Operation Exception\n " + err.InnerException.Message);
                    }
                }
                catch (Exception err)
                {
                    Trace.WriteLine("Serializing authorized transaction data failed.\n" + err.Message);
                }
                finally
                {
                    // Disposing the stream closes the file before the using block disposes the
                    // store.
                    if (isoStream != null)
                    {
                        isoStream.Dispose();
                    }
                }
            }
        }
    }
}
