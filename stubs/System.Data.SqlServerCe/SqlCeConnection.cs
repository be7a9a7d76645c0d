// Stand-in for SQL Server Compact's SqlCeConnection (not served by any registry): only the members
// that the tree's callers use. The local database file named by the connection string's Data Source
// is opened through SQLite (System.Data.SQLite); SQL Server Compact's file encryption (Password) is
// not reproduced.
using System.Data.Common;
using System.Data.SQLite;
using System.IO;

namespace System.Data.SqlServerCe
{
    public sealed class SqlCeConnection : DbConnection
    {
        internal SQLiteConnection Inner;
        // The readers its commands opened: as SQL Server Compact's, they end with the connection (an open one held the file's lock).
        internal readonly System.Collections.Generic.List<DbDataReader> Readers = new System.Collections.Generic.List<DbDataReader>();
        private string connectionString;

        public SqlCeConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString
        {
            get { return connectionString; }
            set
            {
                var given = new DbConnectionStringBuilder { ConnectionString = value };
                // A Windows path (folder\file.sdf) names the same file here.
                string file = ((string)given["Data Source"]).Replace('\\', Path.DirectorySeparatorChar);
                // As SQL Server Compact, a missing database file is an error, not a new empty database;
                // uniqueidentifier values are kept as text, so they compare with quoted Guid literals.
                Inner?.Dispose();
                Inner = new SQLiteConnection(new SQLiteConnectionStringBuilder { DataSource = file, FailIfMissing = true, BinaryGUID = false }.ConnectionString);
                connectionString = value;
            }
        }

        public override string Database => Inner.Database;

        public override string DataSource => Inner.DataSource;

        public override string ServerVersion => Inner.ServerVersion;

        public override ConnectionState State => Inner.State;

        public override void Open()
        {
            Inner.Open();
        }

        public override void Close()
        {
            Readers.ForEach(reader => reader.Close());
            Readers.Clear();
            Inner.Close();
        }

        public override void ChangeDatabase(string databaseName)
        {
            Inner.ChangeDatabase(databaseName);
        }

        /// <summary>
        /// The database file's schema collection of that name; its "Tables" name user tables TABLE,
        /// as LocalDatabaseCopy reads them.
        /// </summary>
        public override DataTable GetSchema(string collectionName)
        {
            DataTable schema = Inner.GetSchema(collectionName);
            if (schema.Columns.Contains("TABLE_TYPE"))
                foreach (DataRow row in schema.Rows)
                    if ((string)row["TABLE_TYPE"] == "table")
                        row["TABLE_TYPE"] = "TABLE";
            return schema;
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            return Inner.BeginTransaction(isolationLevel);
        }

        protected override DbCommand CreateDbCommand()
        {
            return new SqlCeCommand(null, this);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                Inner.Dispose();
            base.Dispose(disposing);
        }
    }
}
