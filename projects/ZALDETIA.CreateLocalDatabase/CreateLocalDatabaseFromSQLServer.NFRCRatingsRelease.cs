using System.Collections.Generic;
using System.Data.SqlClient;

namespace ZALDETIA.CreateLocalDatabase
{
    public partial class CreateLocalDatabaseFromSQLServer
    {
        /// <summary>
        /// RunUnitTestTemplate's unit-test run asks the copy, before it publishes, for the source's released NFRC ratings.
        /// Where the source database holds NFRCRatingsRelease, the publish data gets its column names and
        /// their definitions as SQL Server and as the local database declare them. The copy carries the
        /// table itself (it copies every dbo table), so no temporary source table is made and
        /// NFRCRatingsReleaseSQLServerSourceTableName stays empty. The last four arguments are kept as
        /// handed: nothing in the tree shows what they change.
        /// </summary>
        public static void PopulateNFRCRatingsReleaseTable(PublishPKInfoByBrand publishData, string sourceConnectionString,
            string tableNameSuffix, bool fullRelease, string productLines, bool incremental)
        {
            var names = new List<string>();
            var remote = new List<string>();
            var local = new List<string>();
            using (SqlConnection connection = new SqlConnection(sourceConnectionString))
            using (SqlCommand command = new SqlCommand("SELECT COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH FROM INFORMATION_SCHEMA.COLUMNS " +
                "WHERE TABLE_SCHEMA = 'dbo' AND TABLE_NAME = @Table ORDER BY ORDINAL_POSITION", connection))
            {
                command.Parameters.AddWithValue("@Table", "NFRCRatingsRelease");
                connection.Open();
                using (SqlDataReader reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        string name = reader.GetString(0), type = reader.GetString(1);
                        string length = reader.IsDBNull(2) ? string.Empty : reader.GetInt32(2) < 0 ? "(max)" : "(" + reader.GetInt32(2) + ")";
                        names.Add(name);
                        remote.Add("[" + name + "] " + type + length);
                        local.Add("[" + name + "] " + (type.Contains("char") || type.Contains("text") ? "TEXT" : type.Contains("int") || type == "bit" ? "INTEGER" : "NUMERIC"));
                    }
            }
            if (names.Count == 0)
                return;
            publishData.NFRCRatingsReleaseColumnNames = names;
            publishData.NFRCRatingsReleaseColumnDefinitionsRemote = remote;
            publishData.NFRCRatingsReleaseColumnDefinitionsLocal = local;
        }
    }
}
