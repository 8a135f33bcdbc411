/*
 * Contracts between Database, which runs SQL, and the connection classes, which hold the
 * connection string, the provider number and the underlying IDbConnection.
 */
namespace QuaneRix.DatabaseConnector
{
    public interface IDatabase
    {
        IDatabaseConnection DBConnection { get; }
        System.Data.IDataReader ExecuteQuery(string query);
        int ExecuteNonQuery(string nonQuery );
        
        bool Connect();
        bool Disconnect();
    }

    public interface IDatabaseConnection
    {
        int Provider { get; set; }
        string ConnectionString { get; set; }
        string User { get; set; }
        string Password { get; set; }

        System.Data.IDbConnection Connection { get; }
        string LastError { get; }

        /// <summary>
        /// AccessDBConnection returns false, with the reason in LastError, when opening fails.
        /// </summary>
        bool Connect();
        bool Connect(string connectionString);
        bool Disconnect();
        
    }
}
