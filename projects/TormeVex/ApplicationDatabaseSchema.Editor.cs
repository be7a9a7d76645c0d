using System;
using System.Data.SqlClient;

namespace TormeVex
{
    public static partial class ApplicationDatabaseSchema
    {
        /// <summary>
        /// The schema version the database records (the highest Version row of SchemaVersion),
        /// 0 when it records none. The editor takes a Calnovio environment of version 3 from it.
        /// </summary>
        public static int GetSchemaVersion(string connectionString)
        {
            using (SqlConnection connection = new SqlConnection(connectionString))
            {
                connection.Open();
                using (SqlCommand oCmd = new SqlCommand("IF OBJECT_ID('dbo.SchemaVersion') IS NULL SELECT 0 ELSE SELECT ISNULL(MAX(Version), 0) FROM SchemaVersion", connection))
                {
                    return Convert.ToInt32(oCmd.ExecuteScalar());
                }
            }
        }
    }
}
