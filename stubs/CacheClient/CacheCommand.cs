// Stand-in for InterSystems.Data.CacheClient's command, parameters, reader and adapter: runs the caller's SQL on
// SQLite (Caché's %ID read as ID, ? bound by position, a reader's CommandBehavior kept) and runs the
// MedicsElite stored procedures from MedicsEliteSchema with named parameters; a procedure's last SELECT fills the
// output parameters of the same name.
using System;
using System.Collections.ObjectModel;
using System.Data;
using System.Globalization;
using System.Text;
using Mono.Data.Sqlite;

namespace InterSystems.Data.CacheClient
{
    public class CacheParameter : IDbDataParameter
    {
        public CacheDbType? CacheDbType { get; set; }
        public string ParameterName { get; set; }
        public object Value { get; set; }
        public ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public DbType DbType { get; set; }
        public bool IsNullable => true;
        public string SourceColumn { get; set; }
        public DataRowVersion SourceVersion { get; set; }
        public byte Precision { get; set; }
        public byte Scale { get; set; }
        public int Size { get; set; }

        internal object StoredValue()
        {
            if (Value == null || Value is DBNull)
            {
                return DBNull.Value;
            }
            switch (CacheDbType)
            {
                case CacheClient.CacheDbType.Int:
                    return Convert.ToInt32(Value, CultureInfo.InvariantCulture);
                case CacheClient.CacheDbType.Date:
                    return Convert.ToDateTime(Value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd");
                case CacheClient.CacheDbType.Currency:
                    return Convert.ToDouble(Value, CultureInfo.InvariantCulture);
                case CacheClient.CacheDbType.VarChar:
                    return Convert.ToString(Value, CultureInfo.InvariantCulture);
                default:
                    return Value;
            }
        }

        internal void SetOutput(object value)
        {
            Value = value is DBNull || CacheDbType != CacheClient.CacheDbType.Int
                ? value : Convert.ToInt32(value, CultureInfo.InvariantCulture);
        }
    }

    public class CacheParameterCollection : Collection<CacheParameter>, IDataParameterCollection
    {
        public CacheParameter Add(string name, CacheDbType type)
        {
            CacheParameter parameter = new CacheParameter { ParameterName = name, CacheDbType = type };
            Add(parameter);
            return parameter;
        }

        public CacheParameter this[string name]
        {
            get { return this[IndexOf(name)]; }
        }

        object IDataParameterCollection.this[string name]
        {
            get { return this[name]; }
            set { this[IndexOf(name)] = (CacheParameter)value; }
        }

        public int IndexOf(string name)
        {
            for (int i = 0; i < Count; i++)
            {
                if (string.Equals(this[i].ParameterName, name, StringComparison.OrdinalIgnoreCase))
                {
                    return i;
                }
            }
            // An unknown name throws here, while IList.IndexOf in ADO.NET parameter collections
            // returns -1; call Contains first when a missing parameter is expected.
            throw new IndexOutOfRangeException("No parameter named " + name);
        }

