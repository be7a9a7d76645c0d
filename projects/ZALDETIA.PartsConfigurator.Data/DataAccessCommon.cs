using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Xml;
using ZALDETIA.PartsConfigurator;
using System.Data.SqlClient;
using TormeVex;
using System.Data.OleDb;
using System.Data.Common;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>
    /// Static helpers that read the part tree, part nodes and search rows, and build the SQL
    /// fragments that filter them by token, security XML, brand and client group.
    /// </summary>
    internal class DataAccessCommon
    {
        #region Get full tree

        /// <summary>
        /// Full tree for one or more parts databases
        /// </summary>
        /// <param name="dbInfos">list of part database to query</param>
        /// <param name="brandRestriction">SQL restriction on Brands.Brand to apply</param>
        /// <param name="tokenId">current user token, only needed if tag field exists in database</param>
        /// <param name="useTokenFiltering">A flag to indicate whether the token filtering is enabled.</param>
        /// <param name="securityRestrictionForTree">SQL restriction built from the security XML</param>
        /// <param name="partsOnlyDealer">True to filter tree by part's "available for parts only dealer" flag</param>
        /// <param name="unFlattenNodes">if true, the results will be unflattened to have child nodes on parents otherwise flat list is returned</param>
        /// <param name="loadPartIdsForTreeNodes">Flag to indicate whether to load part Ids for tree.</param>
        /// <param name="additionalDatabaseId">additional datatabse Id for the additional database</param>
        /// <returns>full tree</returns>
        public static List<PartTreeNode> GetFullTree(IEnumerable<PartsDatabaseInfo> dbInfos, string brandRestriction, int tokenId,
            bool useTokenFiltering, string securityRestrictionForTree, bool partsOnlyDealer, bool unFlattenNodes, bool loadPartIdsForTreeNodes, int? additionalDatabaseId)
        {
            List<PartTreeNode> combinedTree = new List<PartTreeNode>();
            foreach (PartsDatabaseInfo dbInfo in dbInfos)
            {
                // With no additionalDatabaseId every database is queried; with one, only the
                // matching database is.
                if (additionalDatabaseId.HasValue && dbInfo.AdditionalDatabaseID != additionalDatabaseId.Value)
                    continue;
                using (DbConnection conn = GetOpenConnection(dbInfo))
                using (DbCommand cmd = conn.CreateCommand())
                {
                    List<PartTreeNode> tree = new List<PartTreeNode>();
                    string query = "SELECT ID, Label, ParentID";
                    // ReadTreeNodes reads these three columns under the same schema check; the two
                    // checks must stay in step.
                    if (dbInfo.HasSchema(PartSchemaVersion.TreeImages))
                    {
                        query += ", ImageLocation, ImageToolTip, QuestionName";
                    }
                    // Every condition appended after this starts with " AND", so this base
                    // condition must stay last in the fixed part.
                    query += " FROM Tree WHERE Status = 0";
                    if (partsOnlyDealer)
                        query += " AND AvailableForPartsOnlyDealer = " + GetBooleanValueForQuery(dbInfo.DataProviderType, true);
                    if (useTokenFiltering)
                    {
                        query += TokenRestrictionForTree(tokenId);
                    }
                    // Appended as given; it must be empty or start with " AND". A null adds
                    // nothing in C# string concatenation.
                    query += securityRestrictionForTree;
                    if (!string.IsNullOrEmpty(brandRestriction))
                    {
                        // Only type 3 nodes are limited by brandRestriction; all other node types
                        // pass. brandRestriction must begin with " AND", as BrandRestriction
                        // produces, e.g. " AND ID IN (SELECT B.TreeID FROM Brands B WHERE B.ID IN
                        // (3,4))".
                        query += " AND (Tree.Type <> 3 OR (Tree.Type = 3 " + brandRestriction + "))";
                    }
                    if (dbInfo.HasSchema(PartSchemaVersion.PartClientGroups))
                    {
                        //get brand information for SQL filter string
                        LoadBrandsExcludedByClientGroup(dbInfo);
                        if (dbInfo.BrandExclusionsForClientGrouping != null && dbInfo.BrandExclusionsForClientGrouping.Count > 0)
                        {
                            // Brands linked to the client's part client groups are hidden: a type
                            // 3 node survives only if its ID is the TreeID of a brand outside the
                            // exclusion list.
                            query += " AND (Tree.Type <> 3 OR (Tree.Type = 3 AND ID IN " +
                                                    "(SELECT TreeID FROM Brands WHERE ID NOT IN (" + string.Join(",", dbInfo.BrandExclusionsForClientGrouping) + "))))";
                        }
                    }
                    cmd.CommandText = query;
                    using (DbDataReader reader = cmd.ExecuteReader())
                    {
                        tree = ReadTreeNodes(reader, dbInfo);
                    }

                    // Each database is unflattened on its own, so parent links only resolve within
                    // one database and equal IDs in different databases do not collide. A node
                    // whose parent was filtered out of the query is neither attached nor a root,
                    // so it and its subtree are dropped.
                    tree = UnflattenTreeNodes(tree);

                    if (loadPartIdsForTreeNodes)
                    {
                        // Loads every Tree2Parts row for the database, not just the returned
                        // nodes. It reuses cmd and overwrites its CommandText, which works because
                        // the tree reader was disposed above.
                        Dictionary<int, HashSet<int>> treeToParts = GetTreeToParts(cmd);
                        foreach (var treeNode in tree)
                        {
                            // tree now holds only roots, so the call recurses to reach every
                            // descendant.
                            PopulatePartIdsForTree(treeNode, treeToParts);
                        }
                    }

                    combinedTree.AddRange(tree);
                }
            }

            if (unFlattenNodes)
                RecursivelySortTree(combinedTree);
            else
            {
                List<PartTreeNode> flatList = new List<PartTreeNode>();
                // Flat mode is not sorted. FlattenTreeNodes adds a whole level before descending:
                // roots A, B with A holding A1 (child A1x) and A2, and B holding B1, give A, B,
                // A1, A2, A1x, B1.
                FlattenTreeNodes(combinedTree, flatList);
                combinedTree = flatList;
            }

            return combinedTree;
        }

        private static Dictionary<int, HashSet<int>> GetTreeToParts(DbCommand selectCommand)
        {
            Dictionary<int, HashSet<int>> treeToParts = new Dictionary<int, HashSet<int>>();
            string query = "SELECT TreeId, PartId FROM Tree2Parts";
            selectCommand.CommandText = query;
            using (DbDataReader reader = selectCommand.ExecuteReader())
            {
                while (reader.Read())
                {
                    int treeId = (int)reader["TreeId"];
                    int partId = (int)reader["PartId"];
                    // A HashSet per tree ID collapses repeated TreeId/PartId pairs.
                    if (treeToParts.ContainsKey(treeId))
                        treeToParts[treeId].Add(partId);
                    else
                        treeToParts.Add(treeId, new HashSet<int> { partId });
                }
            }
            return treeToParts;
        }

        private static void PopulatePartIdsForTree(PartTreeNode treeNode, Dictionary<int, HashSet<int>> treeToParts)
        {
            HashSet<int> partIds;
            // Nodes with no Tree2Parts row keep whatever PartIds they already had.
            if (treeToParts.TryGetValue(treeNode.ID, out partIds))
                treeNode.PartIds = partIds;

            if (treeNode.ChildNodes != null && treeNode.ChildNodes.Count > 0)
            {
                foreach (PartTreeNode childTreeNode in treeNode.ChildNodes)
                {
                    PopulatePartIdsForTree(childTreeNode, treeToParts);
                }
            }
        }

        /// <summary>
        /// get the window tree id record the current style is linked to
        /// </summary>
        /// <param name="ID">style id to look up tree for</param>
        /// <param name="command">command to use for DB read</param>
        public static List<int> GetStyleWindowTreeIDs(int ID, DbCommand command)
        {
            List<int> idList = new List<int>();
            command.CommandText =
                "SELECT WindowTreeID FROM StylesShapes AS ss INNER JOIN WindowTreeToPartTree AS wtpt ON ss.TreeID = wtpt.PartTreeID WHERE ss.ID = ";
            command.CommandText += ID.ToString();
            // The reader is closed before returning so the caller's command can run another query.
            // Several rows come back when one part tree node maps to several window trees; NULL
            // WindowTreeIDs are skipped.
            DbDataReader reader = command.ExecuteReader();

            while (reader.Read())
            {
                if (!reader.IsDBNull(0))
                {
                    idList.Add(reader.GetInt32(0));
                }
            }
            reader.Close();
            return idList;
        }

        /// <summary>
        /// get the window tree id record the current product is linked to
        /// </summary>
        /// <param name="ID">product id to look up tree for</param>
        /// <param name="command">command to use for DB read</param>
        public static List<int> GetProductWindowTreeIDs(int ID, DbCommand command)
        {
            List<int> idList = new List<int>();
            command.CommandText =
                "SELECT WindowTreeID FROM Products AS pd INNER JOIN WindowTreeToPartTree AS wtpt ON pd.TreeID = wtpt.PartTreeID WHERE pd.ID = ";
            command.CommandText += ID.ToString();

            DbDataReader reader = command.ExecuteReader();
            while (reader.Read())
            {
                if (!reader.IsDBNull(0))
                {
                    idList.Add(reader.GetInt32(0));
                }
            }
            reader.Close();
            return idList;
        }

        /// <summary>
        /// get the window tree id record the current catalog is linked to
        /// </summary>
        /// <param name="ID">catalog id to look up tree for</param>
        /// <param name="command">command to use for DB read</param>
        public static List<int> GetCatalogWindowTreeIDs(int ID, DbCommand command)
        {
            List<int> idList = new List<int>();
            command.CommandText =
                "SELECT WindowTreeID FROM Catalogs AS ct INNER JOIN WindowTreeToPartTree AS wtpt ON ct.TreeID = wtpt.PartTreeID WHERE ct.ID = ";
            command.CommandText += ID.ToString();

            DbDataReader reader = command.ExecuteReader();
            while (reader.Read())
            {
                if (!reader.IsDBNull(0))
                {
                    idList.Add(reader.GetInt32(0));
                }
            }
            reader.Close();
            return idList;
        }

        /// <summary>
        /// get the window tree id record the current brand is linked to
        /// </summary>
        /// <param name="ID">brand id to look up tree for</param>
        /// <param name="command">command to use for DB read</param>
        public static List<int> GetBrandWindowTreeIDs(int ID, DbCommand command)
        {
            List<int> idList = new List<int>();
            command.CommandText =
                "SELECT WindowTreeID FROM Brands AS br INNER JOIN WindowTreeToPartTree AS wtpt ON br.TreeID = wtpt.PartTreeID WHERE br.ID = ";
            command.CommandText += ID.ToString();

            DbDataReader reader = command.ExecuteReader();
            while (reader.Read())
            {
                if (!reader.IsDBNull(0))
                {
                    idList.Add(reader.GetInt32(0));
                }
            }
            reader.Close();
            return idList;
        }

        /// <summary>
        /// Returns the brand IDs tied to the client's part client groups, or null when no group
        /// matches or no brand row is found; it never returns an empty list. The command is reused
        /// for up to three queries.
        /// </summary>
        private static List<int> GetBrandsExcludedByClientGroup(DbCommand command, PartsDatabaseInfo partsDatabaseInfo)
        {
            List<int> brandExclusions = null;

            //retrieve the client grouping ids
            HashSet<int> partClientGroupIds = new HashSet<int>();
            command.CommandText =
                "SELECT PartClientGroupingID FROM PartClientGroupingsToClients WHERE ClientID = @ClientID " +
                "or (IntegrationID = @IntegrationID and (IntegrationID2 = @IntegrationID2 or ((IntegrationID2 is null or IntegrationID2 = '') and @IntegrationID2 is null)))";

            AddParameterGuid(command, "@ClientID", partsDatabaseInfo.ClientInfo.ClientID, partsDatabaseInfo.DataProviderType);
            AddParameterAnsiString(command, "@IntegrationID", partsDatabaseInfo.ClientInfo.IntegrationID, 50, false);
            AddParameterAnsiString(command, "@IntegrationID2", partsDatabaseInfo.ClientInfo.IntegrationID2, 50, true);

            using (DbDataReader reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    partClientGroupIds.Add((int)reader["PartClientGroupingID"]);
                }
            }

            //query client grouping ids using client group id list
            command.Parameters.Clear();
            if (partsDatabaseInfo.ClientInfo.Groupings != null &&
                    partsDatabaseInfo.ClientInfo.Groupings.Count > 0)
            {
                int num = 1;
                StringBuilder sb = new StringBuilder("SELECT PartClientGroupingID FROM PartClientGroupingsToClientGroupings WHERE ");

                const string WHERE = " (ClientGroupingID = @ClientGroupingID{0} OR " +
                        "(IntegrationID = @IntegrationID{0} AND (IntegrationID2 = @IntID2{0} OR " +
                        "((IntegrationID2 IS NULL OR IntegrationID2 = '') AND @IntID2{0} IS NULL))))";
                foreach (ClientGrouping cg in partsDatabaseInfo.ClientInfo.Groupings)
                {
                    // Terms are joined by " OR"; for two groupings the parameters are
                    // @ClientGroupingID1, @IntegrationID1, @IntID21 and then the same names ending
                    // in 2.
                    if (num != 1)
                        sb.AppendLine(" OR");
                    sb.AppendFormat(WHERE, num);
                    sb.AppendLine();

                    AddParameterGuid(command, "@ClientGroupingID" + num.ToString(), cg.ClientGroupingID, partsDatabaseInfo.DataProviderType);
                    AddParameterAnsiString(command, "@IntegrationID" + num.ToString(), cg.IntegrationID, 50, false);
                    // The "@IntID2" prefix keeps names unique as the count grows: with
                    // "@IntegrationID2" + num, grouping 1 would get "@IntegrationID21", the same
                    // name as IntegrationID for grouping 21.
                    AddParameterAnsiString(command, "@IntID2" + num.ToString(), cg.IntegrationID2, 50, true);
                    num++;
                }
                command.CommandText = sb.ToString();

                //retrive PartClientGroupingID based on retreived client grouping ids
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        partClientGroupIds.Add((int)reader["PartClientGroupingID"]);
                    }
                }
            }

            // retrieve brandId from PartClientGroupingID
            if (partClientGroupIds.Count > 0)
            {
                command.Parameters.Clear();
                // Group IDs are ints, so the joined list holds only digits and commas. The brand
                // list can repeat a brand when several groups share it.
                string partClientGroupingIdListString = string.Join<int>(",", partClientGroupIds);
                command.CommandText = "SELECT BrandID FROM PartClientGroupingsToBrands WHERE PartClientGroupingID IN (" + partClientGroupingIdListString + ")";
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        if (brandExclusions == null)
                        {
                            brandExclusions = new List<int>();
                        }

                        brandExclusions.Add((int)reader["BrandID"]);
                    }
                }
            }

            return brandExclusions;
        }
        #endregion

        #region QueryTree

        /// <summary>
        /// produce the string to restrict the child of a specified tree node
        /// </summary>
        /// <param name="parent">Specified tree node</param>
        /// <returns>query condition selecting the children of the parent</returns>
        public static string ParentRestrictionForTree(PartTreeNode parent)
        {
            string queryCondition;
            // The root has no row of its own; its children are the type 1 nodes. The fragment has
            // no leading AND, so the caller supplies the conjunction.
            if (parent.Type == PartTreeNodeType.Root)
            {
                queryCondition = " Type = 1";
            }
            else if (parent.HiddenSiblings == null || parent.HiddenSiblings.Count == 0)
            {
                queryCondition = " ParentID = " + parent.ID.ToString();
            }
            else
            {
                // Hidden spacer IDs count as parents too. Example: node 10 with HiddenSiblings
                // [11,12] gives " ParentID in (10,11,12)".
                queryCondition = " ParentID in (" + parent.ID.ToString();
                foreach (int id in parent.HiddenSiblings)
                {
                    queryCondition += "," + id.ToString();
                }
                queryCondition += ")";
            }
            return queryCondition;
        }

        /// <summary>
        /// produce the string to restrict the child of a specified Part node
        /// </summary>
        /// <param name="parent">Specified tree node</param>
        /// <returns>query condition selecting the parts of the parent</returns>
        public static string ParentRestrictionForParts(PartTreeNode parent)
        {
            string queryCondition;
            if (parent.Type == PartTreeNodeType.Root)
            {
                // An always-false condition: the root holds no parts directly.
                queryCondition = " 0 = 1";
            }
            else if (parent.HiddenSiblings == null || parent.HiddenSiblings.Count == 0)
            {
                queryCondition = " TreeID = " + parent.ID.ToString();
            }
            else
            {
                queryCondition = " TreeID in (" + parent.ID.ToString();
                foreach (int id in parent.HiddenSiblings)
                {
                    queryCondition += "," + id.ToString();
                }
                queryCondition += ")";
            }
            return queryCondition;
        }

        /// <summary>
        /// Remove "All Catalogs", "All Products" and "All Style/Shapes" nodes and place all sibling nodes under 
        /// the parent of the removed nodes.  This will allow you to only see the lowest level "All xxxs" node, rather than all of them.
        /// </summary>
        /// <param name="oPartsNodes">list of PartTreeNodes to remove "All xxxs" nodes from</param>
        internal static void FlattenSpacerNodes(List<PartTreeNode> oPartsNodes)
        {
            List<PartTreeNode> toRemove = new List<PartTreeNode>();
            Dictionary<int, int> dictionaryAllIDsToNewParents = new Dictionary<int, int>();
            Dictionary<int, List<int>> parentIDToHiddenChildren = new Dictionary<int, List<int>>();

            foreach (PartTreeNode ptnCurrentNode in oPartsNodes)
            {
                string strCurrentNodeLabel = ptnCurrentNode.Label;
                // Labels are matched exactly and case-sensitively.
                if (strCurrentNodeLabel == "All Catalogs" ||
                    strCurrentNodeLabel == "All Products" ||
                    strCurrentNodeLabel == "All Styles/Shapes")
                {
                    toRemove.Add(ptnCurrentNode);
                    int currentNodeID = ptnCurrentNode.ID;
                    int currentNodeParentID = ptnCurrentNode.ParentID;
                    dictionaryAllIDsToNewParents[currentNodeID] = currentNodeParentID;
                    List<int> hiddenChildren;
                    if (!parentIDToHiddenChildren.TryGetValue(currentNodeParentID, out hiddenChildren))
                    {
                        hiddenChildren = new List<int>();
                        parentIDToHiddenChildren[currentNodeParentID] = hiddenChildren;
                    }
                    hiddenChildren.Add(currentNodeID);
                }
            }

            // Removal happens after the scan because removing from a List inside its own foreach
            // throws InvalidOperationException.
            foreach (PartTreeNode ptnRemove in toRemove)
            {
                oPartsNodes.Remove(ptnRemove);
            }

            // A spacer's children are re-parented to the spacer's parent, and that parent records
            // the spacer ID in HiddenSiblings so ParentRestrictionForTree and
            // ParentRestrictionForParts still fetch rows stored under the spacer. Example: node 5
            // holds "All Products" (8), which holds node 20; node 20 gets ParentID 5 and node 5
            // gets HiddenSiblings [8].
            foreach (PartTreeNode ptnChange in oPartsNodes)
            {
                int iNewParent = ptnChange.ParentID;
                if (dictionaryAllIDsToNewParents.ContainsKey(iNewParent))
                {
                    ptnChange.ParentID = dictionaryAllIDsToNewParents[iNewParent];
                }
                List<int> hiddenChildren;
                if (parentIDToHiddenChildren.TryGetValue(ptnChange.ID, out hiddenChildren))
                {
                    if (ptnChange.HiddenSiblings == null)
                    {
                        ptnChange.HiddenSiblings = new List<int>();
                    }
                    // Hidden IDs are appended, so a node keeps any HiddenSiblings it already had.
                    ptnChange.HiddenSiblings.AddRange(hiddenChildren);
                }
            }
        }

        /// <summary>
        /// Run a query and convert the results into part tree nodes.
        /// </summary>
        /// <param name="query">SQL query to run</param>
        /// <param name="dbInfo">Information needed to open a connection</param>
        /// <returns>List of tree nodes</returns>
        public static List<PartTreeNode> QueryTreeNodes(string query, PartsDatabaseInfo dbInfo)
        {
            using (DbConnection connection = GetOpenConnection(dbInfo))
            using (DbCommand cmd = connection.CreateCommand())
            {
                cmd.CommandType = CommandType.Text;
                cmd.CommandText = query;

                using (DbDataReader reader = cmd.ExecuteReader())
                {
                    return ReadTreeNodes(reader, dbInfo);
                }
            }
        }

        /// <summary>
        /// read nodes from an open data reader
        /// </summary>
        /// <param name="reader">reader to read data from</param>
        /// <param name="dbInfo">part database info for node</param>
        /// <returns>list of part tree nodes</returns>
        private static List<PartTreeNode> ReadTreeNodes(DbDataReader reader, PartsDatabaseInfo dbInfo)
        {
            List<PartTreeNode> tree = new List<PartTreeNode>();

            while (reader.Read())
            {
                // Every node read here is typed Category and tagged with the database it came
                // from.
                PartTreeNode currentNode = new PartTreeNode(PartTreeNodeType.Category, dbInfo.AdditionalDatabaseID);
                currentNode.ID = (int)reader["ID"];
                // The cast requires a non-NULL string Label. ParentID goes through Convert so any
                // integer column type works, though a NULL ParentID cannot be converted.
                currentNode.Label = (string)reader["Label"];
                currentNode.ParentID = Convert.ToInt32(reader["ParentID"]);
                string toolTip = null;
                if (dbInfo.HasSchema(PartSchemaVersion.TreeImages))
                {
                    if (reader["ImageLocation"] != DBNull.Value)
                    {
                        currentNode.ImageLocation = Convert.ToString(reader["ImageLocation"]);
                    }

                    if (reader["ImageToolTip"] != DBNull.Value)
                    {
                        toolTip = Convert.ToString(reader["ImageToolTip"]);
                    }

                    if (reader["QuestionName"] != DBNull.Value)
                    {
                        currentNode.QuestionName = Convert.ToString(reader["QuestionName"]);
                    }
                }
                // An empty or missing image tooltip falls back to the label.
                currentNode.ToolTip = string.IsNullOrEmpty(toolTip) ? currentNode.Label : toolTip;
                tree.Add(currentNode);
            }

            return tree;
        }

        /// <summary>
        /// Change a list query of tree nodes into a hierarchical list of parent nodes
        /// </summary>
        /// <param name="completeTreeNodeList">the flat list of tree nodes to make hierarchical</param>
        /// <returns>list of tree nodes that are the roots of the tree.  The child nodes are linked through the ChildNodes property</returns>
        private static List<PartTreeNode> UnflattenTreeNodes(List<PartTreeNode> completeTreeNodeList)
        {
            Dictionary<int, PartTreeNode> dictionaryTreeNodes = new Dictionary<int, PartTreeNode>();
            foreach (PartTreeNode nodeCurrent in completeTreeNodeList)
            {
                // Dictionary.Add throws ArgumentException on a repeated ID, so each ID may appear
                // once in the list.
                dictionaryTreeNodes.Add(nodeCurrent.ID, nodeCurrent);
            }
            foreach (PartTreeNode nodeCurrent in completeTreeNodeList)
            {
                PartTreeNode nodeParent = null;
                // A ParentID below 0, or one pointing to a node not in the list, leaves the node
                // unattached; only ParentID 0 makes a root.
                if (nodeCurrent.ParentID > 0 && dictionaryTreeNodes.TryGetValue(nodeCurrent.ParentID, out nodeParent))
                {
                    if (nodeParent.ChildNodes == null)
                    {
                        nodeParent.ChildNodes = new List<PartTreeNode>();
                    }
                    nodeParent.ChildNodes.Add(nodeCurrent);
                }
            }
            List<PartTreeNode> tree = new List<PartTreeNode>();
            // Roots come out in Dictionary enumeration order, which is not a documented order;
            // only GetFullTree's unflattened mode sorts them afterwards.
            foreach (PartTreeNode nodeCurrent in dictionaryTreeNodes.Values)
            {
                if (nodeCurrent.ParentID == 0)
                {
                    tree.Add(nodeCurrent);
                }
            }
            return tree;
        }

        /// <summary>
        /// Sorts the tree nodes by the Label property and recursively sorts the ChildNodes property of each treenode in nodes
        /// </summary>
        /// <param name="nodes">list of nodes to sort</param>
        private static void RecursivelySortTree(List<PartTreeNode> nodes)
        {
            if (nodes == null || nodes.Count == 0)
            {
                return;
            }
            nodes.Sort(delegate(PartTreeNode x, PartTreeNode y)
            {
                // string.Compare uses the current culture. List.Sort is not stable, so nodes with
                // equal labels may change order.
                return string.Compare(x.Label, y.Label);
            });
            foreach (PartTreeNode nodeCurrent in nodes)
            {
                RecursivelySortTree(nodeCurrent.ChildNodes);
            }
        }

        /// <summary>
        /// Take the tree of tree nodes and place all nodes in flatList.  This will also remove any child nodes in the tree
        /// </summary>
        /// <param name="tree">hierarchical list of nodes</param>
        /// <param name="flatList">flat list of nodes to return</param>
        private static void FlattenTreeNodes(List<PartTreeNode> tree, List<PartTreeNode> flatList)
        {
            flatList.AddRange(tree);
            foreach (PartTreeNode node in tree)
            {
                if (node.ChildNodes != null)
                {
                    FlattenTreeNodes(node.ChildNodes, flatList);
                    // Children are cleared after being copied out, so every node in the flat list
                    // has an empty ChildNodes.
                    node.ChildNodes.Clear();
                }
            }
        }
        #endregion

        #region QueryParts
        /// <summary>
        /// Read part nodes from a reader
        /// </summary>
        /// <param name="reader">open data reader to read from</param>
        /// <param name="intAdditionalDataBaseId">additional datatabse ID for the database that contains this part</param>
        /// <returns>list of part tree nodes</returns>
        public static List<PartTreeNode> ReadPartNodes(DbDataReader reader, int intAdditionalDataBaseId)
        {
            List<PartTreeNode> parts = new List<PartTreeNode>();

            while (reader.Read())
            {
                PartTreeNode currentNode = new PartTreeNode(PartTreeNodeType.Part, intAdditionalDataBaseId);

                currentNode.ID = (int)reader["ID"];
                String strPartNumber = string.Empty;
                String strExtDesc = null;
                if (reader["PartNumber"] != DBNull.Value)
                {
                    strPartNumber = (string)reader["PartNumber"];
                }
                if (reader["PartExtendedDescription"] != DBNull.Value)
                {
                    strExtDesc = (string)reader["PartExtendedDescription"];
                }
                String strObsolete = string.Empty;
                if (reader["ObsoleteDate"] != DBNull.Value)
                {
                    // A part counts as obsolete from its ObsoleteDate onwards, today included. The
                    // prefix has no trailing space, e.g. "(Obsolete)Hinge".
                    if (Convert.ToDateTime(reader["ObsoleteDate"]) <= DateTime.Today)
                    {
                        strObsolete = "(Obsolete)";
                    }
                }
                if (reader["Stock"] != DBNull.Value)
                {
                    currentNode.StockItem = Convert.ToBoolean(reader["Stock"]);
                }
                if (strExtDesc != null)
                {
                    currentNode.Label = strObsolete + strExtDesc;
                    currentNode.ToolTip = "Part number " + strPartNumber + " - " + strExtDesc;
                }
                else
                {
                    currentNode.Label = strObsolete + strPartNumber;
                    // A NULL part number leaves an empty string, so the tooltip reads "Part number
                    // ".
                    currentNode.ToolTip = "Part number " + strPartNumber;
                }
                parts.Add(currentNode);
            }
            // The caller's reader is closed here, so it cannot be read further after this call.
            reader.Close();
            return parts;
        }
        #endregion

        #region Wildcards

        /// <summary>
        /// Build a restriction limiting search results to items without a token or with the given token
        /// </summary>
        /// <param name="TokenID">current user token</param>
        /// <returns>SQL restriction, empty when no token is given</returns>
        public static string TokenRestrictionForSearch(int TokenID)
        {
            string retVal = string.Empty;

            // A token of zero or less adds nothing, so rows are then not filtered by token at all.
            if (TokenID > 0)
            {
                string strTokenID = TokenID.ToString();
                retVal = " AND (Brands.TokenID is null OR Brands.TokenID = " + strTokenID + ")" +
                " AND (Catalogs.TokenID is null OR Catalogs.TokenID = " + strTokenID + ")" +
                " AND (Products.TokenID is null OR Products.TokenID = " + strTokenID + ")" +
                " AND (StylesShapes.TokenID is null OR StylesShapes.TokenID = " + strTokenID + ")";
            }
            return retVal;
        }

        public static string TokenRestrictionForTree(int TokenID)
        {
            string retVal = string.Empty;

            if (TokenID > 0)
            {
                // TokenID is unqualified, so this fits only a single-table query such as the one
                // on Tree.
                retVal = " AND (TokenID is null OR TokenID = " + TokenID.ToString() + ")";
            }

            return retVal;
        }

        /// <summary>
        /// Build a restriction to prevent any searchable Ids from appearing on the window security list specified
        /// </summary>
        /// <param name="SecurityXML">Davinchi Security XML as defined in PartsDataAccess</param>
        /// <returns>
        /// " AND not exists (SELECT PartTreeID FROM WindowTreeToPartTree WHERE 
        /// PartTreeID in (Brands.TreeID,Catalogs.TreeID,Products.TreeID,StylesShapes.TreeID) AND WindowTreeID in (5))"
        /// </returns>
        public static string SecurityRestrictionForSearch(string SecurityXML)
        {
            string retVal = string.Empty;

            List<string> idList = GetHiddenTreeIDs(SecurityXML);

            // Both blocks may apply and are joined by AND. Example: hidden tree IDs 5 and 7 and
            // windowset 2 give "... AND WindowTreeID in (5,7)) AND not exists (... AND WSID in
            // (2))". Empty or null XML gives an empty string.
            if (idList.Count > 0)
            {
                retVal += " AND not exists (SELECT PartTreeID FROM WindowTreeToPartTree WHERE" +
                " PartTreeID in (Brands.TreeID,Catalogs.TreeID,Products.TreeID,StylesShapes.TreeID)" +
                " AND WindowTreeID in (";

                retVal += idList[0];

                for (int i = 1; i < idList.Count; ++i)
                {
                    retVal += "," + idList[i];
                }
                retVal += "))";
            }
            idList = GetHiddenWindowsets(SecurityXML);

            if (idList.Count > 0)
            {
                retVal += " AND not exists (SELECT PartTreeID FROM WindowSetsToPartTree WHERE" +
                " PartTreeID in (Brands.TreeID,Catalogs.TreeID,Products.TreeID,StylesShapes.TreeID)" +
                " AND WSID in (" + idList[0];

                for (int i = 1; i < idList.Count; ++i)
                {
                    retVal += "," + idList[i];
                }
                retVal += "))";
            }
            return retVal;
        }

        /// <summary>
        /// Build a restriction to prevent any searchable tree nodes from appearing on the window security list specified
        /// </summary>
        /// <param name="SecurityXML">Davinchi Security XML as defined in PartsDataAccess</param>
        /// <returns>
        /// " AND not exists (SELECT PartTreeID FROM WindowTreeToPartTree WHERE 
        /// PartTreeID = ID AND WindowTreeID in (5))"
        /// </returns>
        public static string SecurityRestrictionForTree(string SecurityXML)
        {
            string retVal = string.Empty;

            List<string> idList = GetHiddenTreeIDs(SecurityXML);

            if (idList.Count > 0)
            {
                retVal += " AND not exists (SELECT PartTreeID FROM WindowTreeToPartTree WHERE" +
                " PartTreeID = ID" +
                " AND WindowTreeID in (";

                retVal += idList[0];

                for (int i = 1; i < idList.Count; ++i)
                {
                    retVal += "," + idList[i];
                }
                retVal += "))";
            }
            idList = GetHiddenWindowsets(SecurityXML);

            if (idList.Count > 0)
            {
                retVal += " AND not exists (SELECT PartTreeID FROM WindowSetsToPartTree WHERE" +
                " PartTreeID = ID" +
                " AND WSID in (" + idList[0];

                for (int i = 1; i < idList.Count; ++i)
                {
                    retVal += "," + idList[i];
                }
                retVal += "))";
            }

            return retVal;
        }

        public static string BrandRestriction(string securityXML, bool returnNoneIfNoBrandsAllowed, bool filterByPartBrandID, List<int> partBrandIDFilter, out string brandRestrictionForSearch, Func<List<int>> getCustomAllowedBrand)
        {
            string retVal = string.Empty;

            brandRestrictionForSearch = string.Empty;

            // A null list means no brand limit; an empty list means no brand is allowed.
            List<int> brandIDListSecurityXml = GetAllowedBrands(securityXML, returnNoneIfNoBrandsAllowed, filterByPartBrandID, partBrandIDFilter);
            List<int> brandIDListCustom = null;
            if (getCustomAllowedBrand != null)
            {
                brandIDListCustom = getCustomAllowedBrand();
            }

            List<int> brands = null;
            // When both sources give a list the result is their intersection, kept in the custom
            // list's order; custom duplicates are kept.
            if (brandIDListSecurityXml == null && brandIDListCustom != null)
            {
                brands = brandIDListCustom;
            }
            else if (brandIDListSecurityXml != null && brandIDListCustom == null)
            {
                brands = brandIDListSecurityXml;
            }
            else if (brandIDListSecurityXml != null && brandIDListCustom != null)
            {
                brands = new List<int>();
                foreach (int brandIDCustom in brandIDListCustom)
                {
                    if (brandIDListSecurityXml.Contains(brandIDCustom))
                    {
                        brands.Add(brandIDCustom);
                    }
                }
            }

            // A null result leaves both outputs empty, so neither the tree nor the search gets a
            // brand condition.
            if (brands != null)
            {
                if (brands.Count > 0)
                {
                    // Example: brands [3,4] give " AND ID IN (SELECT B.TreeID FROM Brands B WHERE
                    // B.ID IN (3,4))" here and "3,4" in brandRestrictionForSearch.
                    retVal += " AND ID IN (SELECT B.TreeID FROM Brands B WHERE B.ID IN (";
                    retVal += brands[0].ToString();
                    brandRestrictionForSearch += brands[0].ToString();

                    for (int i = 1; i < brands.Count; ++i)
                    {
                        retVal = retVal + "," + brands[i].ToString();
                        brandRestrictionForSearch = brandRestrictionForSearch + "," + brands[i].ToString();
                    }
                    retVal += "))";
                }
                else
                {
                    // An empty allowed list still yields a condition, selecting only ID -1 in the
                    // tree and brand ID -1 in the search, rather than none at all.
                    brandRestrictionForSearch += "-1";
                    retVal += " AND ID=-1";
                }
            }

            return retVal;
        }

        public static string TypeRestriction()
        {
            return " AND Type <> 0";
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Get the arrya of hidden windows
        /// </summary>
        /// <param name="sSecurityXML">Davinchi Security XML as defined in PartsDataAccess</param>
        /// <returns>String Array of Integers {,}</returns>
        private static List<string> GetHiddenWindowsets(string sSecurityXML)
        {
            List<string> retVal = new List<string>();

            if (sSecurityXML == null || sSecurityXML.Length == 0)
            {
                return retVal;
            }
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sSecurityXML);
            XmlNode TreeNode;

            // LoadXml throws XmlException for text that is not well-formed XML. Only the first
            // configurator entry whose first attribute matches is used; if it has no Windowsets
            // element, later entries are not checked.
            XmlNode cfgNode = doc.DocumentElement.SelectSingleNode("Configurators");
            if (cfgNode != null)
            {
                foreach (XmlNode item in cfgNode.ChildNodes)
                {
                    if (GetAttrValue(item, 0) == "ParadigmPlus")
                    {
                        TreeNode = item.SelectSingleNode("Windowsets");
                        if (TreeNode == null)
                        {
                            break;
                        }
                        foreach (XmlNode child in TreeNode.ChildNodes)
                        {
                            // Each ID is the first attribute of a child element, kept as a string
                            // and placed into the SQL list as it is.
                            retVal.Add(GetAttrValue(child, 0));
                        }
                        break;
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Get the array of hidden Tree Ids
        /// </summary>
        /// <param name="sSecurityXML">Davinchi Security XML as defined in PartsDataAccess</param>
        /// <returns>String Array of Integers {,}</returns>
        private static List<string> GetHiddenTreeIDs(string sSecurityXML)
        {
            List<string> retVal = new List<string>();

            if (sSecurityXML == null || sSecurityXML.Length == 0)
            {
                return retVal;
            }
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sSecurityXML);
            XmlNode TreeNode;

            // Same lookup as GetHiddenWindowsets, but under the TreeID element.
            XmlNode cfgNode = doc.DocumentElement.SelectSingleNode("Configurators");
            if (cfgNode != null)
            {
                foreach (XmlNode item in cfgNode.ChildNodes)
                {
                    if (GetAttrValue(item, 0) == "ParadigmPlus")
                    {
                        TreeNode = item.SelectSingleNode("TreeID");
                        if (TreeNode == null)
                        {
                            break;
                        }
                        foreach (XmlNode child in TreeNode.ChildNodes)
                        {
                            retVal.Add(GetAttrValue(child, 0));
                        }
                        break;
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Calculates the Allowed Brands from the Davinchi Security XML
        /// </summary>
        /// <param name="securityXML">Davinchi Security XML</param>
        /// <param name="returnNoneIfNoBrandsAllowed">Return "none" if no brands</param>
        /// <param name="filterByPartBrandID">Filter by all the given part's brand Id</param>
        /// <param name="partBrandIDFilterList">Part's brand ID</param>
        /// <returns>List of allowed brand ids, null if all brands are allowed</returns>
        private static List<int> GetAllowedBrands(string securityXML, bool returnNoneIfNoBrandsAllowed, bool filterByPartBrandID, List<int> partBrandIDFilterList)
        {
            List<int> retVal = new List<int>();

            if (filterByPartBrandID)
            {
                if (partBrandIDFilterList == null || partBrandIDFilterList.Count == 0)
                {
                    return retVal;
                }
            }

            bool HasViewAllowed = false;

            if (!string.IsNullOrEmpty(securityXML))
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(securityXML);
                XmlNode TreeNode;

                XmlNode cfgNode = doc.DocumentElement.SelectSingleNode("Configurators");
                if (cfgNode != null)
                {
                    foreach (XmlNode node in cfgNode.ChildNodes)
                    {
                        if (GetAttrValue(node, 0) == "ParadigmPlusParts")
                        {
                            TreeNode = node.SelectSingleNode("Brands");
                            if (TreeNode == null)
                            {
                                // Only the first matching configurator entry is examined; a
                                // missing Brands element there ends the search.
                                break;
                            }
                            // A Brands element marks brands as explicitly listed even if it is
                            // empty, so the fallback at the end is skipped and no brand is
                            // allowed.
                            HasViewAllowed = true;
                            foreach (XmlNode child in TreeNode.ChildNodes)
                            {
                                int id;
                                if (int.TryParse(child.InnerText.ToString(), out id))
                                {
                                    if (filterByPartBrandID && partBrandIDFilterList != null && partBrandIDFilterList.Contains(id))
                                    {
                                        retVal.Add(id);
                                    }
                                    else if (!filterByPartBrandID)
                                    {
                                        retVal.Add(id);
                                    }
                                }
                            }
                            break;
                        }
                    }
                }
            }

            if (retVal.Count == 0 && !HasViewAllowed && !returnNoneIfNoBrandsAllowed)
            {
                if (filterByPartBrandID)
                {
                    retVal.AddRange(partBrandIDFilterList);
                }
                else
                {
                    retVal = null;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Gets the value of a given attribute from the given Node
        /// </summary>
        /// <param name="node">Node to pull attributes from</param>
        /// <param name="Count">Index of the attribute to read</param>
        /// <returns>value of the Attribute</returns>
        private static string GetAttrValue(XmlNode node, int Count)
        {
            XmlNamedNodeMap _pattr = node.Attributes;

            if (_pattr != null)
            {
                return _pattr.Item(Count).Value;
            }
            else
            {
                return "";
            }
        }

        #endregion

        #region Search Part
        /// <summary>
        /// Load part search data from an open data reader
        /// </summary>
        /// <param name="reader">reader to load data from</param>
        /// <param name="additionalDatabaseID">additional datatabse ID for the database that contains this part</param>
        /// <returns>information about a part</returns>
        public static PartSearchResult LoadPartSearchData(DbDataReader reader, int additionalDatabaseID)
        {
            // Reads only the current row without advancing; the reader must expose every column
            // named below. NULL columns leave the result's defaults.
            PartSearchResult result = new PartSearchResult(additionalDatabaseID);
            result.ID = Convert.ToInt32(reader["ID"]);
            if (reader["PartNumber"] != DBNull.Value)
            {
                result.PartNumber = Convert.ToString(reader["PartNumber"]);
            }
            if (reader["PartExtendedDescription"] != DBNull.Value)
            {
                result.Description = Convert.ToString(reader["PartExtendedDescription"]);
            }
            if (reader["BrandName"] != DBNull.Value)
            {
                result.Brand = Convert.ToString(reader["BrandName"]);
            }
            if (reader["CatalogName"] != DBNull.Value)
            {
                result.Catalog = Convert.ToString(reader["CatalogName"]);
            }
            if (reader["ProductName"] != DBNull.Value)
            {
                result.Product = Convert.ToString(reader["ProductName"]);
            }
            if (reader["StyleShapeName"] != DBNull.Value)
            {
                result.StyleShape = Convert.ToString(reader["StyleShapeName"]);
            }
            if (reader["AvailableDate"] != DBNull.Value)
            {
                result.AvailableDate = Convert.ToDateTime(reader["AvailableDate"]);
            }
            if (reader["EndMfgDate"] != DBNull.Value)
            {
                result.EndManufactureDate = Convert.ToDateTime(reader["EndMfgDate"]);
            }
            if (reader["ObsoleteDate"] != DBNull.Value)
            {
                result.ObsoleteDate = Convert.ToDateTime(reader["ObsoleteDate"]);
            }
            if (reader["Stock"] != DBNull.Value)
            {
                result.Stock = Convert.ToBoolean(reader["Stock"]);
            }
            return result;
        }

        /// <summary>
        /// Return the where clause and the parameters for a part search based
        /// on the user-entered search option information
        /// </summary>
        /// <param name="options">User-entered search option information</param>
        /// <param name="parameterValues">out param for query parameters</param>
        /// <returns>"@relevantColumn = [@relevantColumn | relevantValue]</returns>
        public static string BuildPartSearchOptionsWhereClause(PartSearchOptions options, out Dictionary<string, object> parameterValues)
        {
            parameterValues = new Dictionary<string, object>();
            string retVal = string.Empty;

            retVal += AndString("Brands.BrandName", options.Brand, "@BrandName", ref parameterValues);
            retVal += AndString("Catalogs.CatalogName", options.Catalog, "@CatalogName", ref parameterValues);
            retVal += AndString("Products.ProductName", options.Product, "@ProductName", ref parameterValues);
            retVal += AndString("StylesShapes.StyleShapeName", options.StyleShape, "@StyleShapeName", ref parameterValues);
            retVal += AndString("Parts.PartNumber", options.PartNumber, "@PartNumber", ref parameterValues);
            // The full-text branch adds no parameter; its condition text comes from SQLHelper.
            if (options.FullTextSearch)
            {
                 retVal += " AND " + SQLHelper.MakeSQLStatementForFullTextWildCardSearch(options.Description, "Parts.PartExtendedDescription");
            }
            else
            {
                retVal += AndString("Parts.PartExtendedDescription", options.Description, "@Description", ref parameterValues);
            }
            retVal += AndDate("Parts.AvailableDate", options.AvailableDate, "@AvailableDate", true, ref parameterValues);
            retVal += AndDate("Parts.EndMfgDate", options.EndMfgDate, "@EndMfgDate", false, ref parameterValues);
            retVal += AndDate("Parts.ObsoleteDate", options.ObsoleteDate, "@ObsoleteDate", false, ref parameterValues);

            return retVal;
        }

        private static string AndString(string column, string value, string parameter, ref Dictionary<string, object> parameterValues)
        {
            if (!string.IsNullOrEmpty(value))
            {
                // The bound value is the wildcard-converted text, and LIKE is used only when
                // NeedsLikeClause says so. Null or empty input adds neither a clause nor a
                // parameter. Dictionary.Add throws on a repeated name, so each call needs its own
                // parameter name.
                parameterValues.Add(parameter, SQLHelper.MakeSQLStatementForWildCardSearch(value));
                return " AND " + column + (SQLHelper.NeedsLikeClause(value) ? " LIKE " : " = ") + parameter;
            }
            return string.Empty;
        }

        private static string AndDate(string column, DateTime? value, string parameter, bool before, ref Dictionary<string,object> parameterValues)
        {
            if (value != null)
            {
                parameterValues.Add(parameter, value.Value);
                // Rows with a NULL date always pass. With before true the stored date must be on
                // or before the value; otherwise on or after it.
                return " AND (" + column + (before ? " <= " : " >= ")+ parameter + " OR " + column + " IS NULL)";
            }
            return string.Empty;
        }

        /// <summary>
        /// Build a part's parent tree nodes
        /// </summary>
        /// <param name="part">Part to begin building parent tree nodes for</param>
        /// <param name="treeParents">Tree parents from which we will get the TreeNodeIDs</param>
        /// <param name="allTreeNodes">List of all tree nodes from which we will use to find a tree node matching a treeparent's TreeNodeId</param>
        public static void BuildPartParentTreeNodes(Part part, List<ListTreeParent> treeParents, List<PartTreeNode> allTreeNodes)
        {
            // The list is replaced on every call, not appended to.
            part.ParentTreeNodes = new List<PartTreeNode>();

            if (treeParents != null && allTreeNodes != null)
            {
                // Parents keep the order of treeParents, and a repeated TreeID is added twice.
                // When tree IDs repeat across databases, the first matching node wins.
                treeParents.ForEach(oTreeParent =>
                {
                    if (allTreeNodes.FirstOrDefault(oTreeNode => oTreeNode.ID == oTreeParent.TreeID) != null)
                    {
                        part.ParentTreeNodes.Add(allTreeNodes.FirstOrDefault(oTreeNode => oTreeNode.ID == oTreeParent.TreeID));
                    }
                });
            }
        }

        /// <summary>
        /// Gets the Part search where clause by accounting for any and all restrictions
        /// </summary>
        /// <param name="partsOnlyDealer">Flag to restrict the search to parts available for parts only dealers</param>
        /// <param name="tokenId">used to create the tag restriction on the search part</param>
        /// <param name="useTokenFiltering">A flag to indicate whether the token filtering is enabled.</param>
        /// <param name="securityRestrictionForSearch">security XML restriction for part search where clause</param>
        /// <param name="brandRestrictionForSearch">Comma separated list of brand ids allowed in the part search</param>
        /// <param name="dbInfo">Given the DB Info, is used to handle database specific criteria</param>
        /// <returns>StringBuilder of where clause</returns>
        public static StringBuilder GetBasePartSearchWhereClause(bool partsOnlyDealer, int tokenId, bool useTokenFiltering, string securityRestrictionForSearch, string brandRestrictionForSearch, PartsDatabaseInfo dbInfo)
        {
            StringBuilder sbWhereClause = new StringBuilder();

            // The clause starts with " AND", so the caller's WHERE needs a condition before it.
            // Availability and obsolescence are strict comparisons with the current date.
            sbWhereClause.AppendLine(" AND Parts.PartStatus = " + GetBooleanValueForQuery(dbInfo.DataProviderType, false));
            sbWhereClause.AppendLine(" AND (Parts.AvailableDate < " + GetCurrentDateValueForQuery(dbInfo.DataProviderType) + " OR Parts.AvailableDate IS NULL) AND (Parts.ObsoleteDate > "
                + GetCurrentDateValueForQuery(dbInfo.DataProviderType) + " OR Parts.ObsoleteDate IS NULL) ");

            if (partsOnlyDealer)
            {
                sbWhereClause.AppendLine(" AND Parts.AvailableForPartsOnlyDealer = " + GetBooleanValueForQuery(dbInfo.DataProviderType, true));
            }

            if (useTokenFiltering && dbInfo.HasSchema(PartSchemaVersion.TokensAndTags))
            {
                sbWhereClause.AppendLine(TokenRestrictionForSearch(tokenId));
            }

            sbWhereClause.Append(securityRestrictionForSearch);
            
            if (!string.IsNullOrEmpty(brandRestrictionForSearch))
            {
                // brandRestrictionForSearch is the comma-separated list from BrandRestriction,
                // such as "3,4" or "-1".
                sbWhereClause.AppendLine(" AND Parts.BrandID IN (" + brandRestrictionForSearch + ")");
            }

            if (dbInfo.HasSchema(PartSchemaVersion.PartClientGroups))
            {
                // Load brand exclusions from the Part Search 
                LoadBrandsExcludedByClientGroup(dbInfo);
                if (dbInfo.BrandExclusionsForClientGrouping != null && dbInfo.BrandExclusionsForClientGrouping.Count > 0)
                {
                    sbWhereClause.AppendLine(" AND Parts.BrandID NOT IN (" + string.Join(",", dbInfo.BrandExclusionsForClientGrouping) + ")");
                }
            }

            return sbWhereClause;
        }
        #endregion Search part

        #region DataAccessHelpers
        /// <summary>
        /// A null provider maps to SqlConnection and "1"/"0"; SqlServerByParadigm maps to
        /// OleDbConnection and "true"/"false". Any other provider throws here, in
        /// GetCurrentDateValueForQuery and in GetOpenConnection, so the three must accept the same
        /// providers.
        /// </summary>
        private static string GetBooleanValueForQuery(DataProviderType? providerType, bool value)
        {
            if (providerType == null)
                return value ? "1" : "0";
            else if (providerType == DataProviderType.SqlServerByParadigm)
                return value ? "true" : "false";
            else
                throw new NotImplementedException();
        }

        private static string GetCurrentDateValueForQuery(DataProviderType? providerType)
        {
            if (providerType == null)
                return "GetDate()";
            else if (providerType == DataProviderType.SqlServerByParadigm)
                return "Now()";
            else
                throw new NotImplementedException();
        }

        /// <summary>
        /// Populate brand exclusions using client information and client grouopings, if the database supports Part Client Grouping
        /// </summary>
        public static void LoadBrandsExcludedByClientGroup(PartsDatabaseInfo partsDatabaseInfo)
        {
            if (partsDatabaseInfo.ClientInfo != null && partsDatabaseInfo.HasSchema(PartSchemaVersion.PartClientGroups) &&
                !partsDatabaseInfo.LoadedBrandExclusionForClientGrouping)
            {
                using (DbConnection conn = GetOpenConnection(partsDatabaseInfo))
                using (DbCommand cmd = conn.CreateCommand())
                {
                    partsDatabaseInfo.BrandExclusionsForClientGrouping = GetBrandsExcludedByClientGroup(cmd, partsDatabaseInfo);
                    // The flag is set only after the query succeeds, so a failed load is tried
                    // again on the next call. Without ClientInfo nothing loads and the flag stays
                    // false.
                    partsDatabaseInfo.LoadedBrandExclusionForClientGrouping = true;
                }
            }
        }

        /// <summary>
        /// The connection is returned open; the caller owns it and must dispose it.
        /// </summary>
        private static DbConnection GetOpenConnection(PartsDatabaseInfo partsDatabaseInfo)
        {
            DbConnection result;
            if (partsDatabaseInfo.DataProviderType == null)
            {
                result = new SqlConnection(partsDatabaseInfo.DatabaseConnectionString);
                result.Open();
                return result;
            }
            if (partsDatabaseInfo.DataProviderType == DataProviderType.SqlServerByParadigm)
            {
                result = new OleDbConnection(partsDatabaseInfo.DatabaseConnectionString);
                result.Open();
                return result;
            }
            throw new NotImplementedException();
        }

        public static void AddParameterAnsiString(IDbCommand cmd, string name, string value, int size, bool emptyMeansNull)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = name;
            param.DbType = DbType.AnsiString;
            param.Size = size;
            // Null always becomes DBNull; with emptyMeansNull an empty string does too.
            if (emptyMeansNull && string.Empty == value) value = null;
            param.Value = (value == null) ? DBNull.Value : (object)value;
            cmd.Parameters.Add(param);
        }

        public static void AddParameterGuid(IDbCommand cmd, string name, Guid value, DataProviderType? providerType)
        {
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = name;
            if (providerType != null && providerType == DataProviderType.DatabaseOleDB)
            {
                param.DbType = DbType.StringFixedLength;
                // Guid.ToString() gives the 36-character form without braces; size 38 also fits
                // the braced form.
                param.Size = 38;
                param.Value = value.ToString();
            }
            else
            {
                param.DbType = DbType.Guid;
                param.Value = value;
            }
            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Get parts database discounts based on database id
        /// </summary>
        /// <param name="additionalDatabaseId">identifier for the database for which discounts need to be returned</param>
        /// <param name="dbInfos">all available parts databases</param>
        /// <returns>part database discounts</returns>
        public static DiscountInfoList GetDiscounts(int additionalDatabaseId, IEnumerable<PartsDatabaseInfo> dbInfos)
        {
            foreach (var partsDb in dbInfos)
            {
                if (partsDb.AdditionalDatabaseID == additionalDatabaseId)
                {
                    // The first database with a matching ID wins; null when none matches.
                    return partsDb.Discounts;
                }
            }

            return null;
        }

        /// <summary>
        /// Gets the client information for a given Part's additional DatabaseID
        /// </summary>
        /// <param name="additionalDatabaseId">part"s additional DB Id</param>
        /// <param name="dbInfos">database infos from which we retrieve client information</param>
        /// <returns>a client information based on a list of Dbinfos and a PartAdditionalDatabaseID</returns>
        public static ClientInfo GetClient(int additionalDatabaseId, IEnumerable<PartsDatabaseInfo> dbInfos)
        {
            foreach (var partsDb in dbInfos)
            {
                if (partsDb.AdditionalDatabaseID == additionalDatabaseId)
                {
                    return partsDb.ClientInfo;
                }
            }

            // When no database matches, an empty ClientInfo comes back instead of null.
            return new ClientInfo();
        }
        #endregion
    }
}
