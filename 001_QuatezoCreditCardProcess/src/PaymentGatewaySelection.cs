/*
 * Represents one merchant selection row, which ties a merchant code to an entity, a user name or a
 * computer id. It can load that row, validate it, save it and delete it, either through
 * PremierCommDataManager or through Cache SQL, depending on the comm flag. The field values live
 * in a nested MerchantSelectionData object. A cloned snapshot is taken in Initialize, after each
 * load and after each successful save; IsModified compares against that snapshot and Reset
 * restores from it. The record id read from the ID column decides whether the record is new: when
 * it is empty, IsNew is true, save inserts and delete is refused.
 */
using System;
using System.Data;
using InterSystems.Data.CacheClient;
using Quatezo.Data;
using System.Diagnostics;
using System.Text;

namespace Quatezo.CreditCardProcess
{
    public class PaymentGatewaySelection : ICacheData, IComparable
    {
        /// <summary>
        /// Empty until a row is loaded; this is the only input to IsNew. SaveRecord never sets it,
        /// and Initialize clears it again after a successful delete.
        /// </summary>
        private string _recordId = string.Empty;
        private Quatezo.Data.Database _database;
        private string _tableName = string.Empty;
        /// <summary>
        /// Chooses the comm path in SaveRecord and DeleteRecord. Only the three-argument
        /// constructor sets it, so it is false otherwise.
        /// </summary>
        private bool _useComm;
        private PremierCommServer _premcomm;

        public int InternalId
        {
            // Every data property reads and writes _data, which only Initialize creates. That is
            // why each constructor calls Initialize before any property is used.
            get { return _data._internalId; }
            set { _data._internalId = value; }
        }
        public string MerchantCode
        {
            get { return _data._merchantCode; }
            set { _data._merchantCode = value; }
        }
        public int Entity
        {
            get { return _data._entity; }
            set { _data._entity = value; }
        }
        public string UserName
        {
            get { return _data._userName; }
            set { _data._userName = value; }
        }
        public string SystemId
        {
            get { return _data._systemId; }
            set { _data._systemId = value; }
        }

        public Quatezo.Data.Database Database
        {
            get { return _database; }
            set { _database = value; }
        }
        public string TableName
        {
            get { return _tableName; }
            set { _tableName = value; }
        }

        /// <summary>
        /// Create a merchant selection object with no table name specified.
        /// </summary>
        public PaymentGatewaySelection()
        {
            Initialize();
        }

        /// <summary>
        /// Resets the object to a new, empty record: no id, zero numbers and empty strings. The
        /// snapshot is an equal clone, so IsModified is false right afterwards. The table name and
        /// comm settings are left as they are.
        /// </summary>
        private void Initialize()
        {
            _recordId = string.Empty;
            _data = new MerchantSelectionData();
            _origData = (MerchantSelectionData)_data.Clone();
        }

        /// <summary>
        /// Create a merchant selection object with specified table name.
        /// </summary>
        /// <param name="tableName">Table name in the database</param>
        public PaymentGatewaySelection(string tableName)
        {
            // The table name is set first; Initialize does not touch it, so it survives both here
            // and in a later reset after delete.
            _tableName = tableName;
            Initialize();
        }

        /// <summary>
        /// Create a merchant selection object with specified table name.
        /// </summary>
        /// <param name="tableName">Table name in the database</param>
        /// <param name="usecomm">Use PremierCommServer</param>
        /// <param name="premcomm">Reference to PremierCommServer library</param>
        public PaymentGatewaySelection(string tableName, bool usecomm, PremierCommServer premcomm)
        {
            _tableName = tableName;
            _useComm = usecomm;
            _premcomm = premcomm;

            Initialize();
        }

        /// <summary>
        /// Validate the record according to business rules
        /// </summary>
        public void ValidateRecord()
        {
            // A merchant code is always required, plus at least one selection key. For example,
            // Entity 0, UserName "" and SystemId "PC1" passes; Entity 0 with both strings empty
            // throws.
            if (string.IsNullOrEmpty(MerchantCode))
            {
                throw new InvalidRecordException("Merchant code is required");
            }
            if (string.IsNullOrEmpty(SystemId) && string.IsNullOrEmpty(UserName) && (Entity == 0))
            {
                throw new InvalidRecordException("Selection is required");
            }
        }

