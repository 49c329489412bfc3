/*
 * Holds the settings for a Caché database connection, replaces any left blank with built-in
 * defaults, and builds CacheConnection objects from them. Both constructors end by calling
 * Initilize, so every property is filled before a connection is made. Connection returns one
 * shared object that is created lazily, while GetConnection creates a new one on each call.
 */
using InterSystems.Data.CacheClient;

namespace Quatezo.Data
{
    public class Database
    {        
        /// <summary>
        /// Stays null until Connection is first read. After that, the same object is returned every
        /// time.
        /// </summary>
        private  CacheConnection dbConnection = null;
        public int Port { get; set; }
        public string Server { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public string Directory { get; set; }
        public string AppUser { get; set; }
        public int Entity { get; set; }
        public CacheConnection Connection
        {
            get
            {
                if (dbConnection == null)
                {
                    // Built only on first access, so later changes to Server, Port or the other
                    // settings do not alter this cached connection.
                    dbConnection = new CacheConnection(this.Server, this.Port.ToString(), this.Directory, this.UserName, this.Password);
                }
                return dbConnection;
            }

        }

        private readonly string defaultUserName = "_system";
        private readonly string defaultPassword = "sys";
        private readonly string defaultNSP = "USER";
        private readonly string defaultIP = "127.0.0.1";
        private readonly int defaultPort = 1972;
        private readonly string defaultAppUser = "super";
        private readonly int defaultEntity = 1;
        public Database()
        {
            Initilize();
        }

        /// <summary>
        /// Arguments passed as null, empty or 0 are not kept, because Initilize overwrites them
        /// with the defaults.
        /// </summary>
        public Database(string server, int port, string dir, string user, string password)
        {
            Server = server;
            Port = port;
            UserName = user;
            Password = password;
            Directory  = dir;
            Initilize();

        }
        private void Initilize()
        {
            if (string.IsNullOrEmpty(Server))
            {
                Server = defaultIP;
            }
            if (this.Port == 0)
            {
                this.Port = defaultPort;
            }
            if (string.IsNullOrEmpty(this.Directory))
            {
                this.Directory = defaultNSP;
            }
            if (string.IsNullOrEmpty(this.UserName))
            {
                this.UserName = defaultUserName;
            }
            if (string.IsNullOrEmpty(this.Password))
            {
                this.Password = defaultPassword;
            }
            if (string.IsNullOrEmpty(this.AppUser))
            {
                this.AppUser = defaultAppUser;
            }
            if (this.Entity == 0)
            {
                this.Entity = defaultEntity;
            }
        }

        public CacheConnection GetConnection()
        {
            // Unlike Connection, this reflects the current property values on each call, and the
            // object is not stored here.
            return new CacheConnection(this.Server, this.Port.ToString(), this.Directory, this.UserName, this.Password);
        }

    }
}
