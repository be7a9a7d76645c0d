/*
 * Reads, checks, saves and deletes touch quote products and each product's list of windowset IDs,
 * opening a new SqlConnection on m_sPPlusConnectionString for each call. Both read methods go
 * through ReadTouchQuoteProducts, which loads the product rows and then, on the same connection,
 * each product's windowset IDs from TouchQuoteProductsWindowsets. Save and delete run all their
 * statements in one transaction per call, and ExecuteTouchQuoteCommand writes the link rows.
 * Saving writes the database ID back onto each product, so an inserted product holds its new ID
 * afterward.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The touch quote products over the TouchQuoteProducts and TouchQuoteProductsWindowsets
    /// columns the configurator's data access (WeltaRia.Data) reads; a new product (Id 0) takes the ID the
    /// table gives it.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// Shared SELECT that callers extend with ORDER BY or WHERE. Its column names must match
        /// the names ReadTouchQuoteProducts reads from the reader.
        /// </summary>
        private const string TouchQuoteProductColumns = "SELECT ID, BackendName, DisplayName, StepSetID, Enabled, Icon, SortOrder FROM TouchQuoteProducts";

        public List<TouchQuoteProduct> GetAllTouchQuoteProducts()
        {
            // Passing null means no @ID parameter is added, which matches this query because it
            // has no WHERE clause.
            return ReadTouchQuoteProducts(TouchQuoteProductColumns + " ORDER BY SortOrder", null);
        }

        public TouchQuoteProduct GetTouchQuoteProduct(int id)
        {
            List<TouchQuoteProduct> products = ReadTouchQuoteProducts(TouchQuoteProductColumns + " WHERE ID = @ID", id);
            // An ID with no row yields an empty list and so null. If several rows matched, only
            // the first one read would be returned.
            return products.Count > 0 ? products[0] : null;
        }

        /// <summary>True when another product (not the one with this ID) has the backend name.</summary>
        public bool IsDuplicateTouchquoteProduct(int id, string backendName)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // ID <> @ID leaves the product's own row out of the count. Example: if rows 5 and
                // 8 are both named X, checking id 5 counts row 8 and returns true. If only row 5
                // is named X, the count is 0 and the result is false.
                using (SqlCommand cmd = new SqlCommand("SELECT COUNT(*) FROM TouchQuoteProducts WHERE BackendName = @BackendName AND ID <> @ID", conn))
                {
                    cmd.Parameters.AddWithValue("@BackendName", backendName);
                    cmd.Parameters.AddWithValue("@ID", id);
                    return Convert.ToInt32(cmd.ExecuteScalar()) > 0;
                }
            }
        }

        public void SaveTouchQuoteProducts(List<TouchQuoteProduct> products)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction tran = conn.BeginTransaction())
                {
                    foreach (TouchQuoteProduct product in products)
                    {
                        // An Id above 0 picks UPDATE, and 0 or a negative Id picks INSERT. Both
                        // batches end in a SELECT so that the single ExecuteScalar below returns
                        // the ID either way: UPDATE echoes @ID, and INSERT returns the new
                        // identity cast to int.
                        string sql = product.Id > 0
                            ? "UPDATE TouchQuoteProducts SET BackendName = @BackendName, DisplayName = @DisplayName, StepSetID = @StepSetID, Enabled = @Enabled, Icon = @Icon, SortOrder = @SortOrder WHERE ID = @ID; SELECT @ID"
                            : "INSERT INTO TouchQuoteProducts (BackendName, DisplayName, StepSetID, Enabled, Icon, SortOrder) VALUES (@BackendName, @DisplayName, @StepSetID, @Enabled, @Icon, @SortOrder); SELECT CAST(SCOPE_IDENTITY() AS int)";
                        using (SqlCommand cmd = new SqlCommand(sql, conn, tran))
                        {
                            // The INSERT text never uses @ID. Adding it for both branches keeps
                            // one parameter setup.
                            cmd.Parameters.AddWithValue("@ID", product.Id);
                            cmd.Parameters.AddWithValue("@BackendName", product.BackendName);
                            cmd.Parameters.AddWithValue("@DisplayName", product.DisplayName);
                            cmd.Parameters.AddWithValue("@StepSetID", product.StepSetID);
                            // Enabled is sent as 1 or 0, not as a bool.
                            cmd.Parameters.AddWithValue("@Enabled", product.Enabled ? 1 : 0);
                            // The parameter is typed explicitly as VarBinary with size -1 (max),
                            // so a null Image is sent as a binary NULL instead of a value with an
                            // inferred type.
                            cmd.Parameters.Add("@Icon", SqlDbType.VarBinary, -1).Value = (object)product.Image ?? DBNull.Value;
                            cmd.Parameters.AddWithValue("@SortOrder", product.SortOrder);
                            // The ID must be stored before the link rows are written, because a
                            // new product's link rows need the ID the insert just produced.
                            product.Id = Convert.ToInt32(cmd.ExecuteScalar());
                        }
                        // The link rows are replaced in full: first delete all of them, then
                        // insert the current list. Example: a product with Windowsets [10, 12]
                        // ends with exactly those two rows, whatever rows it had before. A
                        // repeated ID in the list is inserted twice.
                        ExecuteTouchQuoteCommand("DELETE FROM TouchQuoteProductsWindowsets WHERE ProductID = @ProductID", conn, tran, product.Id, null);
                        foreach (int windowsetID in product.Windowsets)
                        {
                            ExecuteTouchQuoteCommand("INSERT INTO TouchQuoteProductsWindowsets (ProductID, WindowsetID) VALUES (@ProductID, @WindowsetID)", conn, tran, product.Id, windowsetID);
                        }
                    }
                    // Commit runs only after every product is written. An exception before this
                    // point disposes the transaction uncommitted, so the tables keep their earlier
                    // rows.
                    tran.Commit();
                }
            }
        }

        public void DeleteTouchQuoteProducts(List<int> products)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction tran = conn.BeginTransaction())
                {
                    foreach (int id in products)
                    {
                        // For each ID, the link rows are deleted before the product row in the
                        // same batch. An ID with no rows changes nothing.
                        ExecuteTouchQuoteCommand("DELETE FROM TouchQuoteProductsWindowsets WHERE ProductID = @ProductID; DELETE FROM TouchQuoteProducts WHERE ID = @ProductID", conn, tran, id, null);
                    }
                    tran.Commit();
                }
            }
        }

        private static void ExecuteTouchQuoteCommand(string sql, SqlConnection conn, SqlTransaction tran, int productID, int? windowsetID)
        {
            using (SqlCommand cmd = new SqlCommand(sql, conn, tran))
            {
                cmd.Parameters.AddWithValue("@ProductID", productID);
                if (windowsetID.HasValue)
                    cmd.Parameters.AddWithValue("@WindowsetID", windowsetID.Value);
                cmd.ExecuteNonQuery();
            }
        }

        private List<TouchQuoteProduct> ReadTouchQuoteProducts(string query, int? id)
        {
            var products = new List<TouchQuoteProduct>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(query, conn))
                {
                    if (id.HasValue)
                        cmd.Parameters.AddWithValue("@ID", id.Value);
                    // All product rows are read, and this reader is closed, before the windowset
                    // queries run, because one connection cannot run a second command while a
                    // reader is still open on it.
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // NULL columns become defaults: StepSetID and SortOrder become 0,
                            // Enabled becomes false, and the names and Icon become null.
                            products.Add(new TouchQuoteProduct
                            {
                                Id = Convert.ToInt32(reader["ID"]),
                                BackendName = reader["BackendName"] as string,
                                DisplayName = reader["DisplayName"] as string,
                                StepSetID = reader["StepSetID"] == DBNull.Value ? 0 : Convert.ToInt32(reader["StepSetID"]),
                                Enabled = reader["Enabled"] != DBNull.Value && Convert.ToBoolean(reader["Enabled"]),
                                Image = reader["Icon"] as byte[],
                                SortOrder = reader["SortOrder"] == DBNull.Value ? 0 : Convert.ToInt32(reader["SortOrder"])
                            });
                        }
                    }
                }
                // Runs one windowset query per product on the already open connection, and appends
                // each WindowsetID to that product's list.
                foreach (TouchQuoteProduct product in products)
                {
                    using (SqlCommand cmd = new SqlCommand("SELECT WindowsetID FROM TouchQuoteProductsWindowsets WHERE ProductID = @ProductID", conn))
                    {
                        cmd.Parameters.AddWithValue("@ProductID", product.Id);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                product.Windowsets.Add(Convert.ToInt32(reader[0]));
                            }
                        }
                    }
                }
            }
            return products;
        }
    }
}
