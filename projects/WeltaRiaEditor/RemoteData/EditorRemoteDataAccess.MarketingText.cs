/*
 * Reads and writes the rows of ProductTreeMarketingText, each identified by node ID, node type and
 * display order, and reads the tree's window sets with their category links and the full category
 * list. Save and delete both go through ExecuteMarketingText, which runs one parameterized
 * statement per text inside a single transaction on one connection. GetWindowSetsForTree runs two
 * queries in a row on one connection: it first builds the set list, then attaches each category
 * link to its set by ID. Each public method opens and closes its own connection, and
 * m_sPPlusConnectionString is the only state they share.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using TormeVex;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// What the marketing text screen reads and writes: the texts of ProductTreeMarketingText (keyed by
    /// TreeNodeID, TreeNodeType and DisplayOrder, the columns the configurator's data access reads them by),
    /// the window sets in the tree (WindowSets with a TreeID of 0 or more, as the PP editor's conformance rule takes
    /// them) with their retail product categories (WindowSetsToRetailProductCategories), and the categories
    /// (RetailProductCategories).
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// The ORDER BY groups the texts by type and then by node, so the texts of one node arrive
        /// together in display order; TreeNodeType is stored as an int and cast back to
        /// InTreeTypes.
        /// </summary>
        public IEnumerable<ProductTreeMarketingText> GetMarketingText()
        {
            var texts = new List<ProductTreeMarketingText>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT TreeNodeID, TreeNodeType, DisplayOrder, Text FROM ProductTreeMarketingText ORDER BY TreeNodeType, TreeNodeID, DisplayOrder", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                        texts.Add(new ProductTreeMarketingText(Convert.ToInt32(reader["TreeNodeID"]), (InTreeTypes)Convert.ToInt32(reader["TreeNodeType"]),
                            Convert.ToInt32(reader["DisplayOrder"]), reader["Text"] as string));
                }
            }
            return texts;
        }

        /// <summary>Each text updated where its node, type and order have one, else inserted; all in one transaction.</summary>
        public void SaveMarketingText(IEnumerable<ProductTreeMarketingText> dataToSave)
        {
            // Both statements run as one batch, and @@ROWCOUNT is the UPDATE's row count. For
            // example, if node 5, type 1, order 0 already has a row, that row's Text is replaced;
            // if order 2 has no row, the UPDATE touches nothing and the INSERT adds it.
            ExecuteMarketingText(dataToSave, "UPDATE ProductTreeMarketingText SET Text = @Text WHERE TreeNodeID = @TreeNodeID AND TreeNodeType = @TreeNodeType AND DisplayOrder = @DisplayOrder; " +
                "IF @@ROWCOUNT = 0 INSERT INTO ProductTreeMarketingText (TreeNodeID, TreeNodeType, DisplayOrder, Text) VALUES (@TreeNodeID, @TreeNodeType, @DisplayOrder, @Text)");
        }

        /// <summary>
        /// A text with no matching row makes the DELETE affect zero rows; this is not checked, so
        /// such texts are passed over silently.
        /// </summary>
        public void DeleteMarketingText(IEnumerable<ProductTreeMarketingText> dataToDelete)
        {
            ExecuteMarketingText(dataToDelete, "DELETE FROM ProductTreeMarketingText WHERE TreeNodeID = @TreeNodeID AND TreeNodeType = @TreeNodeType AND DisplayOrder = @DisplayOrder");
        }

        /// <summary>
        /// Commit runs only after every text's command succeeds. If any command throws, the
        /// transaction is disposed uncommitted and rolled back, so no earlier text in the batch is
        /// kept. An empty sequence commits an empty transaction.
        /// </summary>
        private void ExecuteMarketingText(IEnumerable<ProductTreeMarketingText> texts, string sql)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlTransaction tran = conn.BeginTransaction())
                {
                    foreach (ProductTreeMarketingText text in texts)
                    {
                        using (SqlCommand cmd = new SqlCommand(sql, conn, tran))
                        {
                            cmd.Parameters.AddWithValue("@TreeNodeID", text.TreeNodeID);
                            cmd.Parameters.AddWithValue("@TreeNodeType", (int)text.NodeType);
                            cmd.Parameters.AddWithValue("@DisplayOrder", text.DisplayOrder);
                            // A null Text is sent as DBNull because ADO.NET treats a parameter
                            // whose Value is null as not supplied.
                            cmd.Parameters.AddWithValue("@Text", (object)text.Text ?? DBNull.Value);
                            cmd.ExecuteNonQuery();
                        }
                    }
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Only window sets with TreeID 0 or more are read, ordered by parent and then by fldOrder.
        /// A NULL Name or DispName becomes an empty string and a NULL SeriesID becomes 0.
        /// </summary>
        public WindowSetInTreeList GetWindowSetsForTree()
        {
            var sets = new WindowSetInTreeList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT WindowSetID, Name, DispName, TreeID, fldOrder, SeriesID FROM WindowSets WHERE TreeID >= 0 ORDER BY TreeID, fldOrder", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var set = new WindowSetInTree
                        {
                            ID = Convert.ToInt32(reader["WindowSetID"]),
                            FullName = reader["Name"] as string ?? string.Empty,
                            TreeName = reader["DispName"] as string ?? string.Empty,
                            ParentTreeID = Convert.ToInt32(reader["TreeID"]),
                            SeriesID = reader["SeriesID"] == DBNull.Value ? 0 : Convert.ToInt32(reader["SeriesID"])
                        };
                        // A NULL fldOrder leaves TreeOrder at whatever value WindowSetInTree gives
                        // it by default.
                        if (reader["fldOrder"] != DBNull.Value)
                            set.TreeOrder = Convert.ToInt32(reader["fldOrder"]);
                        // RecordExists marks each set and assignment as loaded from the database.
                        set.RecordExists = true;
                        sets.Add(set);
                    }
                }
                // The first reader is already disposed at this point, which matters because a
                // connection can have only one open reader unless MARS is enabled.
                using (SqlCommand cmd = new SqlCommand("SELECT WindowSetID, CategoryID FROM WindowSetsToRetailProductCategories", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        WindowSetInTree set = sets.FindByID(Convert.ToInt32(reader["WindowSetID"]));
                        // Links to a set that the first query did not return, such as one with a
                        // negative TreeID, are skipped.
                        if (set == null)
                            continue;
                        // The category is the assignment's int question ID, which ContainsCategoryAnswer matches.
                        var assignment = new QuestionAnswerAssignment { MappedID = set.ID, QuestionIntID = Convert.ToInt32(reader["CategoryID"]) };
                        assignment.RecordExists = true;
                        set.CategoryAssigment.Add(assignment);
                    }
                }
            }
            return sets;
        }

        public List<RoomAnswer> GetAllCategories()
        {
            var categories = new List<RoomAnswer>();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // AnswerID holds CategoryID, the same number the sets' assignments carry, so
                // categories and assignments match on that value.
                using (SqlCommand cmd = new SqlCommand("SELECT CategoryID, DisplayName FROM RetailProductCategories ORDER BY DisplayName", conn))
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                        categories.Add(new RoomAnswer { AnswerID = Convert.ToInt32(reader["CategoryID"]), DisplayName = reader["DisplayName"] as string });
                }
            }
            return categories;
        }
    }
}
