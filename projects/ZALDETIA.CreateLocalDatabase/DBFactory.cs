using System;
using System.Data.OleDb;
using System.Data.SQLite;
using System.Data;
using System.Data.Common;


namespace ZALDETIA.CreateLocalDatabase
{
    /// <summary>
    /// Factory that maps a DataProviderType to the matching ADO.NET provider objects, so callers
    /// can work through the Db* base types for either Access or SQLite files.
    /// </summary>
    public class DBFactory
    {
        /// <summary>
        /// Creates and returns a Connection.
        /// </summary>
        /// <param name="providerType">The <see cref="ZALDETIA.CreateLocalDatabase.DataProviderType"/> which determines the type of <see cref="DbConnection"/> to return</param>
        /// <param name="conn">The string which contains all the parameters required to interface with the back end</param>
        /// <returns>A <see cref="DbConnection"/> object.</returns>
        public static DbConnection GetConnection(DataProviderType providerType, string conn)
        {
            // An unknown provider type yields null rather than an exception, so callers must check
            // the result before use.
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return new OleDbConnection(conn);
                case DataProviderType.SQLite:
                    // The second argument is the SQLite parseViaFramework flag, which makes the
                    // connection string parse with the framework's own parser instead of the
                    // SQLite one.
                    return new SQLiteConnection(conn, true);
                default:
                    return null;
            }
        }


