/*
 * Reads Tree rows into ProductTreeNode objects and writes single nodes back, each call on its own
 * connection. Both read methods go through ReadTreeNodes, which runs the shared column list with
 * the caller's WHERE or ORDER BY clause and marks every node it builds as existing.
 * SaveSingleTreeNode picks DELETE, UPDATE or INSERT from the node's flags. Each statement ends in
 * a SELECT that yields the node's ID, which is written back before SaveSucceeded is called. The
 * node's question and answer properties map to the same unsuffixed and _Child columns on read and
 * on write.
 */
using System;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The product tree's nodes over the Tree columns the configurator's data access (WeltaRia.Data) reads:
    /// the info-link columns without a suffix are the node's question links (its tool tip message
    /// the question's marketing text, as the question levels repurpose it), those with _Child its
    /// answer links. A new node (not RecordExists) takes the ID the table gives it.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// The text stops after FROM Tree so callers can append their own WHERE or ORDER BY. Its
        /// column names must match the names ReadTreeNodes reads and the columns SaveSingleTreeNode
        /// writes.
        /// </summary>
        private const string TreeColumns = "SELECT ID, Parent, Name, TreeOrder, Tag, TokenNodeID, ShortInfo, LongInfo, ImageLocation, QuestionName, " +
            "InfolinkURL, InfolinkIconURL, InfoLinkToolTipMessage, InfolinkURL_Child, InfolinkIconURL_Child, InfoLinkToolTipMessage_Child FROM Tree";

        /// <summary>Every node, flat (ProductTreeNodeList.BuildTreeFromFlatList builds the tree), by parent and order.</summary>
        public ProductTreeNodeList GetAllTreeNodes()
        {
            // A null id means ReadTreeNodes adds no @ID parameter, which this query does not use.
            return ReadTreeNodes(TreeColumns + " ORDER BY Parent, TreeOrder", null);
        }

        public ProductTreeNode GetSingleTreeNode(int TreeID)
        {
            // An unknown ID gives an empty list and so null. If several rows matched, only the
            // first would be returned.
            ProductTreeNodeList nodes = ReadTreeNodes(TreeColumns + " WHERE ID = @ID", TreeID);
            return nodes.Count > 0 ? nodes[0] : null;
        }

        public void SaveSingleTreeNode(ProductTreeNode Node)
        {
            // A node that needs no save is left as it is, and SaveSucceeded is not called for it.
            if (!Node.NeedsSave)
                return;
            string sql;
            // The flags are tested in this order, so deletion wins over update. Only a node that
            // is neither marked for deletion nor already existing gets inserted.
            if (Node.DeleteRecord)
                sql = "DELETE FROM Tree WHERE ID = @ID; SELECT @ID";
            else if (Node.RecordExists)
                sql = "UPDATE Tree SET Parent = @Parent, Name = @Name, TreeOrder = @TreeOrder, Tag = @Tag, TokenNodeID = @TokenNodeID, ShortInfo = @ShortInfo, " +
                    "LongInfo = @LongInfo, ImageLocation = @ImageLocation, QuestionName = @QuestionName, InfolinkURL = @InfolinkURL, InfolinkIconURL = @InfolinkIconURL, " +
                    "InfoLinkToolTipMessage = @InfoLinkToolTipMessage, InfolinkURL_Child = @InfolinkURL_Child, InfolinkIconURL_Child = @InfolinkIconURL_Child, " +
                    "InfoLinkToolTipMessage_Child = @InfoLinkToolTipMessage_Child WHERE ID = @ID; SELECT @ID";
            else
                sql = "INSERT INTO Tree (Parent, Name, TreeOrder, Tag, TokenNodeID, ShortInfo, LongInfo, ImageLocation, QuestionName, InfolinkURL, InfolinkIconURL, " +
                    "InfoLinkToolTipMessage, InfolinkURL_Child, InfolinkIconURL_Child, InfoLinkToolTipMessage_Child) VALUES (@Parent, @Name, @TreeOrder, @Tag, @TokenNodeID, " +
                    "@ShortInfo, @LongInfo, @ImageLocation, @QuestionName, @InfolinkURL, @InfolinkIconURL, @InfoLinkToolTipMessage, @InfolinkURL_Child, @InfolinkIconURL_Child, " +
                    "@InfoLinkToolTipMessage_Child); SELECT CAST(SCOPE_IDENTITY() AS int)";
            // Each save opens its own connection and runs without a transaction, so saving many
            // nodes commits each one separately.
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    // Every parameter is added whatever the statement: DELETE uses only @ID, and
                    // INSERT ignores @ID. SQL Server accepts parameters that the text does not
                    // reference.
                    cmd.Parameters.AddWithValue("@ID", Node.ID);
                    // Parent, TreeOrder and TokenNodeID are written as plain ints. ReadTreeNodes
                    // turns a NULL TreeOrder or TokenNodeID into 0, so a read and save round trip
                    // stores 0 where NULL was.
                    cmd.Parameters.AddWithValue("@Parent", Node.ParentTreeID);
                    cmd.Parameters.AddWithValue("@Name", (object)Node.Name ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@TreeOrder", Node.TreeOrder);
                    cmd.Parameters.AddWithValue("@Tag", (object)Node.TagXML ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@TokenNodeID", Node.TokenNodeID);
                    cmd.Parameters.AddWithValue("@ShortInfo", (object)Node.ShortInfo ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@LongInfo", (object)Node.LongInfo ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@ImageLocation", (object)Node.ImageLocation ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@QuestionName", (object)Node.QuestionName ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@InfolinkURL", (object)Node.QuestionInfoLinkURL ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@InfolinkIconURL", (object)Node.QuestionInfoLinkIconURL ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@InfoLinkToolTipMessage", (object)Node.QuestionMarketingText ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@InfolinkURL_Child", (object)Node.AnswerInfoLinkURL ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@InfolinkIconURL_Child", (object)Node.AnswerInfoLinkIconURL ?? DBNull.Value);
                    cmd.Parameters.AddWithValue("@InfoLinkToolTipMessage_Child", (object)Node.AnswerInfoLinkToolTipMessage ?? DBNull.Value);
                    // For an insert the node takes its new identity value, for example 0 becomes
                    // 57. For an update or delete, SELECT @ID returns the same ID, so it does not
                    // change.
                    Node.ID = Convert.ToInt32(cmd.ExecuteScalar());
                }
            }
            // This runs only after ExecuteScalar has returned. A database exception skips it and
            // leaves the node's save state as it was.
            Node.SaveSucceeded();
        }

        private ProductTreeNodeList ReadTreeNodes(string query, int? id)
        {
            var nodes = new ProductTreeNodeList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(query, conn))
                {
                    if (id.HasValue)
                        cmd.Parameters.AddWithValue("@ID", id.Value);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Parent is converted with no NULL check, unlike TreeOrder and
                            // TokenNodeID, which fall back to 0. The string columns use "as
                            // string", so NULL becomes null.
                            var node = new ProductTreeNode
                            {
                                ID = Convert.ToInt32(reader["ID"]),
                                ParentTreeID = Convert.ToInt32(reader["Parent"]),
                                Name = reader["Name"] as string,
                                TreeOrder = reader["TreeOrder"] == DBNull.Value ? 0 : Convert.ToInt32(reader["TreeOrder"]),
                                TagXML = reader["Tag"] as string,
                                TokenNodeID = reader["TokenNodeID"] == DBNull.Value ? 0 : Convert.ToInt32(reader["TokenNodeID"]),
                                ShortInfo = reader["ShortInfo"] as string,
                                LongInfo = reader["LongInfo"] as string,
                                ImageLocation = reader["ImageLocation"] as string,
                                QuestionName = reader["QuestionName"] as string,
                                QuestionInfoLinkURL = reader["InfolinkURL"] as string,
                                QuestionInfoLinkIconURL = reader["InfolinkIconURL"] as string,
                                QuestionMarketingText = reader["InfoLinkToolTipMessage"] as string,
                                AnswerInfoLinkURL = reader["InfolinkURL_Child"] as string,
                                AnswerInfoLinkIconURL = reader["InfolinkIconURL_Child"] as string,
                                AnswerInfoLinkToolTipMessage = reader["InfoLinkToolTipMessage_Child"] as string
                            };
                            // Marking the node as existing makes a later SaveSingleTreeNode take
                            // the UPDATE branch rather than insert a copy.
                            node.RecordExists = true;
                            nodes.Add(node);
                        }
                    }
                }
            }
            return nodes;
        }
    }
}
