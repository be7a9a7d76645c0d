/*
 * Builds extra tables in a local SQLite database file and checks whether a SQL Server database
 * holds a custom schema. AddCustomTables reads a schema script from the server's CustomSchema
 * table over a connection the caller has already opened. It then opens the local file through
 * DBFactory and runs that script, and, when NFRC release settings are present, creates
 * NFRCRatingsRelease and drops NFRCRatings. Of the two HasCustomSchema overloads, the string one
 * opens its own connection and delegates to the other.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SQLite;
using TormeVex;

namespace ZALDETIA.CreateLocalDatabase
{
    public class DataAccessHelper
    {
        #region Public Methods
        public static void AddCustomTables(SqlConnection conn, string localDB, DataProviderType providerType, PublishPKInfoByBrand PublishPKInfoByBrand)
        {
            string sqliteSchemaScriptFromCustomSchema = null;

            // Only the first column of the first row is read; no rows or a NULL value both become
            // an empty string, which counts as no script.
            using (SqlCommand commandGetThisSchema = new SqlCommand("SELECT SQLiteSchemaScript FROM CustomSchema", conn))
                sqliteSchemaScriptFromCustomSchema = Convert.ToString(commandGetThisSchema.ExecuteScalar());

            bool createTablesFromCustomSchema = !string.IsNullOrEmpty(sqliteSchemaScriptFromCustomSchema);

            bool NFRCRatingsReleaseExistsLocally = PublishPKInfoByBrand.UseNFRCRatingsReleaseFunctionality;

            if (createTablesFromCustomSchema || NFRCRatingsReleaseExistsLocally)
            {
                // providerType must be SQLite, since the result is cast to SQLiteConnection; the
                // connection string is built without a password.
                using (var dbConnection = (SQLiteConnection)DBFactory.GetConnection(providerType, DBFactory.GetConnectionString(providerType, localDB, null)))
                {
                    using (var dbCommand = dbConnection.CreateCommand())
                    {
                        dbConnection.Open();
                        if (createTablesFromCustomSchema)
                        {
                            dbCommand.CommandText = sqliteSchemaScriptFromCustomSchema;
                            dbCommand.ExecuteNonQuery();
                        }
                        if (NFRCRatingsReleaseExistsLocally)
                        {
                            // The local column definitions are joined with commas, so ["A int","B
                            // text"] gives "CREATE TABLE NFRCRatingsRelease (A int,B text,
                            // CONSTRAINT ...)"; they must define all six primary key columns.
                            dbCommand.CommandText = "CREATE TABLE NFRCRatingsRelease (" +
                                string.Join(",", PublishPKInfoByBrand.NFRCRatingsReleaseColumnDefinitionsLocal.ToArray()) +
                                ", CONSTRAINT PK_NFRCRatingsRelease PRIMARY KEY (CPDManufacturerIdentifierID, CPDIACodeID, CPDProductLineNumber, CPDProductNumber, CPDProductIndex, GRPID))";
                            dbCommand.ExecuteNonQuery();

                            // NFRCRatings must already exist in the local file, otherwise this
                            // statement throws and the exception leaves AddCustomTables.
                            dbCommand.CommandText = "DROP TABLE NFRCRatings";
                            dbCommand.ExecuteNonQuery();
                        }
                    }
                }

            }
        }

        public static bool HasCustomSchema(string databaseConnection)
        {
            bool hasCustomSchema = false;
            using (SqlConnection connShowHelp = new SqlConnection(databaseConnection))
            {
                connShowHelp.Open();
                hasCustomSchema = DataAccessHelper.HasCustomSchema(connShowHelp);
            }
            return hasCustomSchema;
        }

        /// <summary>
        /// The connection must be open; the result is true only when the table exists and holds at
        /// least one row.
        /// </summary>
        public static bool HasCustomSchema(SqlConnection SpecificDatabaseConnection)
        {
            bool hasCustomSchema = false;
            using (SqlCommand commandCheckForHelp = new SqlCommand())
            {
                commandCheckForHelp.Connection = SpecificDatabaseConnection;
                commandCheckForHelp.CommandText = "SELECT " + SQLHelper.GetDoesTableExistAsBitQueryText("dbo", "CustomSchema");
                commandCheckForHelp.CommandType = CommandType.Text;
                if (Convert.ToBoolean(commandCheckForHelp.ExecuteScalar()))
                {
                    // SELECT 1 yields null on an empty table, and Convert.ToBoolean(null) is
                    // false.
                    commandCheckForHelp.CommandText = "SELECT 1 FROM [dbo].CustomSchema";
                    hasCustomSchema = Convert.ToBoolean(commandCheckForHelp.ExecuteScalar());
                }
            }
            return hasCustomSchema;
        }

        #endregion



    }
}