        /// <summary>
        /// Creates and returns a Command.
        /// </summary>
        /// <param name="providerType">The <see cref="ZALDETIA.CreateLocalDatabase.DataProviderType"/> which determines the type of <see cref="DbCommand"/> to return</param>
        /// <returns>A <see cref="DbCommand"/> object.</returns>
        public static DbCommand GetCommand(DataProviderType providerType)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return new OleDbCommand();
                case DataProviderType.SQLite:
                    return new SQLiteCommand();
                default:
                    return null;
            }
        }

        /// <summary>
        /// Creates and returns a Command.
        /// </summary>
        /// <param name="providerType">The <see cref="ZALDETIA.CreateLocalDatabase.DataProviderType"/> which determines the type of <see cref="DbCommand"/> to return</param>
        /// <param name="sSQL">The string containing the SQL statement to execute.</param>
        /// <param name="conn">The <see cref="DbConnection"/> to be used by the <see cref="DbCommand"/>.</param>
        /// <returns>A <see cref="DbCommand"/> object.</returns>
        public static DbCommand GetCommand(DataProviderType providerType, string sSQL, IDbConnection conn)
        {
            // The connection is cast to the provider's concrete type, so passing a connection from
            // the other provider throws InvalidCastException.
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return new OleDbCommand(sSQL, (OleDbConnection)conn);
                case DataProviderType.SQLite:
                    return new SQLiteCommand(sSQL, (SQLiteConnection)conn);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Creates and returns a Command within a transaction.
        /// </summary>
        /// <param name="providerType">The <see cref="ZALDETIA.CreateLocalDatabase.DataProviderType"/> which determines the type of <see cref="DbCommand"/> to return</param>
        /// <param name="sSQL">The string containing the SQL statement to execute.</param>
        /// <param name="conn">The <see cref="DbConnection"/> to be used by the <see cref="DbCommand"/>.</param>
        /// <param name="trans">The transaction to be used by the <see cref="DbCommand"/>.</param>
        /// <returns>A <see cref="DbCommand"/> object.</returns>
        public static DbCommand GetCommand(DataProviderType providerType, string sSQL, IDbConnection conn, IDbTransaction trans)
        {
            // Both the connection and the transaction must belong to the same provider as
            // providerType, or the casts throw.
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return new OleDbCommand(sSQL, (OleDbConnection)conn, (OleDbTransaction)trans);
                case DataProviderType.SQLite:
                    return new SQLiteCommand(sSQL, (SQLiteConnection)conn, (SQLiteTransaction)trans);
                default:
                    return null;
            }
        }


        /// <summary>
        /// Creates and returns a DataAdapter.
        /// </summary>
        /// <param name="providerType">The <see cref="ZALDETIA.CreateLocalDatabase.DataProviderType"/> which determines the type of <see cref="DbDataAdapter"/> to return</param>
        /// <returns>A <see cref="DbDataAdapter"/> object.</returns>
        public static DbDataAdapter GetDataAdapter(DataProviderType providerType)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return new OleDbDataAdapter();
                case DataProviderType.SQLite:
                    return new SQLiteDataAdapter();
                default:
                    return null;
            }
        }

        /// <summary>
        /// Creates and returns a DataAdapter.
        /// </summary>
        /// <param name="providerType">The <see cref="ZALDETIA.CreateLocalDatabase.DataProviderType"/> which determines the type of <see cref="DbDataAdapter"/> to return</param>
        /// <param name="comm">The <see cref="DbCommand"/> to be used by the <see cref="DbDataAdapter"/></param>
        /// <returns>A <see cref="DbDataAdapter"/> object.</returns>
        public static DbDataAdapter GetDataAdapter(DataProviderType providerType, IDbCommand comm)
        {
            // The command must be of the provider's concrete type, or the cast throws.
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return new OleDbDataAdapter((OleDbCommand)comm);
                case DataProviderType.SQLite:
                    return new SQLiteDataAdapter((SQLiteCommand)comm);
                default:
                    return null;
            }
        }
        /// <summary>
        /// Gets a commandbuilder
        /// </summary>
        /// <param name="providerType">The provider type to create</param>
        /// <param name="dataAdapter">The data adapter to create it for</param>
        /// <returns>A <see cref="DbCommandBuilder"/> object.</returns>
        public static DbCommandBuilder GetCommandBuilder(DataProviderType providerType, IDbDataAdapter dataAdapter)
        {
            // Unlike the other factory methods, an unknown provider type throws here instead of
            // returning null.
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    // Square brackets quote identifiers, so generated INSERT and UPDATE statements
                    // work for table and column names that contain spaces or clash with reserved
                    // words.
                    return new OleDbCommandBuilder((OleDbDataAdapter)dataAdapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                case DataProviderType.SQLite:
                    return new SQLiteCommandBuilder((SQLiteDataAdapter)dataAdapter) { QuotePrefix = "[", QuoteSuffix = "]" };
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Gets the database file extension for a provider type.
        /// </summary>
        /// <param name="providerType">The provider type whose file extension is returned.</param>
        /// <param name="IncludeLeadingPeriod">Set to TRUE to include the leading period with the file extension.</param>
        /// <returns>The file extension, or null for an unknown provider type.</returns>
        public static string GetDbFileExtension(DataProviderType providerType, bool IncludeLeadingPeriod)
        {
            // For example, SQLite gives ".db3" with the leading period and "db3" without it.
            string sLeadString = (IncludeLeadingPeriod ? "." : string.Empty);

            switch (providerType)
            {
                case DataProviderType.OleDb:
                    return sLeadString + "mdb";
                case DataProviderType.SQLite:
                    return sLeadString + "db3";
                default:
                    return null;
            }
        }

        /// <summary>
        /// Return the appropriate connection string for the provider type.
        /// </summary>
        /// <param name="providerType">The provider type the connection string is built for.</param>
        /// <param name="Path">The path and file name of the local database</param>
        /// <param name="dbPassword">Set to null if the password is not set.</param>
        /// <returns>The connection string, or null for an unknown provider type.</returns>
        public static string GetConnectionString(DataProviderType providerType, string Path, string dbPassword)
        {
            switch (providerType)
            {
                case DataProviderType.OleDb:
                    // An empty password counts the same as null, so no password clause is added.
                    if (dbPassword != null && dbPassword.Length > 0)
                        return "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=" + dbPassword + ";Data Source=" + Path + ";";
                    return "Provider=Microsoft.Jet.OLEDB.4.0;" + "Data Source=" + Path + ";";
                case DataProviderType.SQLite:
                    if (dbPassword != null && dbPassword.Length > 0)
                    {
                        // New=True lets the SQLite provider create the file when it does not
                        // already exist.
                        return "Data Source=" + Path + ";Version=3;New=True;Compress=True;Password=" + dbPassword + ";";
                    }
                    return "Data Source=" + Path + ";Version=3;New=True;Compress=True;";
                default:
                    return null;
            }
        }

    }
}
