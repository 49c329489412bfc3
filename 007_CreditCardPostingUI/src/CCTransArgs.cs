/*
 * Carries the connection settings and request details for one credit card operation, and is read
 * from and written to XML under short element names such as SERVER, ACCT and AMT. The constructor
 * fills the database fields from application settings, and XML or callers can then override them.
 * Validate checks the required fields. GetDatabase and CreateBusinessObject turn the fields into a
 * database descriptor or a configured CreditCardPostingBL. GetEntityList falls back to the single
 * Entity when no list was given.
 */
using System;
using System.Text;
using System.Xml.Serialization;
using Quatezo.CreditCardProcess;

namespace CreditCardPostingUI
{
    public class CCTransArgs
    {
        /// <summary>
        /// Stored under RTYPE. Validate treats only Setup specially, by letting it have a zero
        /// Entity.
        /// </summary>
        public enum RequestType
        {
            Sale,
            Void,
            Setup,
            Report,
            SetupView,
            Refund,
            None
        }

        private string _dbServer;
        private CreditCardTransType _curTransType;
        private string _dbNamespace;
        private string _appUser;
        private string _appPswd;
        private int    _dbPort;
        private int  _dbCommPort;
        private int    _entity;
        private string _account;
        private decimal _amount;
        private PaymentGatewayInfo _payGateInfo;
        private string[] _entities;
        private string _personName;
        private RequestType requestType;
        private string address1;
        private string zipCode;
        private string _dbUser;
        private string _dbPwd;
        private bool _debugMode;
        private bool _demoModeForSales;

        [XmlElement(ElementName = "GATEWAY")]
        public PaymentGatewayInfo GatewayInfo
        {
            get { return _payGateInfo; }
            set { _payGateInfo = value; }
        }

        [XmlElement(ElementName = "SERVER")]
        public string DBServer
        {
            get { return _dbServer; }
            set { _dbServer = value; }
        }

        [XmlElement(ElementName = "NSP")]
        public string DBNamespace
        {
            get { return _dbNamespace; }
            set { _dbNamespace = value; }
        }

        [XmlElement(ElementName = "USER")]
        public string AppUser
        {
            get { return _appUser; }
            set { _appUser = value; }
        }

        [XmlElement(ElementName = "PWD")]
        public string AppPassword
        {
            get { return _appPswd; }
            set { _appPswd = value; }
        }

        [XmlElement(ElementName = "PORT")]
        public int  DBPort
        {
            get { return _dbPort; }
            set { _dbPort = value; }
        }

        [XmlElement(ElementName = "COMMPORT")]
        public int DBCommPort
        {
            get { return _dbCommPort; }
            set { _dbCommPort = value; }
        }

        [XmlElement(ElementName = "ENT")]
        public int Entity
        {
            get { return _entity; }
            set { _entity = value; }
        }

        [XmlElement(ElementName = "ACCT")]
        public string Account
        {
            get { return _account; }
            set { _account = value; }
        }

        [XmlElement(ElementName = "AMT")]
        public decimal Amount
        {
            get { return _amount; }
            set { _amount = value; }
        }

        /// <summary>
        /// An unset Request holds Sale, because Sale is the enum's first member and so its default
        /// value.
        /// </summary>
        [XmlElement(ElementName="RTYPE")]
        public RequestType Request
        {
            get { return requestType; }
            set { requestType = value; }
        }

        /// <summary>
        /// This value is never written to or read from XML, so after deserializing it must be set
        /// in code.
        /// </summary>
        [XmlIgnore]
        public CreditCardTransType TransationType
        {
            get { return _curTransType; }
            set { _curTransType = value; }
        }

        /// <summary>
        /// An array marked with XmlElement is written as repeated EL elements, with no wrapping
        /// element around them.
        /// </summary>
        [XmlElement(ElementName="EL")]
        public string[] Entities
        {
            get
            {
                return _entities;
            }
            set
            {
                _entities = value;
            }
        }

        [XmlElement(ElementName="NAME")]
        public string PersonName
        {
            get { return _personName; }
            set { _personName = value; }
        }

        [XmlElement(ElementName = "ADD")]
        public string Address
        {
            get { return address1; }
            set { address1 = value; }
        }

        [XmlElement(ElementName = "ZIP")]
        public string ZipCode
        {
            get { return zipCode; }
            set { zipCode = value; }
        }

        /// <summary>
        /// The constructor sets this to true, so it stays true unless ELITEMODE says otherwise.
        /// CreateBusinessObject passes it on as IntegratedMode.
        /// </summary>
        [XmlElement(ElementName = "ELITEMODE")]
        public bool EliteMode
        {
            get; set;
        }

