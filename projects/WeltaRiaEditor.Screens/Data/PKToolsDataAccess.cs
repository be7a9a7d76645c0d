using System;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The PK tools' table listing that the editor's export and import screens call.
    /// </summary>
    public static class PKToolsDataAccess
    {
        /// <summary>
        /// The tables of the connection's database, sorted by name then schema, less those named in
        /// excludedTableNames (as the import screen drops the moved NFRCRatings); views as well
        /// when includeViews is set.
        /// </summary>
        public static SQLServerSchemaTableList GetTablesForCurrentDatabase(SqlConnection connection, string[] excludedTableNames, bool includeViews)
        {
            var tables = new SQLServerSchemaTableList();
            using (var cmd = new SqlCommand("select TABLE_SCHEMA, TABLE_NAME from INFORMATION_SCHEMA.TABLES where TABLE_TYPE = 'BASE TABLE' or (@IncludeViews = 1 and TABLE_TYPE = 'VIEW')", connection))
            {
                cmd.Parameters.AddWithValue("@IncludeViews", includeViews);
                using (SqlDataReader reader = cmd.ExecuteReader())
                    while (reader.Read())
                        if (Array.IndexOf(excludedTableNames, reader.GetString(1)) < 0)
                            tables.Add(new SQLServerSchemaTable(reader.GetString(0), reader.GetString(1), null));
            }
            tables.Sort();
            return tables;
        }
    }
}
