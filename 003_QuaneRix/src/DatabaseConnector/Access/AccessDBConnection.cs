/*
 * Holds the connection settings for a Microsoft Access database, and opens and closes an
 * OleDbConnection built from them. ConnectionString and Connect(string) put a Jet OLE DB provider
 * prefix before the given data source. Connection creates the OleDbConnection the first time it is
 * read. Connect and Disconnect report open and close failures through a boolean result and
 * LastError.
 */
using System;
using System.Data;
using System.Data.OleDb;

namespace QuaneRix.DatabaseConnector.Access
{
    class AccessDBConnection : IDatabaseConnection
    {
        #region Private members
        private string _ConnectionString;
        private string _Usser;
        private string _Password;
        private IDbConnection _Connection;
        private string _LastError;
        /// <summary>
        /// Provider code, one of the DatabaseConnection constants; it defaults to 0, which is
        /// ACCESS_PROVIDER.
        /// </summary>
        private int _Provider;
        #endregion
        #region Ctor
        public AccessDBConnection()
        {

        }

        public AccessDBConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }
        #endregion
        #region IDatabaseConnection impl
        public IDbConnection Connection
        {
            get
            {
                // The connection string is copied only when the OleDbConnection is first built; a
                // later change to _ConnectionString doesn't reach an existing connection.
                if (_Connection == null)
                {
                    _Connection = new OleDbConnection();
                    _Connection.ConnectionString = _ConnectionString;
                }
                return _Connection;
            }
        }

        public string ConnectionString
        {
            get
            {
                return _ConnectionString;
            }
            set
            {
                // The value is the data source, so "C:\db.mdb" gives
                // "Provider=Microsoft.Jet.OLEDB.4.0;Data source= C:\db.mdb"; an empty value still
                // leaves the provider prefix.
                string val = _ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source= " + value;
                _ConnectionString = val;
            }
        }

        public string Password
        {
            get
            {
                return _Password;
            }
            set
            {
                _Password = value;
            }
        }

        public string User
        {
            get
            {
                return _Usser;
            }
            set
            {
                _Usser = value;
            }
        }

        protected OleDbConnection InternalConnection
        {
            get
            {
                OleDbConnection con = (OleDbConnection)Connection;
                return con;
            }
        }
        
        public string LastError
        {
            get
            {
                return _LastError;
            }
        }

        public int Provider
        {
            get
            {
                return _Provider;
            }
            set
            {
                _Provider = value;
            }
        }

        public bool Connect()
        {
            bool result = false;

            // Reached only when no string was ever set, as with the parameterless constructor,
            // since every setting path leaves a non-empty string.
            if (String.IsNullOrEmpty(_ConnectionString))
            {
                throw new Exception("Cadena de conexión no establecida. Por favor, establezca la cadena de conexión.");
            }

            try
            {
                // Opening an already open connection would throw, so the open is skipped and still
                // counts as success.
                if (InternalConnection.State != System.Data.ConnectionState.Open)
                    InternalConnection.Open();

                result = true;
            }
            catch (Exception ex)
            {
                result = false;
                _Connection.Close();
                _LastError = ex.Message;
            }
           
            return result;
        }

        public bool Connect(string connectionString)
        {
            _ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source= " + connectionString;
            return Connect();
        }

        public bool Disconnect()
        {
            bool result = true;
            try
            {
                // If Connection was never read, _Connection is null and the call ends in the catch
                // with a false result.
                _Connection.Close();
            }
            catch (Exception ex)
            {
                result = false;
                _LastError = "Error en la desconexión de la base de datos: " + ex.Message;
            }
            return result;
        }
        #endregion
    }
}
