using System;
using System.Data.SqlClient;
using TormeVex;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// The one member of the remote data access's static helpers that LineItemOptions calls; the
    /// rest of that class belongs to ZALDETIA.RemoteDataAccessSQL, which is not built yet.
    /// </summary>
    public static class RemoteDataAccessSQLStatic
    {
        /// <summary>The line item's BOM XML (stored zipped), or an empty string when it has none.</summary>
        public static string GetBomXML(SqlConnection connection, int commandTimeout, Guid lineItemID)
        {
            using (SqlCommand command = new SqlCommand("SELECT BOM FROM LineItems WHERE LineItemID = @LineItemID", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@LineItemID", lineItemID);
                object bom = command.ExecuteScalar();
                return bom == null || bom == DBNull.Value ? string.Empty : Zip.UnZipData((byte[])bom);
            }
        }
    }
}
