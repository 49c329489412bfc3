/*
 * Holds one merchant registration record for card processing and moves it between memory and a
 * table, either through direct SQL over a Caché connection or through a comm server. Field values
 * live in a working MerchantData copy, and a cloned snapshot of it is taken at construction, after
 * each load and after each successful save. IsModified compares the working copy against that
 * snapshot, and Reset restores from it. The record id decides the route: an empty id makes
 * SaveRecord insert and makes DeleteRecord refuse, while a non-empty id makes SaveRecord update
 * and lets DeleteRecord remove the row. A successful delete clears the object back to a new, empty
 * record.
 */
using System;
using System.Text;
using System.Data;
using System.Diagnostics;

using MedicsAppDataProv;
using InterSystems.Data.CacheClient;

using Quatezo.Data;

namespace Quatezo.CreditCardProcess {
    /// <summary>
    /// Records are ordered and displayed by merchant code, and their persistence route is fixed
    /// when the object is constructed.
    /// </summary>
    public class PaymentGatewayInfo : ICacheData,IComparable {
        /// <summary>
        /// Plain bag of the ten merchant fields, so that the working values and the snapshot can be
        /// copied and compared as a whole.
        /// </summary>
        internal class MerchantData : ICloneable {
            public string _merchantId = string.Empty;
            public string _regKey = string.Empty;
            public string _merchantName = string.Empty;
            public string _merchantAdd1 = string.Empty;
            public string _merchantAdd2 = string.Empty;
            public string _merchantCity = string.Empty;
            public string _merchantState = string.Empty;
            public string _merchantZip = string.Empty;
            public string _merchantPhone = string.Empty;
            public string _merchantCode = string.Empty;
            #region ICloneable Members

            /// <summary>
            /// Builds a field-by-field copy so that later edits to the working data never reach the
            /// snapshot. A null field is skipped, so the clone keeps its string.Empty default
            /// there.
            /// </summary>
            public object  Clone() {
                MerchantData data = new MerchantData();
                if (_merchantAdd1 != null) {
                    data._merchantAdd1 = string.Copy(_merchantAdd1);
                }
                if (_merchantAdd2 != null) {
                    data._merchantAdd2 = string.Copy(_merchantAdd2);
                }
                if(_merchantCity != null) {
                    data._merchantCity = string.Copy(_merchantCity);
                }
                if(_merchantCode != null) {
                    data._merchantCode = string.Copy(_merchantCode);
                }
                if (_merchantId != null) {
                    data._merchantId = string.Copy(_merchantId);
                }
                if (_merchantName != null) {
                    data._merchantName = string.Copy(_merchantName);
                }
                if (_merchantPhone != null) {
                    data._merchantPhone = string.Copy(_merchantPhone);
                }
                if (_merchantState != null) {
                    data._merchantState = string.Copy(_merchantState);
                }
                if (_merchantZip != null) {
                    data._merchantZip = string.Copy(_merchantZip);
                }
                if (_regKey != null) {
                    data._regKey = string.Copy(_regKey);
                }
                return data;
            }

            #endregion
            /// <summary>
            /// Two instances are equal when all ten fields match by ordinal string comparison. The
            /// static string.Equals treats two nulls as equal and a null and a value as different.
            /// </summary>
            public override bool Equals(object obj) {
                if (obj == null || GetType () != obj.GetType ()) {
                    return false;
                }
                // object.Equals here is reference equality, so comparing an instance with itself
                // returns true without checking any field.
                if (base.Equals(obj)) {
                    return true;
                } else {
                    MerchantData md = (MerchantData)obj;
                    return (
                            string.Equals(md._merchantAdd1, this._merchantAdd1) &&
                            string.Equals(md._merchantAdd2, this._merchantAdd2) &&
                            string.Equals(md._merchantCity, this._merchantCity) &&
                            string.Equals(md._merchantState, this._merchantState) &&
                            string.Equals(md._merchantZip, this._merchantZip) &&
                            string.Equals(md._merchantPhone, this._merchantPhone) &&
                            string.Equals(md._merchantCode, this._merchantCode) &&
                            string.Equals(md._merchantId, this._merchantId) &&
                            string.Equals(md._merchantName, this._merchantName) &&
                            string.Equals(md._regKey, this._regKey)
                            );
                }
            }
            /// <summary>
            /// Hashes the merchant code only. This agrees with Equals, because two equal instances
            /// always share the same code.
            /// </summary>
            public override int GetHashCode() {
                return _merchantCode.GetHashCode();
            }
        }
        /// <summary>
        /// Working values that the public properties read and write.
        /// </summary>
        private MerchantData _data;
        /// <summary>
        /// Snapshot of the last loaded or saved state, used by IsModified and Reset. It is replaced
        /// only by a fresh clone, never by _data itself.
        /// </summary>
        private MerchantData _origData;