        /// <summary>
        /// Load the record from a CacheDataReader
        /// </summary>
        /// <param name="cdr">CacheDataReader must now be positioned over a row</param>
        public void LoadRecordFromReader(CacheDataReader cdr)
        {
            // A null reader is ignored without error. Any column that is null or DBNull leaves the
            // current value alone, so the defaults from Initialize remain. The reader must still
            // expose all six column names.
            if (cdr != null)
            {
                if ((cdr["ID"] != null) && !Convert.IsDBNull(cdr["ID"]))
                {
                    // The id is stored as text whatever its database type, and only its emptiness
                    // matters to IsNew.
                    _recordId = Convert.ToString(cdr["ID"]);
                }
                if ((cdr["INTERNALID"] != null) && !Convert.IsDBNull(cdr["INTERNALID"]))
                {
                    InternalId = Convert.ToInt32(cdr["INTERNALID"]);
                }
                if ((cdr["ENTITY"] != null) && !Convert.IsDBNull(cdr["ENTITY"]))
                {
                    Entity = Convert.ToInt32(cdr["ENTITY"]);
                }
                if ((cdr["USERNAME"] != null) && !Convert.IsDBNull(cdr["USERNAME"]))
                {
                    UserName = (string)cdr["USERNAME"];
                }
                if ((cdr["SYSTEMID"] != null) && !Convert.IsDBNull(cdr["SYSTEMID"]))
                {
                    SystemId = (string)cdr["SYSTEMID"];
                }
                if ((cdr["MERCHANTCODE"] != null) && !Convert.IsDBNull(cdr["MERCHANTCODE"]))
                {
                    MerchantCode = (string)cdr["MERCHANTCODE"];
                }
                // The snapshot is taken after all columns are copied, so a freshly loaded record
                // does not report as modified.
                _origData = (MerchantSelectionData)_data.Clone();
            }
        }
        
        /// <summary>
        /// Does the same as LoadRecordFromReader, but for a DataRow from the comm path.
        /// </summary>
        public void LoadRecordFromDataTable(DataRow dr)
        {
            if (dr != null)
            {
                if ((dr["ID"] != null) && !Convert.IsDBNull(dr["ID"]))
                {
                    _recordId = Convert.ToString(dr["ID"]);
                }
                if ((dr["INTERNALID"] != null) && !Convert.IsDBNull(dr["INTERNALID"]))
                {
                    InternalId = Convert.ToInt32(dr["INTERNALID"]);
                }
                if ((dr["ENTITY"] != null) && !Convert.IsDBNull(dr["ENTITY"]))
                {
                    Entity = Convert.ToInt32(dr["ENTITY"]);
                }
                if ((dr["USERNAME"] != null) && !Convert.IsDBNull(dr["USERNAME"]))
                {
                    UserName = (string)dr["USERNAME"];
                }
                if ((dr["SYSTEMID"] != null) && !Convert.IsDBNull(dr["SYSTEMID"]))
                {
                    SystemId = (string)dr["SYSTEMID"];
                }
                if ((dr["MERCHANTCODE"] != null) && !Convert.IsDBNull(dr["MERCHANTCODE"]))
                {
                    MerchantCode = (string)dr["MERCHANTCODE"];
                }
                _origData = (MerchantSelectionData)_data.Clone();
            }
        }

