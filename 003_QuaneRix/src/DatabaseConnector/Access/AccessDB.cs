/*
 * Runs SQL text against a Microsoft Access database through the OleDbConnection held by an
 * AccessDBConnection.
 */
using System;
using System.Data;
using System.Data.OleDb;

namespace QuaneRix.DatabaseConnector.Access
{
    public class AccessDB : IDatabase
    {
        private AccessDBConnection _Connection;
        
        public IDatabaseConnection DBConnection
        {
            get 
            {
                return _Connection; 
            }
        }

        public AccessDB(IDatabaseConnection con)
        {
            // This cast throws InvalidCastException for any IDatabaseConnection other than an
            // AccessDBConnection.
            _Connection = (AccessDBConnection)con;
        }

        public bool Connect()
        {
            throw new NotImplementedException();
        }

        public bool Disconnect()
        {
            throw new NotImplementedException();
        }

        public int ExecuteNonQuery(string nonQuery)
        {
            // The connection must already be open, for example through DBConnection.Connect(),
            // since OleDb commands throw on a closed connection. Returns the affected row count.
            OleDbConnection conn = (OleDbConnection)DBConnection.Connection;
            
            OleDbCommand cmd = new OleDbCommand(nonQuery, conn);
            int res = cmd.ExecuteNonQuery();
            cmd.Dispose();

            return res;
        }

        public IDataReader ExecuteQuery(string query)
        {
            OleDbConnection conn = (OleDbConnection)DBConnection.Connection;

            OleDbCommand cmd = new OleDbCommand(query, conn);
            // The caller owns the returned reader and must close it.
            OleDbDataReader readers = cmd.ExecuteReader();

            cmd.Dispose ();

            return readers;
        }
    }
}
