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
            byte[] header = new byte[16];
            using (System.IO.FileStream stream = System.IO.File.OpenRead(path))
            {
                int read = stream.Read(header, 0, header.Length);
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
            bool hasPassword = !string.IsNullOrEmpty(dbPassword);
            switch (dbType)
            {
                case BrandDatabaseType.Access:
                    return "Provider=Microsoft.Jet.OLEDB.4.0;" + (hasPassword ? "Jet OLEDB:Database Password=" + dbPassword + ";" : "") + "Data Source=" + path + ";";
                case BrandDatabaseType.SqlLite:
                    return "Data Source=" + path + ";Version=3;BinaryGUID=False;" + (hasPassword ? "Password=" + dbPassword + ";" : "");
                case BrandDatabaseType.SqlServer:
                    return "Data Source=" + path + ";" + (hasPassword ? "Password=" + dbPassword + ";" : "");
                default:
                    throw new NotSupportedException(dbType.ToString());
            }
        }

        public static DbConnection GetConnection(BrandDatabaseType dbType, string connectionString)
        {
            switch (dbType)
            {
                case BrandDatabaseType.Access:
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
            parameter.Value = value ?? DBNull.Value;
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
