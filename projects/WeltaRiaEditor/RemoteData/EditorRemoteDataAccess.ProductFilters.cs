/*
 * Reads, saves and deletes ProductFilters rows, opening a new connection on the PPlus connection
 * string for each call, and lists security setting names over a second connection.
 * GetProductFilters turns every row into a ProductFilter. SaveProductFilter picks UPDATE or INSERT
 * from whether the record already has an ID. Either way it writes the ID the statement returns
 * back onto the record, so a record saved once is updated on its next save. Filters are read,
 * written and deleted one call at a time, and this file uses no transaction.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using ZALDETIA.DataServices;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The product filters over the ProductFilters columns the configurator's data access reads
    /// (ID, PKClientGroupingID, SecuritySettingName, ConfiguratorContext, FilterDirection), with
    /// the filter's Name (a column the callers' words name; no query in the tree shows it); the
    /// security settings a filter may name are the Braberen database's SecuritySettings (as the server data access's
    /// data access lists them).
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public List<ProductFilter> GetProductFilters()
        {
            var filters = new List<ProductFilter>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, PKClientGroupingID, SecuritySettingName, ConfiguratorContext, FilterDirection FROM ProductFilters ORDER BY Name", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // PKClientGroupingID and ConfiguratorContext keep a NULL column as null. A
                        // NULL FilterDirection reads as false, so saving such a filter back writes
                        // false where NULL was.
                        filters.Add(new ProductFilter
                        {
                            ID = Convert.ToInt32(reader["ID"]),
                            Name = reader["Name"] as string,
                            PKClientGroupingID = reader["PKClientGroupingID"] == DBNull.Value ? (int?)null : Convert.ToInt32(reader["PKClientGroupingID"]),
                            SecuritySettingName = reader["SecuritySettingName"] as string,
                            ConfiguratorContext = reader["ConfiguratorContext"] == DBNull.Value ? (WebConfiguratorContext?)null : (WebConfiguratorContext)Convert.ToInt32(reader["ConfiguratorContext"]),
                            FilterDirection = reader["FilterDirection"] != DBNull.Value && Convert.ToBoolean(reader["FilterDirection"])
                        });
                    }
                }
            }
            return filters;
        }

        /// <summary>Updates the filter, or inserts it and gives it the new ID when it has none.</summary>
        public void SaveProductFilter(ProductFilter record)
        {
            // Both statements end in a SELECT, so ExecuteScalar returns one ID whichever branch
            // runs: the update echoes @ID and the insert returns the new identity cast to int. For
            // example, a new filter that gets identity 42 leaves here with record.ID = 42, and its
            // next save takes the UPDATE branch.
            string sql = record.ID.HasValue
                ? "UPDATE ProductFilters SET Name = @Name, PKClientGroupingID = @PKClientGroupingID, SecuritySettingName = @SecuritySettingName, ConfiguratorContext = @ConfiguratorContext, FilterDirection = @FilterDirection WHERE ID = @ID; SELECT @ID"
                : "INSERT INTO ProductFilters (Name, PKClientGroupingID, SecuritySettingName, ConfiguratorContext, FilterDirection) VALUES (@Name, @PKClientGroupingID, @SecuritySettingName, @ConfiguratorContext, @FilterDirection); SELECT CAST(SCOPE_IDENTITY() AS int)";
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    // Null values are passed as DBNull.Value because a parameter whose Value is
                    // null is not sent to the server. The INSERT text never refers to @ID, so for
                    // a new filter that parameter goes unused.
                    cmd.Parameters.AddWithValue("@ID", (object)record.ID ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@Name", (object)record.Name ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@PKClientGroupingID", (object)record.PKClientGroupingID ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@SecuritySettingName", (object)record.SecuritySettingName ?? DBNull.Value);
                    // The enum is stored as its int value, the same conversion GetProductFilters
                    // reverses when it reads the row.
                    cmd.Parameters.AddWithValue("@ConfiguratorContext", record.ConfiguratorContext.HasValue ? (object)(int)record.ConfiguratorContext.Value : DBNull.Value);
                    cmd.Parameters.AddWithValue("@FilterDirection", record.FilterDirection);
                    // If the UPDATE matches no row, SELECT @ID still returns the given ID. The
                    // record then keeps its ID although nothing was written.
                    record.ID = Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
        }

        public void DeleteProductFilter(int productFilterID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("DELETE FROM ProductFilters WHERE ID = @ID", conn))
                {
                    cmd.Parameters.AddWithValue("@ID", productFilterID);
                    // An ID with no matching row deletes nothing and raises no error.
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>The security settings' names, by name; none without a Braberen connection.</summary>
        public List<string> GetAllSecuritySettings()
        {
            var names = new List<string>();
            // The cast and the using statement both accept a null connection, which leads to the
            // empty list returned below.
            using (var conn = (SqlConnection)CreateBrabeRenConnection())
            {
                if (conn == null)
                    return names;
                using (SqlCommand cmd = new SqlCommand("SELECT Name FROM SecuritySettings ORDER BY Name", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // Column 0 is the Name the query selects. GetString expects a non-NULL string
                    // value.
                    while (reader.Read())
                        names.Add(reader.GetString(0));
                }
            }
            return names;
        }
    }
}
