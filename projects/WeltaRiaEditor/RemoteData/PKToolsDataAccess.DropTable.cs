using System.Data.SqlClient;

// RunUnitTestTemplate drops the temporary table its publish left on the source server.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("RunUnitTestTemplate")]

namespace PKToolsDataAccess
{
    internal static partial class PKToolsDataAccess
    {
        /// <summary>Drops the table of the connection's database; with ifExists, a table that is not there is no error.</summary>
        internal static void DropTable(SqlConnection conn, string tableName, bool ifExists)
        {
            string name = "[" + tableName.Replace("]", "]]") + "]";
            using (SqlCommand cmd = new SqlCommand((ifExists ? "IF OBJECT_ID(@Name, 'U') IS NOT NULL " : string.Empty) + "DROP TABLE " + name, conn))
            {
                cmd.Parameters.AddWithValue("@Name", name);
                cmd.ExecuteNonQuery();
            }
        }
    }
}
