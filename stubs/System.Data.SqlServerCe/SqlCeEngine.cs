// Stand-in for SQL Server Compact's SqlCeEngine (not served by any registry): compacts the local
// database file in place, through SQLite's VACUUM. The encryption password given in the destination
// connection string is not reproduced.
using System.Data.SQLite;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeEngine : IDisposable
    {
        private readonly string connectionString;

        public SqlCeEngine(string connectionString)
        {
            this.connectionString = connectionString;
        }

        public void Compact(string destinationConnectionString)
        {
            using (SqlCeConnection connection = new SqlCeConnection(connectionString))
            {
                connection.Open();
                using (SQLiteCommand command = new SQLiteCommand("VACUUM", connection.Inner))
                    command.ExecuteNonQuery();
            }
        }

        public void Dispose()
        {
        }
    }
}