        /// <summary>
        /// An empty record id marks a record that is not saved or was deleted. It decides between INSERT
        /// and UPDATE and blocks deletion.
        /// </summary>
        private string _recordId = string.Empty;

        private Database _database;
        private string _tableName;
        /// <summary>
        /// Only the three-argument constructor sets these two. The other constructors leave
        /// _useComm false, so their saves and deletes go through SQL on the given Database.
        /// </summary>
        private Boolean _useComm;
        private PremierCommServer _premcomm;

        #region public properties
        /// <summary>
        /// Each property reads or writes _data directly, with no validation. A change shows up in
        /// IsModified at once and is undone by Reset.
        /// </summary>
        public String MerchantCode {
            get {
                return _data._merchantCode;
            }
            set {
                _data._merchantCode = value;
            }
        }

        public String MerchantId {
            get {
                return _data._merchantId;
            }
            set {
                _data._merchantId = value;
            }
        }

        public String RegKey {
            get {
                return _data._regKey;
            }
            set {
                _data._regKey = value;
            }
        }

        public String MerchantName {
            get {
                return _data._merchantName;
            }
            set {
                _data._merchantName = value;
            }
        }

        public String MerchantAddress1 {
            get {
                return _data._merchantAdd1;
            }
            set {
                _data._merchantAdd1 = value;
            }
        }

        public String MerchantAddress2 {
            get {
                return _data._merchantAdd2;
            }
            set {
                _data._merchantAdd2 = value;
            }
        }

        public String MerchantCity {
            get {
                return _data._merchantCity;
            }
            set {
                _data._merchantCity = value;
            }
        }

        public String MerchantState {
            get {
                return _data._merchantState;
            }
            set {
                _data._merchantState = value;
            }
        }

        public String MerchantZip {
            get {
                return _data._merchantZip;
            }
            set {
                _data._merchantZip = value;
            }
        }

        public String MerchantPhone {
            get {
                return _data._merchantPhone;
            }
            set {
                _data._merchantPhone = value;
            }
        }

        /// <summary>
        /// Database class
        /// </summary>
        public Database Database {
            get {
                return _database;
            }
            set {
                _database = value;
            }
        }

        /// <summary>
        /// Merchant Registration table name
        /// </summary>
        public String TableName {
            get {
                return _tableName;
            }
            set {
                _tableName = value;
            }
        }
        #endregion

        #region public functions

        /// <summary>
        /// Constructor
        /// </summary>
        public PaymentGatewayInfo() {
            // The parameterless constructor leaves TableName null, so TableName must be assigned
            // before GetSaveCommand, SaveRecord or DeleteRecord runs.
            Initialize ();
        }

