/*
 * Creates provider-specific ADO.NET objects (connections, commands, parameters, adapters and
 * command builders) from a DataProviderType, so that callers can work through the common Db base
 * classes. A database file's provider comes from its extension and its password from a .dat file
 * beside it, and OpenConnection chains these with the connection string to return an open
 * connection. Objects made for one provider must be passed only to methods called with that same
 * provider, because the adapter and builder factories cast to the provider's own classes.
 * Compaction is done for SQLite and SQL Server Compact files only.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SQLite;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.IO;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Maps a DataProviderType to the ADO.NET provider objects of the local databases (Access,
    /// SQL Server Compact, SQLite, SQL Server).
    /// </summary>
    public static class DBFactory
    {
        /// <summary>The provider of a database file, from its extension.</summary>
        public static DataProviderType GetDataProviderType(string path)
        {
            // The comparison ignores case, so DATA.SDF gives SQLCE. A null path, a missing
            // extension, .mdb or any other extension falls to OleDb, and SQLServer is never
            // returned here.
            switch ((Path.GetExtension(path ?? string.Empty) ?? string.Empty).ToLowerInvariant())
            {
                case ".sdf": return DataProviderType.SQLCE;
                case ".db3":
                case ".db": return DataProviderType.SQLite;
                default: return DataProviderType.OleDb;
            }
        }

        public static string GetDbFileExtension(DataProviderType providerType, bool includeLeadingPeriod)
        {
            string lead = includeLeadingPeriod ? "." : string.Empty;
            // This is not the inverse of GetDataProviderType: a .db file maps to SQLite, but
            // SQLite's extension here is always db3. SQLServer and any other type give null.
            switch (providerType)
            {
                case DataProviderType.OleDb: return lead + "mdb";
                case DataProviderType.SQLite: return lead + "db3";
                case DataProviderType.SQLCE: return lead + "sdf";
                default: return null;
            }
        }

        /// <summary>The password of a local database: the encrypted .dat file of the same name beside it; null where there is none.</summary>
        public static string GetPassword(DataProviderType providerType, string path)
        {
            // For store.sdf this is store.dat in the same folder.
            string passwordFile = Path.ChangeExtension(path, ".dat");
            // Access files never get a password from here, even when a .dat file exists.
            if (providerType == DataProviderType.OleDb || !File.Exists(passwordFile))
                return null;
            return new Encryption().Decrypt(passwordFile);
        }

        public static string GetConnectionString(DataProviderType providerType, string path, string dbPassword)
        {
            // A null or empty password leaves the password clause out; otherwise the password is
            // inserted as given. For SQLite, path store.db3 and password pw yield Data
            // Source=store.db3;Version=3;Password=pw;.
            bool hasPassword = !string.IsNullOrEmpty(dbPassword);
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return "Provider=Microsoft.Jet.OLEDB.4.0;" + (hasPassword ? "Jet OLEDB:Database Password=" + dbPassword + ";" : string.Empty) + "Data Source=" + path + ";";
                case DataProviderType.SQLite:
                    return "Data Source=" + path + ";Version=3;" + (hasPassword ? "Password=" + dbPassword + ";" : string.Empty);
                case DataProviderType.SQLCE:
                    return "Data Source=" + path + ";" + (hasPassword ? "Password=" + dbPassword + ";" : string.Empty);
                default:
                    // For SQLServer and any other type, the path argument is returned unchanged,
                    // so it must already be a full connection string.
                    return path;
            }
        }

        /// <summary>Opens a local database file by its path, with the provider its extension gives and the password of its key file.</summary>
        public static DbConnection OpenConnection(string path, out DataProviderType providerType)
        {
            providerType = GetDataProviderType(path);
            // GetDataProviderType yields only OleDb, SQLite or SQLCE, so GetConnection returns an
            // object here rather than null; on Mono an OleDb path throws instead.
            DbConnection connection = GetConnection(providerType, GetConnectionString(providerType, path, GetPassword(providerType, path)));
            // The connection is returned open, and the caller owns it and must close or dispose
            // it.
            connection.Open();
            return connection;
        }

        public static DbConnection GetConnection(DataProviderType providerType, string connectionString)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    // Mono has no OLE DB: its OleDbConnection throws even from its finalizer, which ends the process.
                    if (Type.GetType("Mono.Runtime") != null)
                        throw new NotSupportedException("Access databases (OLE DB) can't be opened on this runtime.");
                    return new OleDbConnection(connectionString);
                case DataProviderType.SQLCE: return new SqlCeConnection(connectionString);
                case DataProviderType.SQLite: return new SQLiteConnection(connectionString);
                case DataProviderType.SQLServer: return new SqlConnection(connectionString);
                default: return null;
            }
        }

        public static DbCommand GetCommand(DataProviderType providerType)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb: return new OleDbCommand();
                case DataProviderType.SQLCE: return new SqlCeCommand();
                case DataProviderType.SQLite: return new SQLiteCommand();
                case DataProviderType.SQLServer: return new SqlCommand();
                default: return null;
            }
        }

        public static DbCommand GetCommand(DataProviderType providerType, string sql, IDbConnection connection)
        {
            DbCommand command = GetCommand(providerType);
            // With an unhandled provider, the null command is returned without touching sql or
            // connection.
            if (command != null)
            {
                command.CommandText = sql;
                // The cast requires a DbConnection, and it should come from GetConnection with the
                // same provider type, because each provider's command expects its own connection
                // class.
                command.Connection = (DbConnection)connection;
            }
            return command;
        }

        public static DbParameter GetParameter(DataProviderType providerType)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb: return new OleDbParameter();
                case DataProviderType.SQLCE: return new SqlCeParameter();
                case DataProviderType.SQLite: return new SQLiteParameter();
                case DataProviderType.SQLServer: return new SqlParameter();
                default: return null;
            }
        }

        public static DbParameter GetParameter(DataProviderType providerType, string name, object value)
        {
            DbParameter parameter = GetParameter(providerType);
            if (parameter != null)
            {
                parameter.ParameterName = name;
                // A null value becomes DBNull.Value, which ADO.NET sends as SQL NULL, whereas a
                // null Value counts as no value supplied.
                parameter.Value = value ?? DBNull.Value;
            }
            return parameter;
        }

        public static DbDataAdapter GetDataAdapter(DataProviderType providerType, IDbCommand selectCommand)
        {
            switch (providerType)
            {
                // selectCommand must be the provider's own command class, such as one from
                // GetCommand with the same type; any other class throws InvalidCastException.
                case DataProviderType.OleDb: return new OleDbDataAdapter((OleDbCommand)selectCommand);
                case DataProviderType.SQLCE: return new SqlCeDataAdapter((SqlCeCommand)selectCommand);
                case DataProviderType.SQLite: return new SQLiteDataAdapter((SQLiteCommand)selectCommand);
                case DataProviderType.SQLServer: return new SqlDataAdapter((SqlCommand)selectCommand);
                default: return null;
            }
        }

        public static DbDataAdapter GetDataAdapter(DataProviderType providerType, string sql, DbConnection connection)
        {
            return GetDataAdapter(providerType, GetCommand(providerType, sql, connection));
        }

        /// <summary>A command builder whose brackets quote names with spaces or reserved words.</summary>
        public static DbCommandBuilder GetCommandBuilder(DataProviderType providerType, IDbDataAdapter dataAdapter)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb: return new OleDbCommandBuilder((OleDbDataAdapter)dataAdapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                case DataProviderType.SQLCE: return new SqlCeCommandBuilder((SqlCeDataAdapter)dataAdapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                case DataProviderType.SQLite: return new SQLiteCommandBuilder((SQLiteDataAdapter)dataAdapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                // SQL Server keeps the builder's own quoting.
                case DataProviderType.SQLServer: return new SqlCommandBuilder((SqlDataAdapter)dataAdapter);
                // Unlike the other factories, an unhandled type throws rather than returning null.
                default: throw new NotSupportedException(providerType.ToString());
            }
        }

        /// <summary>A Guid as a literal of the provider's SQL.</summary>
        public static string GetGuidSyntax(DataProviderType providerType, Guid value)
        {
            // A Guid's default text is 32 hex digits in hyphenated groups; OleDb wraps it in {guid
            // {…}}, and the other providers take the same text in single quotes.
            return providerType == DataProviderType.OleDb ? "{guid {" + value + "}}" : "'" + value + "'";
        }

        /// <summary>A Guid column's value, which SQLite returns as text.</summary>
        public static Guid GetGUID(DataProviderType providerType, object value)
        {
            // The checks run from a native Guid, to a byte array, to text. A byte array that is
            // not 16 bytes long, or text that is not a Guid, throws.
            if (value is Guid)
                return (Guid)value;
            if (value is byte[])
                return new Guid((byte[])value);
            // Null and DBNull both map to Guid.Empty.
            return value == null || value is DBNull ? Guid.Empty : new Guid(value.ToString());
        }

        public static bool CompactDatabase(DataProviderType providerType, string path, out string message)
        {
            // The same password is passed as both old and new, so the file keeps its password, and
            // for SQLite no ChangePassword call follows.
            string password = GetPassword(providerType, path);
            return CompactDatabase(providerType, path, password, password, out message);
        }

        /// <summary>
        /// Compacts a local database, giving it newPassword. SQLite runs VACUUM, SQL Server Compact
        /// its engine's Compact; the others have no engine here and report it in message.
        /// </summary>
        public static bool CompactDatabase(DataProviderType providerType, string path, string oldPassword, string newPassword, out string message)
        {
            // Assigned first so that the out value is empty on every successful return.
            message = string.Empty;
            if (providerType == DataProviderType.SQLCE)
            {
                // The engine opens the file with oldPassword.
                using (SqlCeEngine engine = new SqlCeEngine(GetConnectionString(providerType, path, oldPassword)))
                    engine.Compact(string.IsNullOrEmpty(newPassword) ? null : "Password=" + newPassword + ";");
                return true;
            }
            // OleDb, SQLServer and any other type stop here, returning false with a message that
            // names the type and path.
            if (providerType != DataProviderType.SQLite)
            {
                message = "No engine to compact a " + providerType + " database here: " + path;
                return false;
            }
            using (SQLiteConnection connection = new SQLiteConnection(GetConnectionString(providerType, path, oldPassword)))
            {
                connection.Open();
                // VACUUM rebuilds the whole file to drop free pages, using the connection opened
                // with the old password.
                using (SQLiteCommand command = new SQLiteCommand("VACUUM", connection))
                    command.ExecuteNonQuery();
                // This is a string comparison in which null and empty count as different, so
                // switching between them still calls ChangePassword, on the same connection after
                // VACUUM.
                if (newPassword != oldPassword)
                    connection.ChangePassword(newPassword);
            }
            return true;
        }
    }
}
