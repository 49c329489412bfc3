namespace Quatezo.CreditCardProcess.com.primerchants.Recurring {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1038.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="RecurringSoap", Namespace="http://webservices.primerchants.com/Recurring.asmx")]
    public class Recurring : System.Web.Services.Protocols.SoapHttpClientProtocol {
        private System.Threading.SendOrPostCallback AddAutoOrManualRecurringOperationCompleted;
        private System.Threading.SendOrPostCallback AddRecurringWithShippingOperationCompleted;
        private System.Threading.SendOrPostCallback EditAutoOrManualRecurringOperationCompleted;
        private System.Threading.SendOrPostCallback EditRecurringWithShippingOperationCompleted;
        private System.Threading.SendOrPostCallback GetRecurringProfileInfoOperationCompleted;
        private System.Threading.SendOrPostCallback GetRecurringIDByRefIDOperationCompleted;
        private System.Threading.SendOrPostCallback ProcessCreditCardManualRecurringOperationCompleted;
        private System.Threading.SendOrPostCallback ProcessPurchaseCardManualRecurringOperationCompleted;
        private System.Threading.SendOrPostCallback ProcessPurchaseCardManualRecurringWithShippingOperationCompleted;
        private System.Threading.SendOrPostCallback ProcessACHManualRecurringOperationCompleted;
        private bool useDefaultCredentialsSetExplicitly;

        /// <remarks/>
        public Recurring() {
            this.Url = global::Quatezo.CreditCardProcess.Properties.Settings.Default.Quatezo_CreditCardProcess_com_primerchants_Recurring_Recurring;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public new string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public event AddAutoOrManualRecurringCompletedEventHandler AddAutoOrManualRecurringCompleted;
        
        /// <remarks/>
        public event AddRecurringWithShippingCompletedEventHandler AddRecurringWithShippingCompleted;
        
        /// <remarks/>
        public event EditAutoOrManualRecurringCompletedEventHandler EditAutoOrManualRecurringCompleted;
        
        /// <remarks/>
        public event EditRecurringWithShippingCompletedEventHandler EditRecurringWithShippingCompleted;
        
        /// <remarks/>
        public event GetRecurringProfileInfoCompletedEventHandler GetRecurringProfileInfoCompleted;
        
        /// <remarks/>
        public event GetRecurringIDByRefIDCompletedEventHandler GetRecurringIDByRefIDCompleted;
        
        /// <remarks/>
        public event ProcessCreditCardManualRecurringCompletedEventHandler ProcessCreditCardManualRecurringCompleted;
        
        /// <remarks/>
        public event ProcessPurchaseCardManualRecurringCompletedEventHandler ProcessPurchaseCardManualRecurringCompleted;
        
        /// <remarks/>
        public event ProcessPurchaseCardManualRecurringWithShippingCompletedEventHandler ProcessPurchaseCardManualRecurringWithShippingCompleted;
        
        /// <remarks/>
        public event ProcessACHManualRecurringCompletedEventHandler ProcessACHManualRecurringCompleted;
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/AddAutoOrManualRecurring", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RecurringResponse AddAutoOrManualRecurring(string MerchantID, string RegKey, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string NoOfDebits, string Description, string StartDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator) {
            object[] results = this.Invoke("AddAutoOrManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        NoOfDebits,
                        Description,
                        StartDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator});
            return ((RecurringResponse)(results[0]));
        }
        
        /// <remarks/>
        public void AddAutoOrManualRecurringAsync(string MerchantID, string RegKey, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string NoOfDebits, string Description, string StartDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator) {
            this.AddAutoOrManualRecurringAsync(MerchantID, RegKey, TransactionType, CardNumber, CardExpirationDate, BankRoutingNumber, BankAccountNumber, NameOnAccount, Amount, BillingAddress, BillingZipCode, RefID, NoOfDebits, Description, StartDate, BillingCycle, ProfileType, PONumber, TaxAmount, TaxIndicator, null);
        }
        
        /// <remarks/>
        public void AddAutoOrManualRecurringAsync(string MerchantID, string RegKey, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string NoOfDebits, string Description, string StartDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, object userState) {
            if ((this.AddAutoOrManualRecurringOperationCompleted == null)) {
                this.AddAutoOrManualRecurringOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddAutoOrManualRecurringOperationCompleted);
            }
            this.InvokeAsync("AddAutoOrManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        NoOfDebits,
                        Description,
                        StartDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator}, this.AddAutoOrManualRecurringOperationCompleted, userState);
        }
        
        private void OnAddAutoOrManualRecurringOperationCompleted(object arg) {
            if ((this.AddAutoOrManualRecurringCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddAutoOrManualRecurringCompleted(this, new AddAutoOrManualRecurringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/AddRecurringWithShipping", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RecurringResponse AddRecurringWithShipping(string MerchantID, string RegKey, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string ShipToZipCode, string NoOfDebits, string Description, string StartDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator) {
            object[] results = this.Invoke("AddRecurringWithShipping", new object[] {
                        MerchantID,
                        RegKey,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        ShipToZipCode,
                        NoOfDebits,
                        Description,
                        StartDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator});
            return ((RecurringResponse)(results[0]));
        }
        
        /// <remarks/>
        public void AddRecurringWithShippingAsync(string MerchantID, string RegKey, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string ShipToZipCode, string NoOfDebits, string Description, string StartDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator) {
            this.AddRecurringWithShippingAsync(MerchantID, RegKey, TransactionType, CardNumber, CardExpirationDate, BankRoutingNumber, BankAccountNumber, NameOnAccount, Amount, BillingAddress, BillingZipCode, RefID, ShipToZipCode, NoOfDebits, Description, StartDate, BillingCycle, ProfileType, PONumber, TaxAmount, TaxIndicator, null);
        }
        
        /// <remarks/>
        public void AddRecurringWithShippingAsync(string MerchantID, string RegKey, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string ShipToZipCode, string NoOfDebits, string Description, string StartDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, object userState) {
            if ((this.AddRecurringWithShippingOperationCompleted == null)) {
                this.AddRecurringWithShippingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddRecurringWithShippingOperationCompleted);
            }
            this.InvokeAsync("AddRecurringWithShipping", new object[] {
                        MerchantID,
                        RegKey,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        ShipToZipCode,
                        NoOfDebits,
                        Description,
                        StartDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator}, this.AddRecurringWithShippingOperationCompleted, userState);
        }
        
        private void OnAddRecurringWithShippingOperationCompleted(object arg) {
            if ((this.AddRecurringWithShippingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AddRecurringWithShippingCompleted(this, new AddRecurringWithShippingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/EditAutoOrManualRecurring", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RecurringResponse EditAutoOrManualRecurring(string MerchantID, string RegKey, string RecurringID, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string NoOfDebits, string Description, string NextProcessDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, string Status) {
            object[] results = this.Invoke("EditAutoOrManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        NoOfDebits,
                        Description,
                        NextProcessDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        Status});
            return ((RecurringResponse)(results[0]));
        }
        
        /// <remarks/>
        public void EditAutoOrManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string NoOfDebits, string Description, string NextProcessDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, string Status) {
            this.EditAutoOrManualRecurringAsync(MerchantID, RegKey, RecurringID, TransactionType, CardNumber, CardExpirationDate, BankRoutingNumber, BankAccountNumber, NameOnAccount, Amount, BillingAddress, BillingZipCode, RefID, NoOfDebits, Description, NextProcessDate, BillingCycle, ProfileType, PONumber, TaxAmount, TaxIndicator, Status, null);
        }
        
        /// <remarks/>
        public void EditAutoOrManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string NoOfDebits, string Description, string NextProcessDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, string Status, object userState) {
            if ((this.EditAutoOrManualRecurringOperationCompleted == null)) {
                this.EditAutoOrManualRecurringOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditAutoOrManualRecurringOperationCompleted);
            }
            this.InvokeAsync("EditAutoOrManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        NoOfDebits,
                        Description,
                        NextProcessDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        Status}, this.EditAutoOrManualRecurringOperationCompleted, userState);
        }
        
        private void OnEditAutoOrManualRecurringOperationCompleted(object arg) {
            if ((this.EditAutoOrManualRecurringCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditAutoOrManualRecurringCompleted(this, new EditAutoOrManualRecurringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/EditRecurringWithShipping", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RecurringResponse EditRecurringWithShipping(string MerchantID, string RegKey, string RecurringID, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string ShipToZipCode, string NoOfDebits, string Description, string NextProcessDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, string Status) {
            object[] results = this.Invoke("EditRecurringWithShipping", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        ShipToZipCode,
                        NoOfDebits,
                        Description,
                        NextProcessDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        Status});
            return ((RecurringResponse)(results[0]));
        }
        
        /// <remarks/>
        public void EditRecurringWithShippingAsync(string MerchantID, string RegKey, string RecurringID, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string ShipToZipCode, string NoOfDebits, string Description, string NextProcessDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, string Status) {
            this.EditRecurringWithShippingAsync(MerchantID, RegKey, RecurringID, TransactionType, CardNumber, CardExpirationDate, BankRoutingNumber, BankAccountNumber, NameOnAccount, Amount, BillingAddress, BillingZipCode, RefID, ShipToZipCode, NoOfDebits, Description, NextProcessDate, BillingCycle, ProfileType, PONumber, TaxAmount, TaxIndicator, Status, null);
        }
        
        /// <remarks/>
        public void EditRecurringWithShippingAsync(string MerchantID, string RegKey, string RecurringID, string TransactionType, string CardNumber, string CardExpirationDate, string BankRoutingNumber, string BankAccountNumber, string NameOnAccount, string Amount, string BillingAddress, string BillingZipCode, string RefID, string ShipToZipCode, string NoOfDebits, string Description, string NextProcessDate, string BillingCycle, string ProfileType, string PONumber, string TaxAmount, string TaxIndicator, string Status, object userState) {
            if ((this.EditRecurringWithShippingOperationCompleted == null)) {
                this.EditRecurringWithShippingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEditRecurringWithShippingOperationCompleted);
            }
            this.InvokeAsync("EditRecurringWithShipping", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        TransactionType,
                        CardNumber,
                        CardExpirationDate,
                        BankRoutingNumber,
                        BankAccountNumber,
                        NameOnAccount,
                        Amount,
                        BillingAddress,
                        BillingZipCode,
                        RefID,
                        ShipToZipCode,
                        NoOfDebits,
                        Description,
                        NextProcessDate,
                        BillingCycle,
                        ProfileType,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        Status}, this.EditRecurringWithShippingOperationCompleted, userState);
        }
        
        private void OnEditRecurringWithShippingOperationCompleted(object arg) {
            if ((this.EditRecurringWithShippingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EditRecurringWithShippingCompleted(this, new EditRecurringWithShippingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/GetRecurringProfileInfo", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RecurringProfile GetRecurringProfileInfo(string MerchantID, string RegKey, string RecurringID) {
            object[] results = this.Invoke("GetRecurringProfileInfo", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID});
            return ((RecurringProfile)(results[0]));
        }
        
        /// <remarks/>
        public void GetRecurringProfileInfoAsync(string MerchantID, string RegKey, string RecurringID) {
            this.GetRecurringProfileInfoAsync(MerchantID, RegKey, RecurringID, null);
        }
        
        /// <remarks/>
        public void GetRecurringProfileInfoAsync(string MerchantID, string RegKey, string RecurringID, object userState) {
            if ((this.GetRecurringProfileInfoOperationCompleted == null)) {
                this.GetRecurringProfileInfoOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRecurringProfileInfoOperationCompleted);
            }
            this.InvokeAsync("GetRecurringProfileInfo", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID}, this.GetRecurringProfileInfoOperationCompleted, userState);
        }
        
        private void OnGetRecurringProfileInfoOperationCompleted(object arg) {
            if ((this.GetRecurringProfileInfoCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetRecurringProfileInfoCompleted(this, new GetRecurringProfileInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/GetRecurringIDByRefID", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public GetRecurringIDResponse GetRecurringIDByRefID(string MerchantID, string RegKey, string RefID) {
            object[] results = this.Invoke("GetRecurringIDByRefID", new object[] {
                        MerchantID,
                        RegKey,
                        RefID});
            return ((GetRecurringIDResponse)(results[0]));
        }
        
        /// <remarks/>
        public void GetRecurringIDByRefIDAsync(string MerchantID, string RegKey, string RefID) {
            this.GetRecurringIDByRefIDAsync(MerchantID, RegKey, RefID, null);
        }
        
        /// <remarks/>
        public void GetRecurringIDByRefIDAsync(string MerchantID, string RegKey, string RefID, object userState) {
            if ((this.GetRecurringIDByRefIDOperationCompleted == null)) {
                this.GetRecurringIDByRefIDOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetRecurringIDByRefIDOperationCompleted);
            }
            this.InvokeAsync("GetRecurringIDByRefID", new object[] {
                        MerchantID,
                        RegKey,
                        RefID}, this.GetRecurringIDByRefIDOperationCompleted, userState);
        }
        
        private void OnGetRecurringIDByRefIDOperationCompleted(object arg) {
            if ((this.GetRecurringIDByRefIDCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetRecurringIDByRefIDCompleted(this, new GetRecurringIDByRefIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/ProcessCreditCardManualRecurring", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public CCSaleDebitResponse ProcessCreditCardManualRecurring(string MerchantID, string RegKey, string RecurringID, string Amount, string RefID, string CVV2) {
            object[] results = this.Invoke("ProcessCreditCardManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        Amount,
                        RefID,
                        CVV2});
            return ((CCSaleDebitResponse)(results[0]));
        }
        
        /// <remarks/>
        public void ProcessCreditCardManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string Amount, string RefID, string CVV2) {
            this.ProcessCreditCardManualRecurringAsync(MerchantID, RegKey, RecurringID, Amount, RefID, CVV2, null);
        }
        
        /// <remarks/>
        public void ProcessCreditCardManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string Amount, string RefID, string CVV2, object userState) {
            if ((this.ProcessCreditCardManualRecurringOperationCompleted == null)) {
                this.ProcessCreditCardManualRecurringOperationCompleted = new System.Threading.SendOrPostCallback(this.OnProcessCreditCardManualRecurringOperationCompleted);
            }
            this.InvokeAsync("ProcessCreditCardManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        Amount,
                        RefID,
                        CVV2}, this.ProcessCreditCardManualRecurringOperationCompleted, userState);
        }
        
        private void OnProcessCreditCardManualRecurringOperationCompleted(object arg) {
            if ((this.ProcessCreditCardManualRecurringCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ProcessCreditCardManualRecurringCompleted(this, new ProcessCreditCardManualRecurringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/ProcessPurchaseCardManualRecurring", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BankCardDebitStatus ProcessPurchaseCardManualRecurring(string MerchantID, string RegKey, string RecurringID, string Amount, string PONumber, string TaxAmount, string TaxIndicator, string RefID) {
            object[] results = this.Invoke("ProcessPurchaseCardManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        Amount,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        RefID});
            return ((BankCardDebitStatus)(results[0]));
        }
        
        /// <remarks/>
        public void ProcessPurchaseCardManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string Amount, string PONumber, string TaxAmount, string TaxIndicator, string RefID) {
            this.ProcessPurchaseCardManualRecurringAsync(MerchantID, RegKey, RecurringID, Amount, PONumber, TaxAmount, TaxIndicator, RefID, null);
        }
        
        /// <remarks/>
        public void ProcessPurchaseCardManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string Amount, string PONumber, string TaxAmount, string TaxIndicator, string RefID, object userState) {
            if ((this.ProcessPurchaseCardManualRecurringOperationCompleted == null)) {
                this.ProcessPurchaseCardManualRecurringOperationCompleted = new System.Threading.SendOrPostCallback(this.OnProcessPurchaseCardManualRecurringOperationCompleted);
            }
            this.InvokeAsync("ProcessPurchaseCardManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        Amount,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        RefID}, this.ProcessPurchaseCardManualRecurringOperationCompleted, userState);
        }
        
        private void OnProcessPurchaseCardManualRecurringOperationCompleted(object arg) {
            if ((this.ProcessPurchaseCardManualRecurringCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ProcessPurchaseCardManualRecurringCompleted(this, new ProcessPurchaseCardManualRecurringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/ProcessPurchaseCardManualRecurringWithS" +
            "hipping", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public BankCardDebitStatus ProcessPurchaseCardManualRecurringWithShipping(string MerchantID, string RegKey, string RecurringID, string ShipToZipCode, string Amount, string PONumber, string TaxAmount, string TaxIndicator, string RefID) {
            object[] results = this.Invoke("ProcessPurchaseCardManualRecurringWithShipping", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        ShipToZipCode,
                        Amount,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        RefID});
            return ((BankCardDebitStatus)(results[0]));
        }
        
        /// <remarks/>
        public void ProcessPurchaseCardManualRecurringWithShippingAsync(string MerchantID, string RegKey, string RecurringID, string ShipToZipCode, string Amount, string PONumber, string TaxAmount, string TaxIndicator, string RefID) {
            this.ProcessPurchaseCardManualRecurringWithShippingAsync(MerchantID, RegKey, RecurringID, ShipToZipCode, Amount, PONumber, TaxAmount, TaxIndicator, RefID, null);
        }
        
        /// <remarks/>
        public void ProcessPurchaseCardManualRecurringWithShippingAsync(string MerchantID, string RegKey, string RecurringID, string ShipToZipCode, string Amount, string PONumber, string TaxAmount, string TaxIndicator, string RefID, object userState) {
            if ((this.ProcessPurchaseCardManualRecurringWithShippingOperationCompleted == null)) {
                this.ProcessPurchaseCardManualRecurringWithShippingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnProcessPurchaseCardManualRecurringWithShippingOperationCompleted);
            }
            this.InvokeAsync("ProcessPurchaseCardManualRecurringWithShipping", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        ShipToZipCode,
                        Amount,
                        PONumber,
                        TaxAmount,
                        TaxIndicator,
                        RefID}, this.ProcessPurchaseCardManualRecurringWithShippingOperationCompleted, userState);
        }
        
        private void OnProcessPurchaseCardManualRecurringWithShippingOperationCompleted(object arg) {
            if ((this.ProcessPurchaseCardManualRecurringWithShippingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ProcessPurchaseCardManualRecurringWithShippingCompleted(this, new ProcessPurchaseCardManualRecurringWithShippingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webservices.primerchants.com/Recurring.asmx/ProcessACHManualRecurring", RequestNamespace="http://webservices.primerchants.com/Recurring.asmx", ResponseNamespace="http://webservices.primerchants.com/Recurring.asmx", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RecurringCheckStatus ProcessACHManualRecurring(string MerchantID, string RegKey, string RecurringID, string Amount, string RefID) {
            object[] results = this.Invoke("ProcessACHManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        Amount,
                        RefID});
            return ((RecurringCheckStatus)(results[0]));
        }
        
        /// <remarks/>
        public void ProcessACHManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string Amount, string RefID) {
            this.ProcessACHManualRecurringAsync(MerchantID, RegKey, RecurringID, Amount, RefID, null);
        }
        
        /// <remarks/>
        public void ProcessACHManualRecurringAsync(string MerchantID, string RegKey, string RecurringID, string Amount, string RefID, object userState) {
            if ((this.ProcessACHManualRecurringOperationCompleted == null)) {
                this.ProcessACHManualRecurringOperationCompleted = new System.Threading.SendOrPostCallback(this.OnProcessACHManualRecurringOperationCompleted);
            }
            this.InvokeAsync("ProcessACHManualRecurring", new object[] {
                        MerchantID,
                        RegKey,
                        RecurringID,
                        Amount,
                        RefID}, this.ProcessACHManualRecurringOperationCompleted, userState);
        }
        
        private void OnProcessACHManualRecurringOperationCompleted(object arg) {
            if ((this.ProcessACHManualRecurringCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ProcessACHManualRecurringCompleted(this, new ProcessACHManualRecurringCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
        
        private bool IsLocalFileSystemWebService(string url) {
            if (((url == null) 
                        || (url == string.Empty))) {
                return false;
            }
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
}
