/*
 * Defines the provider numbers used across the database code. It also defines a factory,
 * CreateConnection, that maps a provider number and connection string to the matching
 * IDatabaseConnection.
 */
using System;
using System.Data;

namespace QuaneRix.DatabaseConnector
{
    public class DatabaseConnection : IDatabaseConnection
    {
        /// <summary>
        /// Provider codes read by CreateConnection and by the switches in Database.
        /// ACCESS_PROVIDER, 0, is also the value an unset int Provider field in AccessDBConnection
        /// holds.
        /// </summary>
        public const int ACCESS_PROVIDER = 0;
        public const int SQLSERVER_PROVIDER = 1;
        public const int FIREBIRD_PROVIDER = 2;
        public const int MYSQL_PROVIDER = 3;

        private int _Provider;
        
        /// <summary>
        /// Provider 0 gives an AccessDBConnection with the string as its data source, for example
        /// "C:\db.mdb". Providers 1 to 3 throw NotImplementedException, and any other number
        /// returns null. The connection isn't opened here; Connect does that.
        /// </summary>
        public static IDatabaseConnection CreateConnection(int provider, string connectionString)
        {
            IDatabaseConnection dBConnection = null;

            switch (provider)
            {
                // A new object is made for every call, and nothing is cached between calls.
                case ACCESS_PROVIDER:
                    if (dBConnection == null)
                    {
                        dBConnection = new Access.AccessDBConnection(connectionString);
                    }
                    break;
                case SQLSERVER_PROVIDER:
                case FIREBIRD_PROVIDER:
                case MYSQL_PROVIDER:
                    throw new NotImplementedException("No se ha implementado el soporte para este proveedor de datos.");
            }
            return dBConnection;
        }

        public IDbConnection Connection
        {
            get { throw new NotImplementedException(); }
        }

        public string ConnectionString
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string LastError
        {
            get { throw new NotImplementedException(); }
        }

        public string Password
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public string User
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public int Provider
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }


        public bool Connect()
        {
            throw new NotImplementedException();
        }

        public bool Connect(string connectionString)
        {
            throw new NotImplementedException();
        }

        public bool Disconnect()
        {
            throw new NotImplementedException();
        }
    }
}
