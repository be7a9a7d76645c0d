// Stand-in for SQL Server Compact's SqlCeDataAdapter (not served by any registry): only the members
// that the tree's callers use; the query runs on the connection's local database file through SQLite.
using System.Data.SQLite;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeDataAdapter : IDisposable
    {
        private readonly SQLiteDataAdapter inner;

        public SqlCeDataAdapter(string selectCommandText, SqlCeConnection selectConnection)
        {
            inner = new SQLiteDataAdapter(selectCommandText, selectConnection.Inner);
        }

        // Opens and closes the connection itself when it is closed; returns the number of rows added.
        public int Fill(DataTable dataTable)
        {
            return inner.Fill(dataTable);
        }

        public void Dispose()
        {
            inner.Dispose();
        }
    }
}
