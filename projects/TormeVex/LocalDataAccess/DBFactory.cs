/*
 * Creates ADO.NET connections, commands, parameters, adapters and command builders for three
 * providers: Access through OleDb, SQLite, and SQL Server. It also builds connection strings and
 * reads and writes GUIDs in each provider's form. The core overloads switch on BrandDatabaseType.
 * The DataProviderType overloads map through ToBrandDatabaseType and delegate to them, so any
 * provider type outside the three ends in NotSupportedException. A typical sequence is
 * GetDataProviderType on the file, then GetPassword, GetConnectionString and GetConnection, then
 * commands and parameters that must come from the same provider.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Data.SQLite;
using TormeVex.Brands;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// Makes the ADO.NET objects of the local database's provider: Access (OleDb), SQLite or SQL
    /// Server. Connections, commands and adapters passed in must be of that provider.
    /// </summary>
    public static class DBFactory
    {
        /// <summary>
        /// The provider of a local database file: SQLite when the file starts with the SQLite
        /// header, else OleDb (an Access file).
        /// </summary>
        public static TormeVex.DataProviderType GetDataProviderType(string path)
        {
            // Only the first 16 bytes are compared. A shorter file or any other header falls
            // through to OleDb, and a missing file makes OpenRead throw.
            byte[] header = new byte[16];
            using (System.IO.FileStream stream = System.IO.File.OpenRead(path))
            {
                int read = stream.Read(header, 0, header.Length);
                // Stream.Read may return fewer bytes than asked; that case counts as not SQLite.
                if (read == header.Length && System.Text.Encoding.ASCII.GetString(header) == "SQLite format 3\0")
                {
                    return TormeVex.DataProviderType.SQLite;
                }
            }
            return TormeVex.DataProviderType.OleDb;
        }

        /// <summary>
        /// The connection string of the database file at path. SQLite keeps GUIDs as text, which the
        /// queries that compare them with quoted literals rely on.
        /// </summary>
        public static string GetConnectionString(BrandDatabaseType dbType, string path, string dbPassword)
        {
            // A null or empty password adds no password clause at all, rather than an empty one.
            bool hasPassword = !string.IsNullOrEmpty(dbPassword);
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    // The Jet 4.0 OLE DB provider is used for Access files.
                    return "Provider=Microsoft.Jet.OLEDB.4.0;" + (hasPassword ? "Jet OLEDB:Database Password=" + dbPassword + ";" : "") + "Data Source=" + path + ";";
                case BrandDatabaseType.SqlLite:
                    // BinaryGUID=False makes System.Data.SQLite store GUIDs as text.
                    // AddParameterGuid and GetGuidSyntax depend on this.
                    return "Data Source=" + path + ";Version=3;BinaryGUID=False;" + (hasPassword ? "Password=" + dbPassword + ";" : "");
                case BrandDatabaseType.SqlServer:
                    // For SQL Server, path is placed as the Data Source.
                    return "Data Source=" + path + ";" + (hasPassword ? "Password=" + dbPassword + ";" : "");
                default:
                    // This includes BrandDatabaseType.NotFound, which ToBrandDatabaseType returns
                    // for unmapped provider types.
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        public static DbConnection GetConnection(BrandDatabaseType dbType, string connectionString)
        {
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    // The connection is returned unopened; the caller opens and disposes it.
                    return new OleDbConnection(connectionString);
                case BrandDatabaseType.SqlLite:
                    return new SQLiteConnection(connectionString);
                case BrandDatabaseType.SqlServer:
                    return new SqlConnection(connectionString);
                default:
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        public static DbCommand GetCommand(BrandDatabaseType dbType)
        {
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    return new OleDbCommand();
                case BrandDatabaseType.SqlLite:
                    return new SQLiteCommand();
                case BrandDatabaseType.SqlServer:
                    return new SqlCommand();
                default:
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        public static DbCommand GetCommand(BrandDatabaseType dbType, string sql, DbConnection connection)
        {
            // The command takes the SQL and connection but gets no transaction or parameters here.
            DbCommand command = GetCommand(dbType);
            command.CommandText = sql;
            command.Connection = connection;
            return command;
        }

        public static DbParameter GetParameter(BrandDatabaseType dbType)
        {
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    return new OleDbParameter();
                case BrandDatabaseType.SqlLite:
                    return new SQLiteParameter();
                case BrandDatabaseType.SqlServer:
                    return new SqlParameter();
                default:
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        /// <summary>A parameter with the value's type; a Guid is typed as one.</summary>
        public static DbParameter GetParameter(BrandDatabaseType dbType, string name, object value)
        {
            DbParameter parameter = GetParameter(dbType);
            parameter.ParameterName = name;
            // Null is turned into DBNull.Value, which is how ADO.NET passes SQL NULL.
            parameter.Value = value ?? DBNull.Value;
            // Only a Guid gets an explicit DbType; other values leave the type to the provider's
            // inference from Value.
            if (value is Guid)
            {
                parameter.DbType = DbType.Guid;
            }
            return parameter;
        }

        public static DbDataAdapter GetDataAdapter(BrandDatabaseType dbType, DbCommand selectCommand)
        {
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    // Each cast throws InvalidCastException if the command came from a different
                    // provider than dbType.
                    return new OleDbDataAdapter((OleDbCommand)selectCommand);
                case BrandDatabaseType.SqlLite:
                    return new SQLiteDataAdapter((SQLiteCommand)selectCommand);
                case BrandDatabaseType.SqlServer:
                    return new SqlDataAdapter((SqlCommand)selectCommand);
                default:
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        /// <summary>Attaches a command builder, which makes the adapter's insert, update and delete commands.</summary>
        public static DbCommandBuilder BuildCommand(BrandDatabaseType dbType, DbDataAdapter adapter)
        {
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    // Brackets quote table and column names in the generated INSERT, UPDATE and
                    // DELETE statements, so names with spaces or reserved words still work. The
                    // builder must stay attached to the adapter until its Update runs.
                    return new OleDbCommandBuilder((OleDbDataAdapter)adapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                case BrandDatabaseType.SqlLite:
                    return new SQLiteCommandBuilder((SQLiteDataAdapter)adapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                case BrandDatabaseType.SqlServer:
                    return new SqlCommandBuilder((SqlDataAdapter)adapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                default:
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        /// <summary>The local database's password (DBSecurity's), by the provider GetDataProviderType gives.</summary>
        public static string GetPassword(TormeVex.DataProviderType providerType, string path)
        {
            // DBSecurity.GetLocalDBPassword receives the mapped BrandDatabaseType along with the
            // path.
            return DBSecurity.GetLocalDBPassword(ToBrandDatabaseType(providerType), path);
        }

        public static string GetConnectionString(TormeVex.DataProviderType providerType, string path, string dbPassword)
        {
            return GetConnectionString(ToBrandDatabaseType(providerType), path, dbPassword);
        }

        public static DbConnection GetConnection(TormeVex.DataProviderType providerType, string connectionString)
        {
            return GetConnection(ToBrandDatabaseType(providerType), connectionString);
        }

        public static DbCommand GetCommand(TormeVex.DataProviderType providerType, string sql, DbConnection connection)
        {
            return GetCommand(ToBrandDatabaseType(providerType), sql, connection);
        }

        /// <summary>A command of the connection's own provider (any provider, ODBC included) with the SQL.</summary>
        public static DbCommand GetCommand(TormeVex.DataProviderType providerType, string sql, IDbConnection connection)
        {
            // providerType is not used here; the command comes from the connection itself, so it
            // matches whatever provider that connection belongs to. A DbConnection argument binds
            // to the overload above, which is more specific.
            DbCommand command = (DbCommand)connection.CreateCommand();
            command.CommandText = sql;
            return command;
        }

        /// <summary>An unopened connection of the provider, its connection string set later.</summary>
        public static DbConnection GetConnection(TormeVex.DataProviderType providerType)
        {
            // An empty connection string; the caller sets ConnectionString before opening.
            return GetConnection(ToBrandDatabaseType(providerType), string.Empty);
        }

        public static DbCommand GetCommand(TormeVex.DataProviderType providerType)
        {
            return GetCommand(ToBrandDatabaseType(providerType));
        }

        public static DbParameter GetParameter(TormeVex.DataProviderType providerType)
        {
            return GetParameter(ToBrandDatabaseType(providerType));
        }

        public static DbParameter GetParameter(TormeVex.DataProviderType providerType, string name, object value)
        {
            return GetParameter(ToBrandDatabaseType(providerType), name, value);
        }

        public static DbDataAdapter GetDataAdapter(TormeVex.DataProviderType providerType, DbCommand selectCommand)
        {
            return GetDataAdapter(ToBrandDatabaseType(providerType), selectCommand);
        }

        public static DbCommandBuilder BuildCommand(TormeVex.DataProviderType providerType, DbDataAdapter adapter)
        {
            return BuildCommand(ToBrandDatabaseType(providerType), adapter);
        }

        /// <summary>
        /// The connection string of a local database; a SQLite file may be given a page cache of
        /// bufferSize pages when useBuffer is set.
        /// </summary>
        public static string GetConnectionString(TormeVex.DataProviderType providerType, string path, string dbPassword, bool useBuffer, int bufferSize)
        {
            string connectionString = GetConnectionString(providerType, path, dbPassword);
            // The cache setting is added only when all three hold: useBuffer is set, bufferSize is
            // positive, and the provider is SQLite. For example, SQLite with bufferSize 2000 gets
            // ";Cache Size=2000" appended, while OleDb or a size of 0 leaves the string unchanged.
            if (useBuffer && bufferSize > 0 && providerType == TormeVex.DataProviderType.SQLite)
            {
                connectionString += ";Cache Size=" + bufferSize;
            }
            return connectionString;
        }

        public static void AddParameterInt32(IDbCommand command, string name, int value)
        {
            AddParameter(command, name, DbType.Int32, value);
        }

        public static void AddParameterDate(IDbCommand command, string name, DateTime value)
        {
            AddParameter(command, name, DbType.DateTime, value);
        }

        /// <summary>A text parameter of at most size characters; with emptyAsNull an empty text is stored as NULL.</summary>
        public static void AddParameterAnsiString(IDbCommand command, string name, string value, int size, bool emptyAsNull)
        {
            // With emptyAsNull set, null and "" both become DBNull. Without it, null becomes "",
            // so the column always receives text. Size is set on the parameter that AddParameter
            // returns.
            AddParameter(command, name, DbType.AnsiString, emptyAsNull && string.IsNullOrEmpty(value) ? (object)DBNull.Value : value ?? string.Empty).Size = size;
        }

        public static void AddParameterUnicodeString(IDbCommand command, string name, string value, int size, bool emptyAsNull)
        {
            AddParameter(command, name, DbType.String, emptyAsNull && string.IsNullOrEmpty(value) ? (object)DBNull.Value : value ?? string.Empty).Size = size;
        }

        /// <summary>A GUID parameter; SQLite files keep GUIDs as text (BinaryGUID=False), so there it is passed as text.</summary>
        public static void AddParameterGuid(IDbCommand command, string name, Guid value, TormeVex.DataProviderType? providerType)
        {
            // A Nullable comparison, so a null providerType takes the DbType.Guid branch.
            if (providerType == TormeVex.DataProviderType.SQLite)
            {
                // The hyphenated text form, matching how a BinaryGUID=False SQLite file stores it.
                AddParameter(command, name, DbType.String, value.ToString());
            }
            else
            {
                AddParameter(command, name, DbType.Guid, value);
            }
        }

        private static IDbDataParameter AddParameter(IDbCommand command, string name, DbType type, object value)
        {
            // The parameter is created by the command itself, so its provider type always matches
            // the command's.
            IDbDataParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = value;
            command.Parameters.Add(parameter);
            return parameter;
        }

        /// <summary>A GUID read from a row: a Guid, its text or its 16 bytes; NULL gives Guid.Empty.</summary>
        public static Guid GetGUID(TormeVex.DataProviderType? providerType, object value)
        {
            // NULL from the database, or no value at all, reads as Guid.Empty.
            if (value == null || value is DBNull)
            {
                return Guid.Empty;
            }
            if (value is Guid)
            {
                return (Guid)value;
            }
            byte[] bytes = value as byte[];
            // Byte arrays must be 16 long or new Guid throws ArgumentException. Any other value
            // goes through ToString, and text that isn't a GUID throws FormatException.
            return bytes != null ? new Guid(bytes) : new Guid(value.ToString());
        }

        /// <summary>A GUID as a literal in the provider's SQL: ODBC escape syntax, else quoted text.</summary>
        public static string GetGuidSyntax(TormeVex.DataProviderType providerType, Guid value)
        {
            // For ODBC the GUID is wrapped in the escape form {guid {…}}. Every other provider
            // gets it as a quoted string, which matches the text GUIDs of a SQLite file.
            return providerType == TormeVex.DataProviderType.ODBC ? "{guid {" + value + "}}" : "'" + value + "'";
        }

        /// <summary>
        /// Only OleDb, SQLite and SqlServer are mapped. ODBC or any other value becomes NotFound,
        /// which every BrandDatabaseType switch above rejects with NotSupportedException.
        /// </summary>
        private static BrandDatabaseType ToBrandDatabaseType(TormeVex.DataProviderType providerType)
        {
            switch (providerType)
            {
                case TormeVex.DataProviderType.OleDb:
                    return BrandDatabaseType.Access;
                case TormeVex.DataProviderType.SQLite:
                    return BrandDatabaseType.SqlLite;
                case TormeVex.DataProviderType.SqlServer:
                    return BrandDatabaseType.SqlServer;
                default:
                    return BrandDatabaseType.NotFound;
            }
        }
    }
}