        /// <summary>
        /// Create a save command for this object
        /// </summary>
        /// <param name="cacheConnect">Connection object for this command</param>
        /// <returns>CacheCommand object for saving this record</returns>
        public CacheCommand GetSaveCommand(CacheConnection cacheConnect)
        {
            // Validation and the table-name check can throw before any command exists. A null
            // connection returns null without an error.
            ValidateRecord();
            if (_tableName.Length == 0)
            {
                throw new InvalidRecordException("Merchant selection table name is not specified");
            }
            CacheCommand cacheCmd = null;
            if (cacheConnect != null)
            {
                StringBuilder cmdString = new StringBuilder();
                cacheCmd = cacheConnect.CreateCommand();
                if (IsNew())
                {
                    // The placeholders are positional, so the Parameters.Add calls below must keep
                    // the order InternalId, UserName, SystemId, Entity, MerchantCode.
                    cmdString.AppendFormat("INSERT INTO {0}(INTERNALID,USERNAME,SYSTEMID,ENTITY,MERCHANTCODE) VALUES(?,?,?,?,?)", _tableName);
                }
                else
                {
                    // The record id is bound last, matching the final placeholder in the WHERE
                    // clause.
                    cmdString.AppendFormat("UPDATE {0} SET INTERNALID=?,USERNAME=?,SYSTEMID=?,ENTITY=?,MERCHANTCODE=? WHERE %ID =?", _tableName);
                }
                cacheCmd.CommandText = cmdString.ToString();

                cacheCmd.CommandType = CommandType.Text;

                cacheCmd.Parameters.Add("InternalId", CacheDbType.Int).Value = InternalId;
                cacheCmd.Parameters.Add("UserName", CacheDbType.VarChar).Value = UserName;
                cacheCmd.Parameters.Add("SystemId", CacheDbType.VarChar).Value = SystemId;
                cacheCmd.Parameters.Add("Entity", CacheDbType.Int).Value = Entity;
                cacheCmd.Parameters.Add("MerchantCode", CacheDbType.VarChar).Value = MerchantCode;
                // The ID parameter is added only for UPDATE; an INSERT with a sixth parameter
                // would not match its five placeholders.
                if (!IsNew())
                {
                    cacheCmd.Parameters.Add("ID", CacheDbType.VarChar).Value = _recordId;
                }
            }
            return cacheCmd;
        }

        public Boolean IsNew()
        {
            return string.IsNullOrEmpty(_recordId);
        }