        public bool Contains(string name)
        {
            foreach (CacheParameter parameter in this)
            {
                if (string.Equals(parameter.ParameterName, name, StringComparison.OrdinalIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }

        public void RemoveAt(string name)
        {
            RemoveAt(IndexOf(name));
        }
    }

    public class CacheCommand : IDbCommand
    {
        private readonly CacheADOConnection _connection;

        internal CacheCommand(CacheADOConnection connection)
        {
            _connection = connection;
        }

        public string CommandText { get; set; }
        public CommandType CommandType { get; set; } = CommandType.Text;
        /// <summary>
        /// Stored only: Build never copies it to the SQLite command, so a statement here has no
        /// time limit, unlike an ADO.NET command, which stops after CommandTimeout seconds.
        /// </summary>
        public int CommandTimeout { get; set; }
        public CacheTransaction Transaction { get; set; }
        public CacheParameterCollection Parameters { get; } = new CacheParameterCollection();
        public UpdateRowSource UpdatedRowSource { get; set; }

        IDbConnection IDbCommand.Connection
        {
            get { return _connection.Inner; }
            // Setting the connection through IDbCommand throws in this stub, whereas ADO.NET
            // commands accept a new connection; the transaction setter below throws the same way.
            set { throw new NotSupportedException(); }
        }

        IDbTransaction IDbCommand.Transaction
        {
            get { return Transaction == null ? null : Transaction.Inner; }
            set { throw new NotSupportedException(); }
        }

        IDataParameterCollection IDbCommand.Parameters
        {
            get { return Parameters; }
        }

        public CacheParameter CreateParameter()
        {
            return new CacheParameter();
        }

        IDbDataParameter IDbCommand.CreateParameter()
        {
            return CreateParameter();
        }

        public void Prepare() { }

        /// <summary>
        /// Does nothing in this stub; an ADO.NET command's Cancel tries to stop a statement that is
        /// still running.
        /// </summary>
        public void Cancel() { }

        public void Dispose() { }

        /// <summary>Rows changed; for a procedure or query that changes none, the rows its last SELECT gave.</summary>
        public int ExecuteNonQuery()
        {
            using (SqliteCommand command = Build())
            {
                try
                {
                    using (SqliteDataReader reader = command.ExecuteReader())
                    {
                        int rows = 0;
                        do
                        {
                            while (reader.Read())
                            {
                                rows++;
                                for (int i = 0; i < reader.FieldCount; i++)
                                {
                                    if (Parameters.Contains(reader.GetName(i))
                                        && Parameters[reader.GetName(i)].Direction != ParameterDirection.Input)
                                    {
                                        Parameters[reader.GetName(i)].SetOutput(reader.GetValue(i));
                                    }
                                }
                            }
                        } while (reader.NextResult());
                        return reader.RecordsAffected > 0 ? reader.RecordsAffected : rows;
                    }
                }
                catch (SqliteException ex)
                {
                    throw new CacheException(ex.Message, ex);
                }
            }
        }

        public object ExecuteScalar()
        {
            using (SqliteCommand command = Build())
            {
                return Run(command.ExecuteScalar);
            }
        }

        public CacheDataReader ExecuteReader(CommandBehavior behavior)
        {
            return new CacheDataReader(OpenReader(behavior));
        }

        IDataReader IDbCommand.ExecuteReader()
        {
            return OpenReader();
        }

        IDataReader IDbCommand.ExecuteReader(CommandBehavior behavior)
        {
            return OpenReader(behavior);
        }

        internal SqliteDataReader OpenReader(CommandBehavior behavior = CommandBehavior.Default)
        {
            SqliteCommand command = Build();
            return Run(() => command.ExecuteReader(behavior));
        }

        private static T Run<T>(Func<T> action)
        {
            try
            {
                return action();
            }
            catch (SqliteException ex)
            {
                throw new CacheException(ex.Message, ex);
            }
        }

        private SqliteCommand Build()
        {
            if (_connection.Inner == null)
            {
                throw new CacheException("The connection is not open");
            }
            SqliteCommand command = _connection.Inner.CreateCommand();
            command.Transaction = Transaction == null ? null : Transaction.Inner;
            if (CommandType == CommandType.StoredProcedure)
            {
                command.CommandText = MedicsEliteSchema.Procedure(CommandText);
                foreach (CacheParameter parameter in Parameters)
                {
                    command.Parameters.AddWithValue("@" + parameter.ParameterName, parameter.StoredValue());
                }
            }
            else
            {
                command.CommandText = ToSqlite(CommandText);
                for (int i = 0; i < Parameters.Count; i++)
                {
                    command.Parameters.AddWithValue("@p" + i, Parameters[i].StoredValue());
                }
            }
            return command;
        }

        /// <summary>Caché SQL to SQLite: %ID is the row id column ID, and each ? outside a string literal becomes
        /// @p0, @p1, ... in order.</summary>
        private static string ToSqlite(string sql)
        {
            sql = sql.Replace("%ID", "ID");
            StringBuilder text = new StringBuilder();
            bool quoted = false;
            int index = 0;
            foreach (char c in sql)
            {
                if (c == '\'')
                {
                    quoted = !quoted;
                }
                if (c == '?' && !quoted)
                {
                    text.Append("@p").Append(index++);
                }
                else
                {
                    text.Append(c);
                }
            }
            return text.ToString();
        }
    }

    public class CacheDataReader : IDisposable
    {
        private readonly SqliteDataReader _reader;

        internal CacheDataReader(SqliteDataReader reader)
        {
            _reader = reader;
        }

        public object this[string name]
        {
            get { return _reader[name]; }
        }

        public bool Read()
        {
            return _reader.Read();
        }

        public void Close()
        {
            _reader.Close();
        }

        public void Dispose()
        {
            _reader.Dispose();
        }
    }

    public class CacheDataAdapter : IDisposable
    {
        private readonly CacheCommand _command;

        public CacheDataAdapter(CacheCommand command)
        {
            _command = command;
        }

        public int Fill(DataTable table)
        {
            int before = table.Rows.Count;
            using (SqliteDataReader reader = _command.OpenReader())
            {
                table.Load(reader);
            }
            return table.Rows.Count - before;
        }

        public int Fill(DataSet dataSet, string srcTable)
        {
            return Fill(dataSet.Tables[srcTable] ?? dataSet.Tables.Add(srcTable));
        }

        public void Dispose() { }
    }
}
