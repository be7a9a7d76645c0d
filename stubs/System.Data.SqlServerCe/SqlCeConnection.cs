// Stand-in for SQL Server Compact's SqlCeConnection (not served by any registry): only the members
// that the tree's callers use. The local database file named by the connection string's Data Source
// is opened through SQLite (System.Data.SQLite); SQL Server Compact's file encryption (Password) is
// not reproduced.
using System.Data.Common;
using System.Data.SQLite;
using System.IO;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnection : IDisposable
    {
        internal readonly SQLiteConnection Inner;

        public SqlCeConnection(string connectionString)
        {
            var given = new DbConnectionStringBuilder { ConnectionString = connectionString };
            // A Windows path (folder\file.sdf) names the same file here.
            string file = ((string)given["Data Source"]).Replace('\\', Path.DirectorySeparatorChar);
            // As SQL Server Compact, a missing database file is an error, not a new empty database.
            Inner = new SQLiteConnection(new SQLiteConnectionStringBuilder { DataSource = file, FailIfMissing = true }.ConnectionString);
        }

        public void Dispose()
        {
            Inner.Dispose();
        }
    }
}
