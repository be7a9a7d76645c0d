// Stand-in for SQL Server Compact's SqlCeCommand (not served by any registry): the command runs on
// its connection's local database file through a SQLite command, with its parameters' current names
// and values bound at each execution; SQL Server Compact's row limit (SELECT TOP (n) ...) runs as SQLite's LIMIT n.
using System.Data.Common;
using System.Data.SQLite;
using System.Text.RegularExpressions;

namespace System.Data.SqlServerCe
{
    /// <summary>
    /// Runs its text and parameters through one SQLite command, which Bound rebuilds before each
    /// execution. Each reader it opens is recorded on the connection, after the closed ones there
    /// are dropped.
    /// </summary>
    public sealed class SqlCeCommand : DbCommand
    {
        private readonly SQLiteCommand inner = new SQLiteCommand();
        private readonly SqlCeParameterCollection parameters = new SqlCeParameterCollection();
        private static readonly Regex top = new Regex(@"^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+(.*?)\s*;?\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
        private SqlCeConnection connection;
        private string commandText;

        public SqlCeCommand()
        {
        }

        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            CommandText = commandText;
            this.connection = connection;
        }

        public override string CommandText
        {
            get { return commandText; }
            set { commandText = value; }
        }

        public override int CommandTimeout
        {
            get { return inner.CommandTimeout; }
            set { inner.CommandTimeout = value; }
        }

        public override CommandType CommandType { get; set; } = CommandType.Text;

        public override bool DesignTimeVisible { get; set; }

        public override UpdateRowSource UpdatedRowSource { get; set; }

        protected override DbConnection DbConnection
        {
            get { return connection; }
            set { connection = (SqlCeConnection)value; }
        }

        protected override DbParameterCollection DbParameterCollection => parameters;

        protected override DbTransaction DbTransaction
        {
            get { return inner.Transaction; }
            set { inner.Transaction = (SQLiteTransaction)value; }
        }

        public override void Cancel()
        {
            inner.Cancel();
        }

        /// <summary>
        /// Prepare does nothing in this stub, unlike SQL Server Compact's, which prepares the
        /// command on the data source.
        /// </summary>
        public override void Prepare()
        {
        }

        protected override DbParameter CreateDbParameter()
        {
            return new SqlCeParameter();
        }

        public override int ExecuteNonQuery()
        {
            return Bound().ExecuteNonQuery();
        }

        public override object ExecuteScalar()
        {
            return Bound().ExecuteScalar();
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            DbDataReader reader = Bound().ExecuteReader(behavior);
            connection?.Readers.RemoveAll(open => open.IsClosed);
            connection?.Readers.Add(reader);
            return reader;
        }

        // The SQLite command on this command's connection, with the parameters as they stand now.
        private SQLiteCommand Bound()
        {
            inner.Connection = connection?.Inner;
            inner.CommandText = commandText == null ? null : top.Replace(commandText, "SELECT $2 LIMIT $1");
            inner.Parameters.Clear();
            foreach (SqlCeParameter parameter in parameters)
            {
                SQLiteParameter bound = new SQLiteParameter(parameter.ParameterName, parameter.Value ?? DBNull.Value);
                if (parameter.TypeSet)
                    bound.DbType = parameter.DbType;
                inner.Parameters.Add(bound);
            }
            return inner;
        }
    }
}
