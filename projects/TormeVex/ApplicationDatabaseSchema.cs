using System.Data;
using System.Data.SqlClient;

namespace TormeVex
{
    /// <summary>What kind of database a connection reaches.</summary>
    public static partial class ApplicationDatabaseSchema
    {
        /// <summary>
        /// Whether the database is a Calnovio environment: one that holds the manufacturer's tables
        /// (its callers read vendors and work orders only there). The answer is kept in
        /// isCalnovioEnvironment, so the database is asked once.
        /// </summary>
        public static bool IsCalnovioEnvironment(SqlConnection connection, ref bool? isCalnovioEnvironment)
        {
            if (!isCalnovioEnvironment.HasValue)
            {
                bool bOpened = false;
                if (connection.State != ConnectionState.Open)
                {
                    connection.Open();
                    bOpened = true;
                }
                try
                {
                    using (SqlCommand oCmd = new SqlCommand("SELECT CASE WHEN OBJECT_ID('dbo.Vendors') IS NULL OR OBJECT_ID('dbo.WorkOrders') IS NULL THEN 0 ELSE 1 END", connection))
                    {
                        isCalnovioEnvironment = System.Convert.ToInt32(oCmd.ExecuteScalar()) == 1;
                    }
                }
                finally
                {
                    if (bOpened)
                    {
                        connection.Close();
                    }
                }
            }
            return isCalnovioEnvironment.Value;
        }

        /// <summary>As above, for a connection string.</summary>
        public static bool IsCalnovioEnvironment(string connectionString, ref bool? isCalnovioEnvironment)
        {
            if (!isCalnovioEnvironment.HasValue)
            {
                using (SqlConnection connection = new SqlConnection(connectionString))
                {
                    return ApplicationDatabaseSchema.IsCalnovioEnvironment(connection, ref isCalnovioEnvironment);
                }
            }
            return isCalnovioEnvironment.Value;
        }
    }
}