        /// <summary>
        /// Clears the id and takes a snapshot equal to the empty working data, so a fresh object
        /// reports IsNew true and IsModified false. DeleteRecord also calls this to clear the
        /// object after a delete.
        /// </summary>
        private void Initialize() {
            _recordId = string.Empty;
            _data = new MerchantData ();
            _origData = (MerchantData)_data.Clone();
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="tablename">merchant registration table name</param>
        public PaymentGatewayInfo(String tablename) {
            TableName = tablename;
            Initialize();
        }

        /// <summary>
        /// Setting usecomm true sends SaveRecord and DeleteRecord through premcomm instead of the
        /// Database they are given.
        /// </summary>
        public PaymentGatewayInfo(String tablename,Boolean usecomm, PremierCommServer premcomm) {
            TableName = tablename;
            _useComm = usecomm;
            _premcomm = premcomm;
            Initialize ();
        }

        /// <summary>
        /// Determines if the current data is valid
        /// </summary>
        /// <exception cref="InvalidRecordException">thrown when the data is invalid</exception>
        public void ValidateRecord() {
            // The checks run in the order id, key, code, and the first empty or null one throws.
            // The other seven fields may be empty.
            if (string.IsNullOrEmpty(MerchantId)) {
                throw new InvalidRecordException("Merchant id is required");
            }
            if (string.IsNullOrEmpty(RegKey)) {
                throw new InvalidRecordException("Registration key is required");
            }
            if (string.IsNullOrEmpty(MerchantCode)) {
                throw new InvalidRecordException("Merchant code is required");
            }
        }

        /// <summary>
        /// The command is used through IDbCommand to create a provider parameter. A null value is
        /// stored as an empty string, so a null property is written as "" rather than as NULL.
        /// </summary>
        private static void AddParameter(CacheCommand command, object value) {
            IDbCommand dbCommand = command;
            IDbDataParameter parameter = dbCommand.CreateParameter();
            parameter.Value = value ?? string.Empty;
            dbCommand.Parameters.Add(parameter);
        }

        /// <summary>
        /// The statements use positional ? markers, so the order here must match the column order
        /// in the INSERT and UPDATE text. The record id, when present, is appended last to fill the
        /// WHERE marker.
        /// </summary>
        private void AddMerchantParameters(CacheCommand command, Boolean withRecordId) {
            AddParameter(command, MerchantId);
            AddParameter(command, RegKey);
            AddParameter(command, MerchantName);
            AddParameter(command, MerchantAddress1);
            AddParameter(command, MerchantAddress2);
            AddParameter(command, MerchantCity);
            AddParameter(command, MerchantState);
            AddParameter(command, MerchantZip);
            AddParameter(command, MerchantPhone);
            AddParameter(command, MerchantCode);
            if (withRecordId) {
                AddParameter(command, _recordId);
            }
        }
       
        /// <summary>
        /// produce the command for inserting and updating this record to the database
        /// </summary>
        /// <param name="cacheConnect"><see cref="CacheConnection"/>connection used to create the command</param>
        public CacheCommand GetSaveCommand(CacheConnection cacheConnect) {
            // validate the record to be saved
            ValidateRecord();
            // Validation and the table-name check run before the connection is examined, so an
            // invalid record throws even when cacheConnect is null.
            if (TableName.Length == 0) {
                throw new InvalidRecordException("Merchant registration table name is not specified");
            }

            CacheCommand cmd = null;

            // With a null connection no command is built and the method returns null. The command
            // is only prepared: it is not executed, the connection is not opened, and neither the
            // id nor the snapshot is changed.
            if (cacheConnect != null) {
                cmd = cacheConnect.CreateCommand();

                StringBuilder sbsql = new StringBuilder ();
                // Insert is chosen for a record with no id, and update otherwise. The same flag
                // decides whether AddMerchantParameters appends the id for the WHERE clause.
                Boolean isnew = IsNew ();
                if (isnew) {
                    sbsql.AppendFormat ("INSERT INTO {0}" +
                        "(MERCHANTID,REGKEY,MERCHANTNAME,MERCHANTADDRESS1,MERCHANTADDRESS2,MERCHANTCITY,MERCHANTSTATE,MERCHANTZIP,MERCHANTPHONE,MERCHANTCODE) " +
                        "VALUES(?,?,?,?,?,?,?,?,?,?)",
                        TableName);
                } else {
                    sbsql.AppendFormat("UPDATE {0} SET " +
                        "MERCHANTID=?,REGKEY=?,MERCHANTNAME=?,MERCHANTADDRESS1=?," +
                        "MERCHANTADDRESS2=?,MERCHANTCITY=?,MERCHANTSTATE=?,MERCHANTZIP=?," +
                        "MERCHANTPHONE=?,MERCHANTCODE=? "+
                        "WHERE %ID =?", 
                        TableName
                        );
                }
                cmd.CommandText = sbsql.ToString();
                cmd.CommandType = CommandType.Text;
                // Ten parameters fill an INSERT, and eleven fill an UPDATE, the last one matching
                // %ID.
                AddMerchantParameters(cmd, !isnew);
            }
            return cmd;
        }
        /// <summary>
        /// load record from a datareader to this object
        /// </summary>
        /// <param name="cdr"></param>
        public void LoadRecordFromReader(CacheDataReader cdr) {
            // A null reader leaves the object unchanged. A column that is null or DBNull also
            // keeps its current value instead of being cleared, so loading into an object that
            // already holds data can mix the old and new values.
            if (cdr != null) {
                //%ID
                if ((cdr["ID"] != null) && !Convert.IsDBNull(cdr["ID"])) {
                    // Reading an ID turns the object into an existing record, so a later
                    // SaveRecord updates it instead of inserting.
                    _recordId = Convert.ToString(cdr["ID"]);
                }
                // merchant id
                if ((cdr["MERCHANTID"] != null) && !Convert.IsDBNull(cdr["MERCHANTID"])) {
                    // The direct cast requires the column to hold a string. A value of any other
                    // type throws InvalidCastException.
                    MerchantId = (String)cdr["MERCHANTID"];
                }
                // reg key
                if ((cdr["REGKEY"] != null) && !Convert.IsDBNull(cdr["REGKEY"])) {
                    RegKey = (String)cdr["REGKEY"];
                }
                // merchant name
                if ((cdr["MERCHANTNAME"] != null) && !Convert.IsDBNull(cdr["MERCHANTNAME"])) {
                    MerchantName = (String)cdr["MERCHANTNAME"];
                }
                // merchant add1
                if ((cdr["MERCHANTADDRESS1"] != null) && !Convert.IsDBNull(cdr["MERCHANTADDRESS1"])) {
                    MerchantAddress1 = (String)cdr["MERCHANTADDRESS1"];
                }
                // merchant add2
                if ((cdr["MERCHANTADDRESS2"] != null) && !Convert.IsDBNull(cdr["MERCHANTADDRESS2"])) {
                    MerchantAddress2 = (String)cdr["MERCHANTADDRESS2"];
                }
                // merchant city
                if ((cdr["MERCHANTCITY"] != null) && !Convert.IsDBNull(cdr["MERCHANTCITY"])) {
                    MerchantCity = (String)cdr["MERCHANTCITY"];
                }
                // merchant state
                if ((cdr["MERCHANTSTATE"] != null) && !Convert.IsDBNull(cdr["MERCHANTSTATE"])) {
                    MerchantState = (String)cdr["MERCHANTSTATE"];
                }
                // merchant zip
                if ((cdr["MERCHANTZIP"] != null) && !Convert.IsDBNull(cdr["MERCHANTZIP"])) {
                    MerchantZip = (String)cdr["MERCHANTZIP"];
                }
                // merchant phone
                if ((cdr["MERCHANTPHONE"] != null) && !Convert.IsDBNull(cdr["MERCHANTPHONE"])) {
                    MerchantPhone = (String)cdr["MERCHANTPHONE"];
                }
                // merchant code
                if ((cdr["MERCHANTCODE"] != null) && !Convert.IsDBNull(cdr["MERCHANTCODE"])) {
                    MerchantCode = (String)cdr["MERCHANTCODE"];
                }
                // The snapshot is retaken after all the fields are read, so IsModified reports
                // false right after a load.
                _origData = (MerchantData) _data.Clone();
            }
        }
        /// <summary>
        /// Load value from <see cref="DataRow"/> to this object
        /// </summary>
        /// <remarks>This method should be used when for some reason we can't use the database connection to read into cachedatareader</remarks>
        /// <param name="dr">datarow to load </param>
        public void LoadRecordFromDataTable(DataRow dr) {
            // This mirrors LoadRecordFromReader for a DataRow and applies the same rules: null and
            // DBNull values are skipped and the snapshot is retaken at the end. Indexing a column
            // that the row's table does not have throws ArgumentException.
            if (dr != null) {
                //%ID
                if ((dr["ID"] != null) && !Convert.IsDBNull(dr["ID"])) {
                    _recordId = Convert.ToString(dr["ID"]);
                }
                // merchant id
                if ((dr["MERCHANTID"] != null) && !Convert.IsDBNull(dr["MERCHANTID"])) {
                    MerchantId = (String)dr["MERCHANTID"];
                }
                // reg key
                if ((dr["REGKEY"] != null) && !Convert.IsDBNull(dr["REGKEY"])) {
                    RegKey = (String)dr["REGKEY"];
                }
                // merchant name
                if ((dr["MERCHANTNAME"] != null) && !Convert.IsDBNull(dr["MERCHANTNAME"])) {
                    MerchantName = (String)dr["MERCHANTNAME"];
                }
                // merchant add1
                if ((dr["MERCHANTADDRESS1"] != null) && !Convert.IsDBNull(dr["MERCHANTADDRESS1"])) {
                    MerchantAddress1 = (String)dr["MERCHANTADDRESS1"];
                }
                // merchant add2
                if ((dr["MERCHANTADDRESS2"] != null) && !Convert.IsDBNull(dr["MERCHANTADDRESS2"])) {
                    MerchantAddress2 = (String)dr["MERCHANTADDRESS2"];
                }
                // merchant city
                if ((dr["MERCHANTCITY"] != null) && !Convert.IsDBNull(dr["MERCHANTCITY"])) {
                    MerchantCity = (String)dr["MERCHANTCITY"];
                }
                // merchant state
                if ((dr["MERCHANTSTATE"] != null) && !Convert.IsDBNull(dr["MERCHANTSTATE"])) {
                    MerchantState = (String)dr["MERCHANTSTATE"];
                }
                // merchant zip
                if ((dr["MERCHANTZIP"] != null) && !Convert.IsDBNull(dr["MERCHANTZIP"])) {
                    MerchantZip = (String)dr["MERCHANTZIP"];
                }
                // merchant phone
                if ((dr["MERCHANTPHONE"] != null) && !Convert.IsDBNull(dr["MERCHANTPHONE"])) {
                    MerchantPhone = (String)dr["MERCHANTPHONE"];
                }
                // merchant code
                if ((dr["MERCHANTCODE"] != null) && !Convert.IsDBNull(dr["MERCHANTCODE"])) {
                    MerchantCode = (String)dr["MERCHANTCODE"];
                }
                // The snapshot is taken only when a row was supplied. A null row leaves both the
                // data and the snapshot as they were.
                _origData = (MerchantData)_data.Clone();
            }
        }
        /// <summary>
        /// Check if it's a new record or an existing record
        /// </summary>
        public Boolean IsNew() {
            // True until a load reads an ID or a save succeeds, and again after a delete.
            return string.IsNullOrEmpty(_recordId);
        }

        /// <summary>
        /// Saves the data to the table if they have been modified or inserts new information
        /// </summary>
        /// <param name="database"><see cref="Database"/>connection</param>
        /// <returns>true on success, false on failure</returns>
        /// <exception cref="InvalidRecordException">thrown when the data is invalid or when there was an error during the operation</exception>
        public Boolean SaveRecord(Database database) {
            #region code validation
            // All three preconditions are checked before any work starts. A null database throws
            // even on the comm route, which does not use it.
            if (database == null) {
                throw new InvalidRecordException("Database information is invalid");
            }
            if (TableName.Length == 0) {
                throw new InvalidRecordException("Merchant registration table name is not specified");
            }

            ValidateRecord();
            #endregion


            Boolean result = false;
            String msg = string.Empty;
            // The new-or-existing decision is captured once, so the statement choice and the id
            // assignment after success both rely on the same answer.
            Boolean isnew = IsNew ();
            string iResult = string.Empty;
            StringBuilder sbParam = new StringBuilder ();
                // On the comm route the record travels as a single tab-separated string instead of
                // as SQL parameters.
                if (_useComm) {
                    try {
                        
                        // The fields are joined in the same order as the SQL columns, with no tab
                        // after the last one. For example, id M42, key K1, seven empty fields and
                        // code C7 give "M42\tK1\t\t\t\t\t\t\t\tC7".
                        sbParam.Append(MerchantId.ToString() + "\t");
                        sbParam.Append(RegKey.ToString() + "\t");
                        sbParam.Append(MerchantName.ToString() + "\t");
                        sbParam.Append(MerchantAddress1.ToString() + "\t");
                        sbParam.Append(MerchantAddress2.ToString() + "\t");
                        sbParam.Append(MerchantCity.ToString() + "\t");
                        sbParam.Append(MerchantState.ToString() + "\t");
                        sbParam.Append(MerchantZip.ToString() + "\t");
                        sbParam.Append(MerchantPhone.ToString() + "\t");
                        sbParam.Append(MerchantCode.ToString());

                        // For an update, a tab and the record id are appended as an eleventh
                        // field, so the receiver can locate the existing record.
                        if (!isnew) {
                            sbParam.Append("\t");
                            sbParam.Append(_recordId.ToString());
                        }

                        // The operation type alone tells the comm server whether to insert or
                        // update. The parameter string differs only by the trailing id.
                        if (isnew) {
                            iResult = PremierCommDataManager.CommGetDataAsString(PremierCommDataManager.OperationType.D_CCPROCESSINSERT, _premcomm, string.Empty, sbParam.ToString());
                        } else {
                            iResult = PremierCommDataManager.CommGetDataAsString(PremierCommDataManager.OperationType.D_CCPROCESSUPDATE, _premcomm, string.Empty, sbParam.ToString());
                        }


                        // Because && binds tighter than ||, the reply counts as a failure when it
                        // contains a '|' and "ERROR" starts at index 1, or when TryParseToInt
                        // gives a value below 1. For example, "|ERROR|..." fails because of the
                        // first test, while any reply is accepted only if its parsed value is at
                        // least 1.
                        if ((PremierCommDataManager.CharOccurs(iResult, '|') > 0) && (iResult.IndexOf("ERROR") == 1) || PremierCommDataManager.TryParseToInt(iResult) < 1) {
                            result = false;
                        } else {
                            result = true;
                        }

                        if (result) {
                            if (isnew) {
                                // After a successful insert the id is built as the code, "||",
                                // then the merchant id. For example, code C7 and id M42 give
                                // "C7||M42". This makes IsNew false, so the next save takes the
                                // update branch with that value.
                                _recordId = MerchantCode + "||" + MerchantId;
                            }
                        }

                    } catch (Exception ex) {
                        // Any exception on the comm route is traced and turned into a message, and
                        // that message is rethrown below as InvalidRecordException. A failure
                        // reported only through the reply makes the method return false instead of
                        // throwing.
                        StringBuilder sb = new StringBuilder();
                        if (isnew) {
                            sb.AppendLine("Cannot add this merchant information record");
                        } else {
                            sb.AppendLine("Cannot update this merchant information record");
                        }
                        sb.AppendFormat("Error Message\n{0}",ex.Message);
                        msg = sb.ToString ();
                        Trace.WriteLine("PaymentGatewayInfo:SaveRecord()");
                        Trace.WriteLine(ex.Message);
                        Trace.WriteLineIf(ex.StackTrace != null, ex.StackTrace);
                    }
                } else {

                    // The using blocks dispose of the command and the connection even when an
                    // exception escapes the catch blocks.
                    using (CacheConnection connection = database.GetConnection()) {
                        using (CacheCommand command = connection.CreateCommand()) {
                            StringBuilder sbsql = new StringBuilder();
                            if (isnew) {
                                sbsql.AppendFormat("INSERT INTO {0}" +
                                    "(MERCHANTID,REGKEY,MERCHANTNAME,MERCHANTADDRESS1,MERCHANTADDRESS2,MERCHANTCITY,MERCHANTSTATE,MERCHANTZIP,MERCHANTPHONE,MERCHANTCODE) " +
                                    "VALUES(?,?,?,?,?,?,?,?,?,?)",
                                    TableName);
                            } else {
                                sbsql.AppendFormat("UPDATE {0} SET " +
                                    "MERCHANTID=?,REGKEY=?,MERCHANTNAME=?,MERCHANTADDRESS1=?," +
                                    "MERCHANTADDRESS2=?,MERCHANTCITY=?,MERCHANTSTATE=?,MERCHANTZIP=?," +
                                    "MERCHANTPHONE=?,MERCHANTCODE=? " +
                                    "WHERE %ID =?",
                                    TableName
                                    );
                            }
                            command.CommandText = sbsql.ToString();
                            command.CommandType = CommandType.Text;
                            AddMerchantParameters(command, !isnew);
                            try {
                                // The connection is opened inside the try, so a failure to open is
                                // reported through msg like any other error, and the finally block
                                // still closes it.
                                connection.Open();
                                int rowsAffected = command.ExecuteNonQuery();
                                // Any nonzero row count counts as success. Zero rows, for example
                                // an update whose id matches nothing, returns false without
                                // throwing.
                                result = (rowsAffected != 0);
                                // set the id
                                if (result) {
                                    if (isnew) {
                                        // generate a new recordid
                                        _recordId = MerchantCode + "||" + MerchantId;
                                    }
                                }
                            } catch (CacheException cacheex) {
                                StringBuilder sb = new StringBuilder();
                                if (isnew) {
                                    sb.AppendLine("Cannot add this merchant information record");
                                } else {
                                    sb.AppendLine("Cannot update this merchant information record");
                                }
                                sb.AppendFormat("Error Message\n{0}", cacheex.Message);
                                msg = sb.ToString();
                            } catch (Exception ex) {
                                msg = ex.Message;
                            } finally {
                                connection.Close();
                            }
                        }
                    }
                }
            // The error check comes before the snapshot step, so a failed save never marks the
            // data as saved.
            if (msg.Length > 0) {
                throw new InvalidRecordException(msg);
            }
            // Only a successful save refreshes the snapshot, which makes IsModified false until
            // the next edit.
            if (result) {
                _origData = (MerchantData) _data.Clone();
            }
            return result;
        }
         /// <summary>
        /// /check whether merchant information has been modified
        /// </summary>
        /// <returns><see cref="Boolean"/> true if modified, false if not</returns>
        public Boolean IsModified() {
            if (_origData == null) {
                return false;
            }
            // The working data is compared with the snapshot field by field, so setting a field
            // back to its original value counts as unmodified.
            return !_data.Equals(_origData);

        }

        /// <summary>
        /// Delete record from database
        /// </summary>
        /// <param name="database"><see cref="Database"/>database connection</param>
        /// <returns><see cref="Boolean"/>True on success, False on failure</returns>
        /// <exception cref="InvalidRecordException">some field is invalid during the deletion process</exception>
        /// <exception cref="InvalidOperationException">thrown for a new record, which cannot be deleted</exception>
        public Boolean DeleteRecord(Database database) {
            #region code validation
            if (database == null) {
                throw new InvalidRecordException("Database information is invalid");
            }
            // The same table name that TableName exposes is read here through its backing field.
            if (_tableName.Length == 0) {
                throw new InvalidRecordException("Merchant registration table name is not specified");
            }
            // A record without an id has nothing to target, so this throws
            // InvalidOperationException rather than InvalidRecordException.
            if (IsNew()) {
                throw new InvalidOperationException("New record cannot be deleted");
            }
            #endregion

            Boolean result = false;
            String msg = string.Empty;
            string dResult = string.Empty;

            // The route follows the same _useComm choice as SaveRecord. The comm route sends only
            // the record id.
            if (_useComm) {
                try {
                    dResult = PremierCommDataManager.CommGetDataAsString(PremierCommDataManager.OperationType.D_CCPROCESSDELETE, _premcomm, string.Empty, _recordId.ToString());
                    // The same success test as in SaveRecord: a '|' with "ERROR" starting at index
                    // 1, or a parsed value below 1, means failure.
                    if ((PremierCommDataManager.CharOccurs(dResult, '|') > 0) && (dResult.IndexOf("ERROR") == 1) || PremierCommDataManager.TryParseToInt(dResult) < 1) {
                        result = false;
                    } else {
                        result = true;
                    }
                } catch (Exception ex) {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine("Cannot delete this merchant information record");
                    sb.AppendFormat("Error Message\n{0}", ex.Message);
                    msg = sb.ToString();
                    Trace.WriteLine("PaymentGatewayInfo:DeleteRecord()");
                    Trace.WriteLine(ex.Message);
                    Trace.WriteLineIf(ex.StackTrace != null, ex.StackTrace);
                }
            } else {
                using (CacheConnection connection = database.GetConnection()) {
                    using (CacheCommand command = connection.CreateCommand()) {
                        StringBuilder sbsql = new StringBuilder();
                        // The row is matched on the single ID column and filled from the one
                        // parameter added below.
                        sbsql.AppendFormat("DELETE FROM {0} WHERE ID = ?", _tableName);
                        command.CommandText = sbsql.ToString();
                        command.CommandType = CommandType.Text;
                        // The record id is the only parameter, matching the single ? marker.
                        AddParameter(command, _recordId);
                        try {
                            connection.Open();
                            int iResult = command.ExecuteNonQuery();
                            // Zero rows deleted returns false. The object then keeps its data and
                            // id, so the delete can be retried.
                            result = (iResult != 0);
                        } catch (CacheException cacheex) {
                            StringBuilder sb = new StringBuilder();
                            sb.AppendLine("Cannot delete this merchant information record");
                            sb.AppendFormat("Error Message\n{0}", cacheex.Message);
                            msg = sb.ToString();
                            Trace.WriteLine("PaymentGatewayInfo:DeletedRecord()");
                            Trace.WriteLine(cacheex.Message);
                            Trace.WriteLineIf(cacheex.StackTrace != null, cacheex.StackTrace);
                        } catch (Exception ex) {
                            msg = ex.Message;
                        } finally {
                            connection.Close();
                        }
                    }
                }
            }
            // Errors are raised before Initialize runs, so a failed delete leaves the object's
            // data and id untouched.
            if (msg.Length > 0) {
                throw new InvalidRecordException(msg);
            }
            if (result) {
                // After a successful delete, the object goes back to an empty, new record with a
                // fresh snapshot.
                Initialize();
            }
            return result;

        }

        /// <summary>
        /// Removes any change made to this record
        /// </summary>
        public void Reset() {
            // Restores a clone rather than the snapshot itself, so later edits cannot alter the
            // snapshot. The record id and the route settings are not changed.
            _data = (MerchantData)_origData.Clone();
        }

        #endregion



        #region IComparable Members

        public int CompareTo(object obj) {
            // The type test is exact, so a subclass of PaymentGatewayInfo is rejected with
            // ArgumentException just like null or an unrelated type.
            if(obj == null || !obj.GetType().Equals(typeof(PaymentGatewayInfo))) {
                throw new ArgumentException();
            }
            PaymentGatewayInfo pginfo = (PaymentGatewayInfo) obj;
            // Codes are ordered ordinally; a null code comes before any other.
            return string.CompareOrdinal(MerchantCode, pginfo.MerchantCode);
        }

        #endregion

        public override string ToString() {
            // Both the code and the id must be non-empty to build the label. For example, code C7
            // and id M42 give "C7 - M42". Otherwise object.ToString returns the type name.
            if (!string.IsNullOrEmpty(MerchantCode) && !string.IsNullOrEmpty(MerchantId)) {
                StringBuilder sbDescription = new StringBuilder(50);
                sbDescription.AppendFormat("{0} - {1}", MerchantCode, MerchantId);
                return sbDescription.ToString();
            }
            return base.ToString();

        }
    }
}
