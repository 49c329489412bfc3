// Stand-in for InterSystems.Data.CacheClient, the Caché database client, with the server behind it: each
// server/port/namespace keeps its data in SQLite files (Mono.Data.Sqlite) under the folder named by the appSettings
// key "CacheDataDirectory" (default: <temp>/CacheStandIn), the MedicsElite schema attached as its own file.
using System;
using System.Configuration;
using System.IO;
using Mono.Data.Sqlite;

namespace InterSystems.Data.CacheClient
{
    public enum CacheDbType
    {
        Int,
        VarChar,
        Varchar = VarChar,
        Date,
        Currency
    }

    public class CacheException : Exception
    {
        public CacheException(string message) : base(message) { }
        public CacheException(string message, Exception inner) : base(message, inner) { }
    }

    public class CacheADOConnection : IDisposable
    {
        private readonly string _folder;
        internal SqliteConnection Inner;

        protected CacheADOConnection(string server, string port, string nsp)
        {
            string root = ConfigurationManager.AppSettings["CacheDataDirectory"];
            if (string.IsNullOrEmpty(root))
            {
                root = Path.Combine(Path.GetTempPath(), "CacheStandIn");
            }
            // Server and port only name a local folder: no network connection is made, so a server
            // that cannot be reached never makes Open fail here, unlike the real client.
            _folder = Path.Combine(root, SafeName(server + "_" + port), SafeName(nsp));
        }

        private static string SafeName(string name)
        {
            foreach (char c in Path.GetInvalidFileNameChars())
            {
                name = name.Replace(c, '_');
            }
            return name;
        }

        public void Open()
        {
            if (Inner != null)
            {
                return;
            }
            try
            {
                Directory.CreateDirectory(_folder);
                Inner = new SqliteConnection("Data Source=" + Path.Combine(_folder, "SQLUser.db3"));
                Inner.Open();
                using (SqliteCommand attach = Inner.CreateCommand())
                {
                    attach.CommandText = "ATTACH DATABASE @file AS MedicsElite";
                    attach.Parameters.AddWithValue("@file", Path.Combine(_folder, "MedicsElite.db3"));
                    attach.ExecuteNonQuery();
                    attach.CommandText = MedicsEliteSchema.Tables + MedicsEliteRefundSchema.Tables;
                    attach.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                Close();
                throw new CacheException(ex.Message, ex);
            }
        }

        public void Close()
        {
            if (Inner != null)
            {
                Inner.Dispose();
                Inner = null;
            }
        }

        public CacheCommand CreateCommand()
        {
            return new CacheCommand(this);
        }

        public CacheTransaction BeginTransaction()
        {
            if (Inner == null)
            {
                throw new CacheException("The connection is not open");
            }
            return new CacheTransaction(Inner.BeginTransaction());
        }

        public void Dispose()
        {
            Close();
        }
    }

    public class CacheConnection : CacheADOConnection
    {
        /// <summary>
        /// User and pwd are ignored, so any credentials open the connection, whereas the real Caché
        /// server refuses a login it does not accept.
        /// </summary>
        public CacheConnection(string server, string port, string nsp, string user, string pwd)
            : base(server, port, nsp)
        {
        }
    }

    public class CacheTransaction : IDisposable
    {
        internal readonly SqliteTransaction Inner;

        internal CacheTransaction(SqliteTransaction inner)
        {
            Inner = inner;
        }

        public void Commit()
        {
            Inner.Commit();
        }

        public void Rollback()
        {
            Inner.Rollback();
        }

        public void Dispose()
        {
            Inner.Dispose();
        }
    }
}