        /// <summary>
        /// Save the information in this object to the database.
        /// </summary>
        public Boolean SaveRecord(Quatezo.Data.Database database)
        {
            // All argument checks and validation run before any I/O, so these errors never reach
            // the server.
            if (database == null)
            {
                throw new InvalidRecordException("Database information is invalid");
            }
            if (_tableName.Length == 0)
            {
                throw new InvalidRecordException("Merchant selection table name is not specified");
            }
            ValidateRecord();
            bool retval = false;
            string result = string.Empty;

            // Captured before saving, so the error text says "add" or "update" based on the state
            // before the call.
            bool addNew = IsNew();
            string strRes = string.Empty;

            StringBuilder commString = new StringBuilder();
            StringBuilder tmpErrStr;
            #region Communication With PaymentGatewaySelection

            if (_useComm)
            {
                try
                {
                    // The fields are sent tab-separated in this order: MerchantCode, UserName,
                    // SystemId, Entity, InternalId. For example: "M1\tbob\t\t0\t0".
                    commString.Append(MerchantCode.ToString());
                    commString.Append("\t");
                    commString.Append(UserName.ToString());
                    commString.Append("\t");
                    commString.Append(SystemId.ToString());
                    commString.Append("\t");
                    commString.Append(Entity.ToString());
                    commString.Append("\t");
                    commString.Append(InternalId.ToString());

                    // The same insert operation is sent for both new and existing records; nothing
                    // else in the payload marks an update.
                    strRes = PremierCommDataManager.CommGetDataAsString(PremierCommDataManager.OperationType.D_CCGWSELINSERT, _premcomm, string.Empty, commString.ToString());

                    // The save counts as failed when the reply has a '|' with "ERROR" starting at
                    // index 1, or when TryParseToInt gives less than 1. Otherwise the number in
                    // the reply becomes InternalId; for example, a reply of "42" sets InternalId
                    // to 42.
                    if ((PremierCommDataManager.CharOccurs(strRes, '|') > 0 && strRes.IndexOf("ERROR") == 1) || PremierCommDataManager.TryParseToInt(strRes) < 1)
                    {
                        retval = false;
                    }
                    else
                    {
                        retval = true;
                        InternalId = PremierCommDataManager.TryParseToInt(strRes);
                    }
                }
                catch (Exception exp)
                {
                    tmpErrStr = new StringBuilder();
                    if (addNew)
                    {
                        tmpErrStr.AppendLine("Cannot add this merchant selection record");
                    }
                    else
                    {
                        tmpErrStr.AppendLine("Cannot update this merchant selection record");
                    }
                    tmpErrStr.AppendFormat("Error Message\n{0}", exp.Message);
                    result = tmpErrStr.ToString();
                    Trace.WriteLine("PaymentGatewaySelection:SaveRecord()");
                    Trace.WriteLine(exp.Message);
                    Trace.WriteLineIf(exp.StackTrace != null, exp.StackTrace);
                }
            }
            #endregion
            else
            {

                using (CacheConnection conn = database.GetConnection())
                {
                    using (CacheCommand thisCommand = conn.CreateCommand())
                    {
                        // Direct mode calls a stored procedure with named parameters instead of
                        // the SQL built by GetSaveCommand.
                        thisCommand.CommandText = "MedicsElite.PaymentGatewaySelection_UpdateRecord";
                        thisCommand.CommandType = CommandType.StoredProcedure;

                        thisCommand.Parameters.Add("MerchantCode", CacheDbType.VarChar).Value = MerchantCode;
                        thisCommand.Parameters.Add("UserName", CacheDbType.VarChar).Value = UserName;
                        thisCommand.Parameters.Add("SystemId", CacheDbType.VarChar).Value = SystemId;
                        thisCommand.Parameters.Add("Entity", CacheDbType.Int).Value = Entity;
                        thisCommand.Parameters.Add("InternalId", CacheDbType.Int).Value = InternalId;
                        // InternalId is InputOutput, so the value the procedure returns is read
                        // back after the call.
                        thisCommand.Parameters["InternalId"].Direction = ParameterDirection.InputOutput;

                        try
                        {
                            conn.Open();
                            int recAffected = thisCommand.ExecuteNonQuery();
                            // The save succeeds when at least one row was affected; zero rows
                            // returns false without an exception.
                            retval = recAffected != 0;
                            InternalId = (int)thisCommand.Parameters["InternalId"].Value;
                        }
                        catch (CacheException cacheExp)
                        {
                            tmpErrStr = new StringBuilder();

                            if (addNew)
                            {
                                tmpErrStr.AppendLine("Cannot add this merchant selection record");
                            }
                            else
                            {
                                tmpErrStr.AppendLine("Cannot update this merchant selection record");
                            }
                            tmpErrStr.AppendFormat("Error Message\n{0}", cacheExp.Message);
                            result = tmpErrStr.ToString();
                            Trace.WriteLine("PaymentGatewaySelection:SaveRecord()");
                            Trace.WriteLine(cacheExp.Message);
                            if (cacheExp.StackTrace != null)
                                Trace.WriteLine(cacheExp.StackTrace);
                        }
                        catch (Exception exp)
                        {
                            // Errors that are not Cache errors keep only their bare message, with
                            // no add or update prefix and no trace output.
                            result = exp.Message;
                        }
                        finally
                        {
                            conn.Close();
                        }
                    }
                }
            }
            // Any recorded error is thrown after the connection is closed, so the snapshot is not
            // refreshed on failure.
            if (result.Length > 0)
            {
                throw new InvalidRecordException(result);
            }
            if (retval)
            {
                // The snapshot is refreshed only after a successful save, so IsModified is false
                // afterwards and Reset goes back to the saved values.
                _origData = (MerchantSelectionData)_data.Clone();
            }
            return retval;
        }

        /// <summary>
        /// Returns true when any field of _data differs from the snapshot; the comparison uses
        /// MerchantSelectionData.Equals.
        /// </summary>
        public Boolean IsModified()
        {
            if (_origData == null)
            {
                return false;
            }
            else
            {
                return ! _data.Equals(_origData);
            }
        }

