/*
 * Gives callers one IDatabase that picks the database code by provider number. The constructors
 * create an IDatabaseConnection through DatabaseConnection.CreateConnection, or take one that is
 * given. ExecuteQuery and ExecuteNonQuery then switch on the connection's Provider and pass the
 * SQL to an AccessDB built on first use, the only provider with a working branch. Connect and
 * Disconnect pass straight to the connection.
 */
using System;
using System.Data;


namespace QuaneRix.DatabaseConnector
{
    public class Database : IDatabase
    {
        private IDatabaseConnection _DatabaseConnection;
        private Access.AccessDB _AccesDB;

        public int Provider
        {
            get
            {
                // With no connection yet, as inside the constructors, the Access provider is
                // assumed.
                return _DatabaseConnection == null ? DatabaseConnection.ACCESS_PROVIDER: _DatabaseConnection.Provider;
            }
            set
            {
                if (_DatabaseConnection != null)
                    _DatabaseConnection.Provider = value;
            }
        }

        protected Access.AccessDB AccessDB
        {
            get
            {
                // Built once on first use and bound to the connection held at that time.
                if (_AccesDB == null)
                {
                    _AccesDB = new Access.AccessDB(DBConnection);
                }
                return _AccesDB;
            }
        }

        public Database(string connectionString)
        {
            if (_DatabaseConnection != null)
                _DatabaseConnection = null;

            // Provider is read while _DatabaseConnection is still null, so it yields
            // ACCESS_PROVIDER and this constructor always builds an Access connection.
            _DatabaseConnection = DatabaseConnection.CreateConnection(Provider, connectionString);
        }

        public Database(int provider, string connectionString)
        {
            if (_DatabaseConnection != null)
                _DatabaseConnection = null;

            _DatabaseConnection = DatabaseConnection.CreateConnection(provider, connectionString);
        }

        public Database(DatabaseConnection connection)
        {
            _DatabaseConnection = connection;
        }

        /// <summary>
        /// The connection of the provider is created with no connection string, which
        /// DBConnection.Connect(connectionString) gives it.
        /// </summary>
        public Database(int provider)
        {
            _DatabaseConnection = DatabaseConnection.CreateConnection(provider, "");
            // Copies the provider number onto the created connection, which the query switches
            // read.
            Provider = provider;
        }

        public IDatabaseConnection DBConnection
        {
            get
            {
                return _DatabaseConnection;
            }
        }

        public IDataReader ExecuteQuery(string query)
        {
            IDataReader dr = null;
            try
            {
                // Any exception, including one from a closed connection or an unsupported
                // provider, is caught and the method returns null; a provider value outside the
                // four cases also gives null.
                switch (DBConnection.Provider)
                {
                    case DatabaseConnection.ACCESS_PROVIDER:
                        dr = AccessDB.ExecuteQuery(query);
                        break;
                    case DatabaseConnection.SQLSERVER_PROVIDER:
                    case DatabaseConnection.FIREBIRD_PROVIDER:
                    case DatabaseConnection.MYSQL_PROVIDER:
                        throw new NotImplementedException();
                }
            }
            catch (Exception)
            {
                
            }

            return dr;
        }

        public int ExecuteNonQuery(string nonQuery)
        {
            int res = 0;
            try
            {
                // Unlike in ExecuteQuery, failures reach the caller; a provider outside the four
                // cases returns 0.
                switch (DBConnection.Provider)
                {
                    case DatabaseConnection.ACCESS_PROVIDER:
                       res = AccessDB.ExecuteNonQuery(nonQuery);
                        break;
                    case DatabaseConnection.SQLSERVER_PROVIDER:
                    case DatabaseConnection.FIREBIRD_PROVIDER:
                    case DatabaseConnection.MYSQL_PROVIDER:
                        throw new NotImplementedException();
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return res;
        }

        public bool Connect()
        {
            return DBConnection.Connect();
        }

        public bool Disconnect()
        {
            return DBConnection.Disconnect();
        }

        public bool Connected()
        {
            // Any state other than Closed counts as connected.
            return DBConnection.Connection.State != ConnectionState.Closed;
        }
    }
}