        [XmlElement(ElementName = "USECOMM")]
        public bool UseComm
        {
            get; set;
        }

        [XmlElement(ElementName="DBUSER")]
        public string DBUser
        {
            get { return _dbUser; }
            set { _dbUser = value; }
        }

        [XmlElement(ElementName="DBPWD")]
        public string DBPassword
        {
            get { return _dbPwd; }
            set { _dbPwd = value; }
        }

        [XmlElement(ElementName="DBG")]
        public bool DebugMode
        {
            get { return _debugMode; }
            set { _debugMode = value; }
        }

        [XmlElement(ElementName="DM")]
        public bool DemoModeForSales
        {
            get { return _demoModeForSales; }
            set { _demoModeForSales = value; }
        }

        /// <summary>
        /// XmlSerializer runs this parameterless constructor before it applies elements. Any value
        /// missing from the XML therefore keeps the value taken from settings here.
        /// </summary>
        public CCTransArgs()
        {
            Properties.Settings setting = Properties.Settings.Default;
            DBServer = setting.DBServer;
            DBNamespace = setting.DBNamespace;
            DBPort = setting.DBPort;
            DBUser = setting.DBUser;
            DBPassword = setting.DBPwd;
            EliteMode = true;
        }

        /// <summary>
        /// Each failed check adds a message, and the messages are thrown together in one
        /// ArgumentException, so the caller sees every problem at once. When every check passes,
        /// the method returns without doing anything.
        /// </summary>
        public void Validate()
        {
            StringBuilder validater = new StringBuilder();
            // A Setup request with Entity 0 passes this check. A Sale request with Entity 0 adds
            // "Entity cannot be zero".
            if (Request != RequestType.Setup && Entity == 0)
            {
                validater.Append("Entity cannot be zero\n");
            }
            if (DBServer.Length == 0)
            {
                validater.Append("Database Server name/ipaddress cannot be empty\n");
            }
            if (DBNamespace.Length == 0)
            {
                validater.Append("Database directory cannot be empty\n");
            }
            if (String.IsNullOrEmpty(AppUser))
            {
                validater.Append("Username cannot be empty\n");
            }
            if (DBPort == 0)
            {
                validater.Append("Database port cannot be 0");
            }
            if (validater.Length > 0)
            {
                throw new ArgumentException(validater.ToString());
            }
        }

        /// <summary>
        /// Builds a new descriptor from the current DB fields only. AppUser and AppPassword are not
        /// used here.
        /// </summary>
        public Quatezo.Data.Database GetDatabase()
        {
            Quatezo.Data.Database newDB = new Quatezo.Data.Database();
            newDB.Server = DBServer;
            newDB.Port = DBPort;
            newDB.Directory = DBNamespace;
            newDB.UserName = DBUser;
            newDB.Password = DBPassword;
            return newDB;
        }

        /// <summary>
        /// UpdateDbConnection is called twice: first with the settings passed in, then with this
        /// instance's fields, so the instance's values are the last ones applied. Entity and
        /// AppUser come from this instance in both calls.
        /// </summary>
        internal CreditCardPostingBL CreateBusinessObject(Properties.Settings setting)
        {
            CreditCardPostingBL bl = new CreditCardPostingBL();
            bl.UpdateDbConnection(
                setting.DBServer,
                setting.DBPort, setting.DBNamespace, setting.DBUser, setting.DBPwd, setting.AppUser, Entity);
            bl.UpdateDbConnection(DBServer, DBPort, DBNamespace, DBUser, DBPassword, AppUser, Entity);
            bl.IntegratedMode = EliteMode;
            // The comm connection is set up, and bl.UseComm assigned, only inside this branch.
            // When UseComm is false, neither happens.
            if (UseComm)
            {
                String password = AppPassword;
                // An empty or null AppPassword is replaced by the entity number as text. For
                // example, Entity 42 gives the password "42". The same text is also passed as the
                // entity argument.
                if(String.IsNullOrEmpty(password))
                    password = Convert.ToString(Entity);
                bl.UpdateCommConnection(DBServer, Convert.ToString(DBCommPort), AppUser, 
                    password, Convert.ToString(Entity), 30);
                bl.UseComm = UseComm;
            }
            return bl;
        }

        /// <summary>
        /// When no list was supplied, a one-element array is built from Entity. For example, Entity
        /// 5 gives {"5"}. The array is stored back into Entities, so later calls, and any later
        /// serialization, see the same array.
        /// </summary>
        public string[] GetEntityList()
        {
            if (Entities == null)
                Entities = new string[] { Entity.ToString() };
            return Entities;
        }

    }
}
