/*
 * Loads merchant gateway records and merchant selection records into two in-memory GatewayRecord
 * lists, then answers lookups against those lists. Loading goes one of two ways: through
 * PremierCommDataManager calls that return DataTables, or through plain SELECT queries on the two
 * configured tables. The useComm flag and comm server object given to the constructor are passed
 * on to every PaymentGatewayInfo and PaymentGatewaySelection built here, and each one is given
 * this manager's Database. LoadRecord must run first, because FindGatewaySelection, GetGatewayInfo
 * and GetGatewaySelectionList only scan what it put in the lists.
 */
using System;
using System.Data;
using Quatezo.Data;
using InterSystems.Data.CacheClient;
using System.Text;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Create a list of merchant information and a list of merchant selection.
    /// </summary>
    public class PaymentGatewayManager
    {
        #region Fields

        /// <summary>
        /// Both table names start empty, and LoadRecord throws until both are set, either through a
        /// constructor or through the GatewayTable and GatewaySelectTable properties.
        /// </summary>
        private string _gatewayTableName = string.Empty;
        private string _gatewaySelectTableName = string.Empty;
        /// <summary>
        /// These lists start empty and are filled only by LoadRecord. They are typed as ICacheData,
        /// but the lookup methods cast every item to PaymentGatewayInfo or PaymentGatewaySelection,
        /// so only those types should be added.
        /// </summary>
        private GatewayRecord<ICacheData> _gatewayList = new GatewayRecord<ICacheData>();
        private GatewayRecord<ICacheData> _gatewaySelectionList = new GatewayRecord<ICacheData>();
        private Database _database;
        /// <summary>
        /// Written only by LoadRecord: it is set to false when a load starts and to true only when
        /// that load collected no error message.
        /// </summary>
        private bool _isLoaded = false;
        /// <summary>
        /// Chooses the comm-server path over direct SQL in LoadRecord, and is handed on to created
        /// records. It stays false with the first two constructors.
        /// </summary>
        private bool _useComm;
        private PremierCommServer _premcomm;
        #endregion

        #region Members
        public string GatewayTable
        {
            get { return _gatewayTableName; }
            set { _gatewayTableName = value; }
        }

        public string GatewaySelectTable
        {
            get { return _gatewaySelectTableName; }
            set { _gatewaySelectTableName = value; }
        }

        public GatewayRecord<ICacheData> GatewayList
        {
            get { return _gatewayList; }
            // Replacing a list object here means the next LoadRecord clears and refills the new
            // list, not the old one.
            set { _gatewayList = value; }
        }

        public GatewayRecord<ICacheData> GatwaySelectionList
        {
            get { return _gatewaySelectionList; }
            // LoadRecord clears whatever list object is assigned here.
            set { _gatewaySelectionList = value; }
        }

        public Database Database
        {
            get { return _database; }
            set { _database = value; }
        }

        public bool IsLoaded
        {
            get { return _isLoaded; }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Table names stay empty with this constructor, so LoadRecord throws until both table
        /// properties are set.
        /// </summary>
        public PaymentGatewayManager()
        {
            Database = new Database();
        }

        /// <summary>
        /// Direct SQL mode: _useComm stays false and _premcomm stays null.
        /// </summary>
        public PaymentGatewayManager(Database srcDb, string gatewayTblName, string gatewaySelectTblName)
        {
            Database = srcDb;
            _gatewayTableName = gatewayTblName;
            _gatewaySelectTableName = gatewaySelectTblName;
        }
                
        public PaymentGatewayManager(Database srcDb, string gatewayTblName, string gatewaySelectTblName, bool useComm, PremierCommServer premComm)
        {
            Database = srcDb;
            _gatewayTableName = gatewayTblName;
            _gatewaySelectTableName = gatewaySelectTblName;
            _useComm = useComm;
            _premcomm = premComm;
        }
        #endregion

        /// <summary>
        /// Overrides the default database connection
        /// </summary>
        /// <param name="server">Server name to connect</param>
        /// <param name="port">Port number</param>
        /// <param name="directory">Path and directory of the namespace on the server</param>
        /// <param name="dbuser">Database login name</param>
        /// <param name="dbpassword">Database login password</param>
        /// <param name="appuser">Application user name for auditing</param>
        /// <param name="entity">Entity id to record in database</param>
        public void UpdateDbConnection(string server, int port, string directory, string dbuser, string dbpassword, string appuser, int entity)
        {
            if (_database == null)
            {
                // A Database is created when missing, so the assignments below always have a
                // target.
                _database = new Database();
            }
            // Only non-empty strings and non-zero numbers override the current settings. For
            // example, port 0 keeps the existing port, and an empty password keeps the existing
            // password. This means a setting cannot be cleared to empty or zero through this
            // method.
            if (!string.IsNullOrEmpty(server))
            {
                _database.Server = server;
            }
            if (port != 0)
            {
                _database.Port = port;
            }
            if (!string.IsNullOrEmpty(dbuser))
            {
                _database.UserName = dbuser;
            }
            if (!string.IsNullOrEmpty(dbpassword))
            {
                _database.Password = dbpassword;
            }
            if (!string.IsNullOrEmpty(directory))
            {
                _database.Directory = directory;
            }
            if (entity != 0)
            {
                _database.Entity = entity;
            }
            if (!string.IsNullOrEmpty(appuser))
            {
                _database.AppUser = appuser;
            }
        }
        /// <summary>
        /// Load merchant information and merchant selection from the database
        /// </summary>
        public void LoadRecord()
        {
            // Both checks run before the lists are cleared, so a bad setup leaves any earlier load
            // untouched.
            if (Database == null)
            {
                throw new InvalidRecordException("Database information is invalid");
            }
            if (_gatewayTableName.Length == 0 || _gatewaySelectTableName.Length == 0)
            {
                throw new InvalidRecordException("Merchant table names are not specified");
            }
            // Holds the message of a caught error; a non-empty value at the end becomes an
            // InvalidRecordException.
            string result = string.Empty;
            // Both lists are cleared before loading starts, so after a failure the lists may be
            // partly filled; IsLoaded is true only after a load without errors.
            _gatewayList.DataSource.Clear();
            _gatewaySelectionList.DataSource.Clear();
            _isLoaded = false;
            try
            {
                if (_useComm)
                {
                    #region Communication With ClientCCGWServer
                    try
                    {
                        // The using block disposes the first table. Each row becomes a
                        // PaymentGatewayInfo, and its Database is set only after the row values
                        // are loaded.
                        using (DataTable dt = PremierCommDataManager.CommGetDataAsDataTable(PremierCommDataManager.OperationType.DT_CCPROCESSSETTING, this._premcomm, string.Empty, string.Empty))
                        {
                            if (dt != null && dt.Rows.Count > 0)
                            {
                                foreach (DataRow dr in dt.Rows)
                                {
                                    PaymentGatewayInfo pginfo = new PaymentGatewayInfo(_gatewayTableName, _useComm, _premcomm);
                                    pginfo.LoadRecordFromDataTable(dr);
                                    pginfo.Database = Database;
                                    _gatewayList.DataSource.Add(pginfo);
                                }
                            }
                        }
                        // This table is not in a using block, so the finally below disposes it,
                        // even when building a record throws.
                        DataTable dtgateWaySelection = PremierCommDataManager.CommGetDataAsDataTable(PremierCommDataManager.OperationType.DT_CCGATEWAYSELECTION, this._premcomm, string.Empty, string.Empty);
                        try
                        {
                            if (dtgateWaySelection != null && dtgateWaySelection.Rows.Count > 0)
                            {
                                foreach (DataRow dr in dtgateWaySelection.Rows)
                                {
                                    PaymentGatewaySelection pgs = new PaymentGatewaySelection(_gatewaySelectTableName, _useComm, _premcomm);
                                    pgs.LoadRecordFromDataTable(dr);
                                    pgs.Database = Database;
                                    _gatewaySelectionList.DataSource.Add(pgs);
                                }
                            }
                        }
                        finally
                        {
                            if (dtgateWaySelection != null)
                            {
                                dtgateWaySelection.Dispose();
                            }
                        }
                    }
                    catch(Exception exp)
                    {
                        // Rows added before the failure stay in the lists. If the first call
                        // fails, the selection call is never made.
                        result = exp.Message;
                    }
                    #endregion
                }
                else
                {
                    #region Connect Database To Get "PaymentGatewayInfo" & "PaymentGatewaySelection" by Sql-Query
                    using (CacheConnection conn = Database.GetConnection())
                    {
                        CacheCommand cmd1 = conn.CreateCommand();
                        StringBuilder sqlString = new StringBuilder();

                        // The table name is put into the SQL text as it stands, so it must be a
                        // valid table identifier.
                        sqlString.AppendFormat("SELECT * FROM {0}", _gatewayTableName);
                        cmd1.CommandText = sqlString.ToString();
                        cmd1.CommandType = CommandType.Text;

                        // Setting Length to 0 empties the builder so it can be reused for the
                        // second query.
                        sqlString.Length = 0;
                        CacheCommand cmd2 = conn.CreateCommand();
                        sqlString.AppendFormat("SELECT * FROM {0}", this._gatewaySelectTableName);
                        cmd2.CommandText = sqlString.ToString();
                        cmd2.CommandType = CommandType.Text;

                        try
                        {
                            // Both commands share this one connection. The second reader opens
                            // only after the first reader is disposed.
                            conn.Open();

                            // Both readers loop over every row, so every record is loaded.
                            using (CacheDataReader cdr1 = cmd1.ExecuteReader(CommandBehavior.Default))
                            {
                                while (cdr1.Read())
                                {
                                    PaymentGatewayInfo pginfo = new PaymentGatewayInfo(_gatewayTableName);
                                    pginfo.LoadRecordFromReader(cdr1);
                                    pginfo.Database = Database;
                                    _gatewayList.DataSource.Add(pginfo);
                                }
                                cdr1.Close();
                            }
                            using (CacheDataReader cdr2 = cmd2.ExecuteReader(CommandBehavior.Default))
                            {
                                while (cdr2.Read())
                                {
                                    PaymentGatewaySelection pgs = new PaymentGatewaySelection(_gatewaySelectTableName);
                                    pgs.LoadRecordFromReader(cdr2);
                                    pgs.Database = Database;
                                    _gatewaySelectionList.DataSource.Add(pgs);
                                }
                                cdr2.Close();
                            }
                        }
                        catch (CacheException cacheExp)
                        {
                            // Cache errors and all other errors are both turned into a message.
                            // The finally closes the connection either way.
                            result = cacheExp.Message;
                        }
                        catch (Exception exp)
                        {
                            result = exp.Message;
                        }
                        finally
                        {
                            conn.Close();
                        }
                    }
                    #endregion
                }
            }
            catch (Exception)
            {
                // Errors raised outside the inner handlers, such as from GetConnection, pass up
                // unchanged, and IsLoaded stays false.
                throw;
            }
            // For example, if the selection query fails after three gateway rows were read, the
            // three rows stay in the list, IsLoaded is false and an exception is thrown.
            _isLoaded = result.Length == 0;
            if (result.Length > 0)
            {
                throw new InvalidRecordException(result);
            }
        }
        /// <summary>
        /// Return the merchant selection object base on the entity id, username or computer name
        /// </summary>
        /// <param name="entity">Entity id to find</param>
        /// <param name="userName">Username to find</param>
        /// <param name="systemId">Computer name to find</param>
        /// <returns>PaymentGatewaySelection object found or null</returns>
        public PaymentGatewaySelection FindGatewaySelection(int entity, string userName, string systemId)
        {
            PaymentGatewaySelection gs = null;
            // This only checks that the list object exists. An empty list after a failed load
            // passes this check.
            if (GatewayList == null)
            {
                throw new InvalidOperationException("Please call LoadRecord before calling this method");
            }
            // The first selection in load order that matches any one of the three keys wins. For
            // example, with entity 5 and user "bob", a row with Entity 5 and UserName "ann"
            // matches.
            foreach (PaymentGatewaySelection curgs in _gatewaySelectionList.DataSource)
            {
                if (curgs.Entity.Equals(entity) || curgs.UserName.Equals(userName) || curgs.SystemId.Equals(systemId))
                {
                    gs = curgs;
                    // The shared list item itself is changed here, so the caller gets the same
                    // object that stays in the list.
                    gs.Database = Database;
                    gs.TableName = _gatewaySelectTableName;
                    break;
                }
            }
            // Fallback when nothing matches: if exactly one gateway exists, a new unsaved
            // selection carrying that gateway's merchant code is returned. With zero gateways or
            // two or more, the result is null.
            if (gs == null && GatewayList.DataSource.Count == 1)
            {
                gs = new PaymentGatewaySelection(_gatewaySelectTableName);
                gs.MerchantCode = ((PaymentGatewayInfo)GatewayList.DataSource[0]).MerchantCode;
                gs.Database = Database;
            }
            return gs;
        }
        /// <summary>
        /// Return the merchant information object that match the merchant code in the merchant selection
        /// </summary>
        public PaymentGatewayInfo GetGatewayInfo(PaymentGatewaySelection gs)
        {
            // A linear scan that returns the first gateway whose MerchantCode equals the
            // selection's, or null. The gs argument must not be null.
            foreach (PaymentGatewayInfo gwinfo in _gatewayList.DataSource)
            {
                if (gs.MerchantCode.Equals(gwinfo.MerchantCode))
                {
                    return gwinfo;
                }
            }
            return null;
        }

        /// <summary>
        /// Builds a new GatewayRecord that holds the loaded selection objects themselves, not
        /// copies, for one merchant code. Its SelectedIndex is -1, and an empty result means no
        /// match.
        /// </summary>
        public GatewayRecord<ICacheData> GetGatewaySelectionList(string merchantCode)
        {
            GatewayRecord<ICacheData> gwrec = new GatewayRecord<ICacheData>();
            if (_gatewaySelectionList != null)
            {
                foreach (PaymentGatewaySelection selectedGw in _gatewaySelectionList.DataSource)
                {
                    if (selectedGw.MerchantCode.Equals(merchantCode))
                    {
                        gwrec.DataSource.Add(selectedGw);
                    }
                }
            }
            return gwrec;
        }
        /// <summary>
        /// Create a new merchant information with default table name
        /// </summary>
        public PaymentGatewayInfo CreateNewGatewayInfo()
        {
            // The new object carries this manager's comm settings and Database. It is not added to
            // GatewayList, so a later LoadRecord is needed to see it there after saving.
            PaymentGatewayInfo pginfo = new PaymentGatewayInfo(_gatewayTableName,_useComm,_premcomm);
            pginfo.Database = Database;
            return pginfo;
        }
        /// <summary>
        /// Create a new merchant selection with default table name
        /// </summary>
        public PaymentGatewaySelection CreateNewGatewaySelection()
        {
            // As with CreateNewGatewayInfo, the result is not added to the selection list.
            PaymentGatewaySelection pgs = new PaymentGatewaySelection(_gatewaySelectTableName, _useComm, _premcomm);
            pgs.Database = Database;
            return pgs;
        }

    }
}