        /// <summary>
        /// Delete the information about this object in the database. It can only be called if the object is not new
        /// </summary>
        public Boolean DeleteRecord(Quatezo.Data.Database database)
        {
            if (database == null)
            {
                throw new InvalidRecordException("Database information is invalid");
            }
            if (_tableName.Length == 0)
            {
                throw new InvalidRecordException("Merchant selection table name is not specified");
            }
            // A record is new when it has no record id, and with no id there is no row to delete.
            if (IsNew())
            {
                throw new InvalidOperationException("New record cannot be deleted");
            }
            bool retval = false;
            string result = string.Empty;
            string strRes = string.Empty;
            if (_useComm)
            {
                try
                {
                    // Only the record id is sent as the payload. The reply is checked the same way
                    // as in SaveRecord.
                    strRes = PremierCommDataManager.CommGetDataAsString(PremierCommDataManager.OperationType.D_CCGWSELDELETE, _premcomm, string.Empty, _recordId.ToString());
                    if ((PremierCommDataManager.CharOccurs(strRes, '|') > 0 && strRes.IndexOf("ERROR") == 1) || PremierCommDataManager.TryParseToInt(strRes) < 1)
                    {
                        retval = false;
                    }
                    else
                    {
                        retval = true;
                    }
                }
                catch (Exception exp)
                {
                    StringBuilder tmpErrStr = new StringBuilder();
                    tmpErrStr.AppendLine("Cannot delete this merchant selection record");
                    tmpErrStr.AppendFormat("Error Message\n{0}", exp.Message);
                    result = tmpErrStr.ToString();
                    Trace.WriteLine("PaymentGatewaySelection:DeleteRecord()");
                    Trace.WriteLine(exp.Message);
                    Trace.WriteLineIf(exp.StackTrace != null, exp.StackTrace);
                }
            }
            else
            {
                using (CacheConnection conn = database.GetConnection())
                {
                    using (CacheCommand thisCommand = conn.CreateCommand())
                    {
                        StringBuilder procedure = new StringBuilder();
                        // Deletes by the ID column, with the record id bound as a parameter.
                        procedure.AppendFormat("DELETE FROM {0} WHERE ID = ?", _tableName);
                        thisCommand.CommandText = procedure.ToString();
                        thisCommand.CommandType = CommandType.Text;
                        thisCommand.Parameters.Add("ID", CacheDbType.VarChar).Value = _recordId;

                        try
                        {
                            conn.Open();
                            int recAffected = thisCommand.ExecuteNonQuery();
                            retval = recAffected != 0;
                        }
                        catch (CacheException cacheExp)
                        {
                            StringBuilder tmpErrStr = new StringBuilder();
                            tmpErrStr.AppendLine("Cannot delete this merchant selection record");
                            tmpErrStr.AppendFormat("Error Message\n{0}", cacheExp.Message);
                            result = tmpErrStr.ToString();
                            Trace.WriteLine("PaymentGatewaySelection:SaveRecord()");
                            Trace.WriteLine(cacheExp.Message);
                            if (cacheExp.StackTrace != null)
                                Trace.WriteLine(cacheExp.StackTrace);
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
                }
            }
            if (result.Length > 0)
            {
                throw new InvalidRecordException(result);
            }
            if (retval)
            {
                // After a successful delete the object becomes a new, empty record, and it keeps
                // its table name and comm settings.
                Initialize();
            }
            return retval;
        }

        public void Reset()
        {
            // Replaces the current values with a clone of the snapshot, so edits made since the
            // last load, save or Initialize are lost. The clone keeps the snapshot itself from
            // being edited through _data.
            _data = (MerchantSelectionData)_origData.Clone();
        }

        /// <summary>
        /// Holds the editable field values. The strings start empty, not null, which ValidateRecord
        /// and ToString rely on.
        /// </summary>
        internal class MerchantSelectionData : ICloneable
        {
            public int _internalId;
            public string _merchantCode = string.Empty;
            public int _entity;
            public string _userName = string.Empty;
            public string _systemId = string.Empty;

            #region ICloneable Members

            public Object Clone()
            {
                // Numbers are copied directly, and each string is copied only when it is not null.
                // A null field in the source leaves the clone's empty default, so a null UserName
                // becomes "" in the copy.
                MerchantSelectionData newObj = new MerchantSelectionData();
                newObj._entity = _entity;
                newObj._internalId = _internalId;
                if (_merchantCode != null)
                {
                    newObj._merchantCode = string.Copy(_merchantCode);
                }
                if (_systemId != null)
                {
                    newObj._systemId = string.Copy(_systemId);
                }
                if (_userName != null)
                {
                    newObj._userName = string.Copy(_userName);
                }
                return newObj;
            }

            #endregion

            public override bool Equals(object obj)
            {
                // If parameter is null return false.
                if (obj == null)
                {
                    return false;
                }

                // If parameter is of another type return false.
                if (GetType() != obj.GetType())
                {
                    return false;
                }

                // Return true if the fields match:
                if (!base.Equals(obj))
                {
                    MerchantSelectionData temp = (MerchantSelectionData)obj;
                    return (temp._internalId == _internalId && temp._entity == _entity && string.Equals(temp._userName, _userName) && string.Equals(temp._systemId, _systemId) && string.Equals(temp._merchantCode, _merchantCode));
                }
                return true;
            }

            public override int GetHashCode()
            {
                // Only InternalId goes into the hash. Equal objects always have equal InternalId,
                // so this stays consistent with Equals.
                return _internalId;
            }
        }

        /// <summary>
        /// _data holds the current values and _origData holds the snapshot from the last load, save
        /// or Initialize.
        /// </summary>
        private MerchantSelectionData _data;
        private MerchantSelectionData _origData;

        #region IComparable Members

        /// <summary>
        /// This returns 0 when the merchant code, entity, system id and user name all match, and
        /// otherwise orders by them in that sequence. InternalId is not compared.
        /// </summary>
        public int CompareTo(Object obj)
        {
            // Only the exact PaymentGatewaySelection type is accepted; null or any other type,
            // including a subclass, throws ArgumentException.
            if (obj == null || !obj.GetType().Equals(typeof(PaymentGatewaySelection)))
            {
                throw new ArgumentException();
            }
            PaymentGatewaySelection temp = (PaymentGatewaySelection)obj;
            // Strings are compared ordinally, so case counts: "m1" and "M1" differ. For example,
            // MerchantCode "A" against "B" gives a negative result whatever the other fields are.
            int order = string.CompareOrdinal(MerchantCode, temp.MerchantCode);
            if (order == 0)
                order = Entity.CompareTo(temp.Entity);
            if (order == 0)
                order = string.CompareOrdinal(SystemId, temp.SystemId);
            return order != 0 ? order : string.CompareOrdinal(UserName, temp.UserName);

        }

        public override string ToString()
        {
            // A label is built only when the merchant code is set and InternalId is non-zero;
            // otherwise the default object text is returned.
            if (!string.IsNullOrEmpty(this.MerchantCode) && InternalId != 0)
            {
                StringBuilder temp = new StringBuilder();
                string tmpSel = string.Empty;
                string tmpName = string.Empty;
                // The label uses the first key that is present, in the order user, entity,
                // computer. For example, UserName "" and Entity 7 gives "Entity - 7".
                if (! string.IsNullOrEmpty(UserName))
                {
                    tmpSel = UserName;
                    tmpName = "User";
                }
                else
                {
                    if (Entity != 0)
                    {
                        tmpSel = Entity.ToString();
                        tmpName = "Entity";
                    }
                    else
                    {
                        tmpSel = SystemId;
                        tmpName = "Computer";
                    }
                }
                temp.AppendFormat("{0} - {1}", tmpName, tmpSel);
                return temp.ToString();
            }
            else
            {
                return base.ToString();
            }
        }
        #endregion
    }

}
