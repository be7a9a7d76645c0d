using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Linq;
using System.IO;
using ZALDETIA.LocalDataAccess;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.ConfiguratorAndEditor;
using System.Drawing;
using FENMERO.ParadigmSqlRetry;
using CentralizedProductFilterRuleSet = TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet;
using WeltaRia.Data.Cache;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Tree Nodes
        /// <summary>
        /// Loads every Tree row, unfiltered, into CachedTreeNode records and caches the list per
        /// locale. Columns that the schema version lacks are left at their defaults.
        /// </summary>
        private static List<CachedTreeNode> LoadTreeTable(DBSchemaVersions schemaVersion, DataProviderType? providerType,
            OnDemandConnection connection, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, bool enableTranslator, Translator translator)
        {
            //Build a cache key liable to vary based on client's desired translation locale
            string cacheKey = String.Join(KeySeparator, "Tree", GetLocaleCacheKey(enableTranslator, translator));

            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () =>
                {
                    // Each include flag has to match both the select list built here and the reads
                    // in the loop below. Reading a column that was not selected makes the reader
                    // throw.
                    bool includeTagColumn = HasTreeTagColumn(connection, schemaVersion, providerType);
                    bool includeTokenColumn = schemaVersion >= DBSchemaVersions.SchemaVersion97;  //TokenNodeID
                    bool includeImageLocation = schemaVersion >= DBSchemaVersions.SchemaVersion110; //ImageLocation
                    bool includeQuestionName = schemaVersion >= DBSchemaVersions.SchemaVersion118; //QuestionName
                    // ShortInfo and LongInfo are selected only on SQL Server from schema 142 on.
                    // Every other optional column is gated by schema version alone.
                    bool includeShortLongInfo = providerType.IsSqlServer() && !(schemaVersion < DBSchemaVersions.SchemaVersion142);
                    bool includeOptionLinks = schemaVersion >= DBSchemaVersions.SchemaVersion155; //OptionLinks
                    var sb = new StringBuilder();
                    sb.Append("select ID, Parent, Name, TreeOrder, Icon");
                    if (includeTagColumn)
                    {
                        sb.Append(", Tag");
                    }
                    if (includeTokenColumn)
                    {
                        sb.Append(", TokenNodeID");
                    }
                    if (includeShortLongInfo)
                    {
                        sb.Append(", ShortInfo, LongInfo");
                    }
                    if (includeImageLocation)
                    {
                        sb.Append(", ImageLocation");
                    }
                    if (includeQuestionName)
                    {
                        sb.Append(", QuestionName");
                    }
                    if (includeOptionLinks)
                    {
                        sb.Append(AddInfoLinksSelect("tree")); //adds the QuestionURL, QuestionTooltip, QuestionIconURL
                        sb.Append(AddInfoLinksSelect("tree", "_Child")); //adds the AnswerURL, AnswerTooltip, AnswerIconURL
                    }
                    // The NOLOCK hint is added or left out according to the provider type.
                    sb.Append(" from Tree").AppendWithNoLock(providerType);

                    List<CachedTreeNode> records = new List<CachedTreeNode>();
                    using (IDbCommand cmd = connection.Connection.CreateCommand())
                    {
                        cmd.CommandText = sb.ToString();
                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var rec = new CachedTreeNode();
                                rec.TreeID = Convert.ToInt32(reader["ID"]);
                                rec.ParentID = Convert.ToInt32(reader["Parent"]);
                                if (rec.TreeID == rec.ParentID)
                                {
                                    //Bad data, skip it.  If we don't remove this record then it becomes the root node at the top of the tree.
                                    continue;
                                }

                                // A single holder is reused for each nullable column. Each column
                                // is checked against DBNull before conversion, so a null leaves
                                // the record's default in place.
                                object col = null;
                                if (includeTagColumn)
                                {
                                    col = reader["Tag"];
                                    if (col != DBNull.Value)
                                    {
                                        rec.Tag = col.ToString();
                                    }
                                }
                                if (includeTokenColumn)
                                {
                                    col = reader["TokenNodeID"];
                                    if (col != DBNull.Value)
                                    {
                                        rec.TokenNodeID = Convert.ToInt32(col);
                                    }
                                }

                                //Need string ID to match against translation records
                                string id = rec.TreeID.ToString();

                                //Need node name to compare against supplied AppConfig.Tree.AlternateRoot
                                //**Note** Unlike other relatively "Raw" values, TreeName, which is the NODE's name
                                //(not its QUESTION) is NOT needed for Configuration.  It is for display purposes only.
                                rec.RawName = reader["Name"].ToString();
                                rec.TranslatedName = Translate(rec.RawName, TranslationTables.Tree, id, "Name", enableTranslator, translator);

                                col = reader["Icon"];
                                if (col != DBNull.Value)
                                {
                                    // Icon is stored as raw image bytes, which ConvertTreeNodes
                                    // later turns into a Bitmap.
                                    rec.Icon = (byte[])col;
                                }
                                col = reader["TreeOrder"];
                                if (col != DBNull.Value)
                                {
                                    rec.TreeOrder = Convert.ToInt32(col);
                                }
                                if (includeShortLongInfo)
                                {
                                    col = reader["ShortInfo"];
                                    if (col != DBNull.Value)
                                    {
                                        rec.ShortInfo = col.ToString();
                                    }

                                    col = reader["LongInfo"];
                                    if (col != DBNull.Value)
                                    {
                                        rec.LongInfo = col.ToString();
                                    }
                                }
                                if (includeImageLocation)
                                {
                                    col = reader["ImageLocation"];
                                    if (col != DBNull.Value)
                                    {
                                        rec.ImageLocation = col.ToString();
                                    }
                                }
                                if (includeQuestionName)
                                {
                                    col = reader["QuestionName"];
                                    if (col != DBNull.Value)
                                    {
                                        rec.QuestionName = col.ToString();
                                        // QuestionName is translated only from schema 122 on.
                                        // Below that the raw column value is kept.
                                        if (schemaVersion >= DBSchemaVersions.SchemaVersion122)
                                        {
                                            rec.QuestionName = Translate(rec.QuestionName, TranslationTables.Tree, id, "QuestionName", enableTranslator, translator);
                                        }
                                    }

                                    // Info links are read only inside the QuestionName block.
                                    // Option links need schema 155, which is above 118, so
                                    // QuestionName is always selected whenever they are.
                                    if (includeOptionLinks)
                                    {
                                        // The question link reads the plain link columns, and the
                                        // answer link reads the "_Child" columns added by the
                                        // second AddInfoLinksSelect above.
                                        AddInfoLinks("Tree", rec.QuestionInfoLink, reader, TranslationTables.Tree, id, enableTranslator, translator);
                                        AddInfoLinks("Tree", rec.AnswerInfoLink, reader, "_Child", TranslationTables.Tree, id, enableTranslator, translator);
                                    }
                                }
                                records.Add(rec);
                            }
                        }
                    }
                    return records;
                }
            );
        }

        /// <summary>
        /// Applies the client's hiding rules to the cached records and returns a new list, leaving
        /// the cached list untouched. Removing a node here does not remove its descendants;
        /// BuildHierarchy drops them once their parent is missing.
        /// </summary>
        private static List<CachedTreeNode> FilterTreeRecords(List<CachedTreeNode> unfiltered, string securityXML, ParadigmPlusAppConfig appConfig,
            int tokenID, LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes, clsProductGroupsHelper productGroupHelper, Hashtable productGroups,
            TormeVex.ClientInfo client, string businessSegmentCode)
        {
            TreeTagList tagsToHide;
            HashSet<int> nodesToHide;
            HashSet<string> namesToHide;
            GetHiddenTreeInformation(securityXML, out tagsToHide, out nodesToHide, out namesToHide);

            bool filterByProductGroupDates = appConfig != null && appConfig.UseProductGroupDates 
                && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DateRange, usedProductGroupObjectFilterTypes);
            // A single key is created once and overwritten with SetData for each node, so no new
            // key is allocated per record. It is null when date filtering is off.
            ProductGroupKey productGroupObjectKey = filterByProductGroupDates ? new ProductGroupKey() : null;

            List<CachedTreeNode> filtered = new List<CachedTreeNode>();

            //Client hides nodes by tag...
            foreach (CachedTreeNode rec in unfiltered)
            {
                //Skip based on Tag
                if (!String.IsNullOrEmpty(rec.Tag) && DataAccessStatic.HideThisTagNode(tagsToHide, rec.Tag)) continue;

                //Skip or trim based parent's ID
                if (nodesToHide.Count > 0 && nodesToHide.Contains(rec.TreeID)) continue;

                //Skip or trim based node's name
                if (namesToHide.Count > 0 && namesToHide.Contains(rec.RawName)) continue;

                //Skip based on tokens, only the specified token may be traversed
                if (tokenID > 0 && appConfig != null && appConfig.UseTokenFiltering && rec.TokenNodeID > 0 && tokenID != rec.TokenNodeID)
                {
                    continue;
                }

                if (filterByProductGroupDates)
                {
                    productGroupObjectKey.SetData(LinkedObjectsForProductGroups.Tree, rec.TreeID);
                    var filterType = productGroupHelper.GetObjectFilterType(productGroups, productGroupObjectKey, client.ClientID,
                        businessSegmentCode, null);
                    // Any filter type other than None drops the node, whatever the kind of
                    // filtering.
                    if (filterType != FilteringTypes.None)
                    {
                        continue;
                    }
                }

                //Passed all the filters, add it to our list of good records
                filtered.Add(rec);
            }

            return filtered;
        }

        /// <summary>
        /// Convert the List of CachedTreeNode to a dictionary of TreeNodeWithParent, keyed on their TreeId values
        /// </summary>
        private static Dictionary<int, TreeNodeWithParent> ConvertTreeNodes(List<CachedTreeNode> records, int brandID)
        {
            // Loop thru our filtered records and convert them to real tree nodes
            var nodeDict = new Dictionary<int, TreeNodeWithParent>();
            // Every node is placed in the dictionary before BuildHierarchy links parents, so
            // children can be linked whatever order the rows arrive in.
            foreach (CachedTreeNode child in records)
            {
                TreeNodeWithParent childNode = new TreeNodeWithParent(child.TreeID, child.ParentID);

                childNode.TreeNode.BrandID = brandID;
                childNode.TreeNode.DisplayName = child.TranslatedName;
                if (child.Icon != null)
                {
                    // GDI+ needs the source stream to stay open for the Bitmap's whole life, which
                    // is why the MemoryStream is not disposed here.
                    childNode.TreeNode.TreeIcon = new Bitmap(new MemoryStream(child.Icon));
                }
                childNode.TreeNode.Order = child.TreeOrder;
                childNode.TreeNode.ShortInfo = child.ShortInfo;
                childNode.TreeNode.LongInfo = child.LongInfo;
                childNode.TreeNode.ImageRelativePath = child.ImageLocation;
                childNode.TreeNode.QuestionName = child.QuestionName;
                childNode.TreeNode.QuestionInfoLink.InfoLinkURL = child.QuestionInfoLink.InfoLinkURL;
                childNode.TreeNode.QuestionInfoLink.InfoLinkToolTipMessage = child.QuestionInfoLink.InfoLinkToolTipMessage;
                childNode.TreeNode.QuestionInfoLink.InfoLinkIconURL = child.QuestionInfoLink.InfoLinkIconURL;
                childNode.TreeNode.AnswerInfoLink.InfoLinkURL = child.AnswerInfoLink.InfoLinkURL;
                childNode.TreeNode.AnswerInfoLink.InfoLinkToolTipMessage = child.AnswerInfoLink.InfoLinkToolTipMessage;
                childNode.TreeNode.AnswerInfoLink.InfoLinkIconURL = child.AnswerInfoLink.InfoLinkIconURL;

                // Dictionary.Add throws on a repeated TreeID, so each tree ID may appear only once
                // in the records.
                nodeDict.Add(child.TreeID, childNode);
            }

            return nodeDict;
        }

        /// <summary>
        /// Links each node to its parent and puts parentless nodes (ParentID 0) at the top level.
        /// Nodes whose parent is not in the dictionary are removed together with their children.
        /// </summary>
        private static void BuildHierarchy(Dictionary<int, TreeNodeWithParent> treeIdToNode, TreeNodeList tree)
        {
            //Iterate over a copy of the values, so we can fix hierarchy but have problems removing things if we need to.
            foreach (var rec in new List<TreeNodeWithParent>(treeIdToNode.Values))
            {
                NormalTreeNode node = rec.TreeNode;
                int parentId = rec.ParentID;

                if (parentId != 0)
                {
                    TreeNodeWithParent parentRec;
                    if (treeIdToNode.TryGetValue(parentId, out parentRec))
                    {
                        //We found the parent, add the child to the parent
                        NormalTreeNode parent = parentRec.TreeNode;
                        node.Parent = parent;
                        if (parent.Children == null) //Don't want to throw a null reference, need to find the source of the bad data.
                        {
                            parent.Children = new ArrayList();
                        }
                        parent.Children.Add(node);
                    }
                    else
                    {
                        // A parent was filtered out or otherwise missing, remove it.
                        RemoveTreeNodeAndChildren(node, treeIdToNode);
                    }
                }
                else
                {
                    // ParentID 0 marks a root, so the node goes straight into the top-level list.
                    tree.Add(node);
                }
            }
        }

        private static void ApplyProductFilters(TreeNodeList treeHierarchy, ref HashSet<int> filteredWindowsetsCache, OnDemandConnection connection,
            DataProviderType? localDataProviderType, ClientInfo client, User.clsUser user, WebConfiguratorContext currentContext, DBSchemaVersions schemaVersion,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings, CentralizedProductFilterRuleSet cpfRuleSets)
        {
            // The set of filtered windowsets is computed only on the first call and handed back
            // through ref, so later calls with the same variable skip the lookup.
            if (filteredWindowsetsCache == null)
            {
                filteredWindowsetsCache = GetFilteredWindowsets(connection, localDataProviderType, client, user, currentContext, schemaVersion, cache, cacheSettings, cpfRuleSets);
            }
            // An empty set means no product filtering, and the tree is left whole.
            if (filteredWindowsetsCache.Count > 0)
            {
                //...and client hides nodes by having no available products.
                HashSet<int> includedTreeIDs = GetIncludedTreeIDs(filteredWindowsetsCache, false, localDataProviderType, connection, true, cache, cacheSettings);
                //...but we still want to keep these Quick Code nodes on the tree even though the client would hide them.
                GetQuickCodeTreeNodes(connection, localDataProviderType, schemaVersion, includedTreeIDs, cache, cacheSettings);
                TrimTree(treeHierarchy, includedTreeIDs);
            }
        }
        #endregion
        #region Misc
        /// <summary>
        /// Returns an empty list for schemas below 98 or an empty client ID. Otherwise it returns
        /// all of the client's TreeToClient rows, cached per client.
        /// </summary>
        internal static IReadOnlyList<AlternateDescriptions> GetAltDescriptions(Guid clientID, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            //First checks
            if (schemaVersion < DBSchemaVersions.SchemaVersion98 || clientID == Guid.Empty)//Alt descriptions were added with version 98
            {
                return new List<AlternateDescriptions>();
            }

            string cacheKey = String.Join(KeySeparator, "TreeToClient", clientID);

            //Retrieve from DB or cache
            List<AlternateDescriptions> recs = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () =>
                {

                    List<AlternateDescriptions> records = new List<AlternateDescriptions>();
                    using (var cmd = connection.Connection.CreateCommand())
                    {
                        var sb = new StringBuilder();
                        sb.Append("Select WindowSetID, AlternateWSName, TreeID, AlternateNodeName from TreeToClient").AppendWithNoLock(providerType).Append(" where ClientID = @ClientID");
                        cmd.CommandText = sb.ToString();

                        DBFactory.AddParameterGuid(cmd, "@ClientID", clientID, providerType);

                        using (IDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var rec = new AlternateDescriptions();
                                // A row can carry a windowset alias (columns 0 and 1), a node
                                // alias (columns 2 and 3), or both. A null ID leaves that pair at
                                // its defaults.
                                if (!reader.IsDBNull(0))
                                {
                                    rec.WindowSetID = Convert.ToInt32(reader[0]);
                                    rec.AlternateWSName = reader[1].ToString();
                                }
                                if (!reader.IsDBNull(2))
                                {
                                    rec.TreeID = Convert.ToInt32(reader[2]);
                                    rec.AlternateNodeName = reader[3].ToString();
                                }
                                records.Add(rec);
                            }
                        }
                    }
                    return records;
                });

            return recs;
        }

        internal static string GetWindowSetAltDescription(Guid clientID, int wsid, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // The first alias whose WindowSetID matches is used. The result is null when there is
            // no match.
            return GetAltDescriptions(clientID, connection, schemaVersion, providerType, cache, cacheSettings).
                FirstOrDefault(x => 
                    x.WindowSetID == wsid)
                ?.AlternateWSName ?? null;
        }

        internal static int GetTokenNodeID(string tokenNodeName, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // A return of 0 means no token node, which matches FilterTreeRecords treating tokenID
            // 0 as no token filtering.
            if (String.IsNullOrEmpty(tokenNodeName) || schemaVersion < DBSchemaVersions.SchemaVersion97) //Token nodes added with version 97
            {
                return 0;
            }

            string cacheKey = String.Join(KeySeparator, "TokenNodeID", tokenNodeName);

            //Retrieve from DB or cache
            int tokenNodeID = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () =>
                {
                    var sb = new StringBuilder();
                    sb.Append("select ID from TokenNodes").AppendWithNoLock(providerType).Append(" WHERE Name = @Name");
                    using (IDbCommand cmd = connection.Connection.CreateCommand())
                    {
                        cmd.CommandText = sb.ToString();
                        // The name is passed as a Unicode parameter of length 50.
                        DBFactory.AddParameterUnicodeString(cmd, "@Name", tokenNodeName, 50, false);

                        var obj = cmd.ExecuteScalar();
                        // A name with no match yields 0, and that 0 is cached under the name like
                        // any other result.
                        return obj == null || obj == DBNull.Value
                            ? 0
                            : Convert.ToInt32(obj);
                    }
                });
            return tokenNodeID;
        }

        internal static string GetTokenNodeName(int tokenNodeID, OnDemandConnection connection,
            DBSchemaVersions schemaVersion, DataProviderType? providerType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // An ID of zero or less, or a schema below 97, returns an empty string without
            // querying.
            if (tokenNodeID <= 0 || schemaVersion < DBSchemaVersions.SchemaVersion97) //Token nodes added with version 97
            {
                return String.Empty;
            }

            string cacheKey = String.Join(KeySeparator, "TokenNodeName", tokenNodeID);

            //Retrieve from DB or cache
            string tokenNodeName = RunCachedLookup<string>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () =>
                {
                    var sb = new StringBuilder();
                    sb.Append("select Name from TokenNodes").AppendWithNoLock(providerType).Append(" WHERE ID = @ID");
                    using (IDbCommand cmd = connection.Connection.CreateCommand())
                    {
                        cmd.CommandText = sb.ToString();
                        DBFactory.AddParameterInt32(cmd, "@ID", tokenNodeID);

                        var obj = cmd.ExecuteScalar();
                        // No matching row returns an empty string, and that result is cached too.
                        return obj == null || obj == DBNull.Value
                            ? String.Empty
                            : obj.ToString();
                    }
                });
            return tokenNodeName;
        }


        /// <summary>
        /// Retrieves the marketing text to display for the selected product tree node
        /// </summary>
        /// <param name="nodeID">The TreeNodeID for the selected node</param>
        /// <param name="nodeType">
        ///		Whether the node is TreeNodeType.Question or TreeNodeType.Answer
        ///		NOTE: NodeType indicates expand/collapse state, NOT whether it is an answer. Many answers are considered Questions
        /// </param>
        /// <returns>A string containing the marketing text to display</returns>
        public static List<string> LoadMarketingTextForTreeNode(int nodeID, InTreeTypes nodeType,
            OnDemandConnection connection, DBSchemaVersions schemaVersion, bool enableMarketingText, bool enableTranslator, Translator translator, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Marketing text needs schema 114 and the feature flag. Both are evaluated here
            // because & does not short-circuit.
            if (schemaVersion >= DBSchemaVersions.SchemaVersion114 & enableMarketingText)
            {
                //Build a cache key liable to vary based on client's desired translation locale
                string cacheKey = String.Join(KeySeparator, "ProductTreeMarketingText", nodeID, (int)nodeType, GetLocaleCacheKey(enableTranslator, translator));

                //Fetch from cache if available.  If not retrieve from DB and cache away, returning
                var marketingText = RunCachedLookup<string[]>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                            () =>
                            {
                                var results = new List<string>();

                                string SQL = "SELECT ID, Text FROM ProductTreeMarketingText WHERE TreeNodeID = @TreeNodeID AND TreeNodeType = @TreeNodeType ORDER BY DisplayOrder";

                                using (var cmd = connection.Connection.CreateCommand())
                                {
                                    cmd.CommandText = SQL;
                                    DBFactory.AddParameterInt32(cmd, "@TreeNodeID", nodeID);
                                    DBFactory.AddParameterInt32(cmd, "@TreeNodeType", (int)nodeType);

                                    using (var reader = cmd.ExecuteReader())
                                    {
                                        while (reader.Read())
                                        {
                                            // The row ID is the key into the translation table,
                                            // and the results keep the DisplayOrder sort.
                                            results.Add(Translate(reader["Text"].ToString(),
                                                TranslationTables.ProductTreeMarketingText,
                                                reader["ID"].ToString(),
                                                "Text",
                                                enableTranslator, translator));
                                        }
                                    }
                                }
                                return results.ToArray(); //FENMEROObjectCache does not contain any special purpose provider for caching List<string>, but does understand string[]
                            });

                //Return as a strongly typed List<string>, for convenience of clients
                return new List<string>(marketingText);
            }
            else //Marketing text not available, so pass back an empty list.
            {
                return new List<string>();
            }
        }

        internal static void GetQuickCodeTreeNodes(OnDemandConnection connection,
            DataProviderType? localDataProviderType, DBSchemaVersions schemaVersion, HashSet<int> includedTreeIDs, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Quick-code nodes need schema 110. Below that, includedTreeIDs is left as it is.
            if (schemaVersion < DBSchemaVersions.SchemaVersion110)
            {
                return;
            }

            // This key is the same for every client and locale, so all callers share one list.
            string cacheKey = "QuickCodeTreeIDs";

            //Might create a new method to refresh this cache.  Until then,
            //if we have a hit on cache, assume the local config is allowed to use the cache.
            var quickCodeTreeIDs = RunCachedLookup<List<int>>(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                            () =>
                            {
                                // This selects nodes that carry a token or have no parent.
                                const string selectCommand = "SELECT [ID] FROM [Tree] WHERE ([TokenNodeID] IS NOT NULL) OR (Parent IS NULL)";
                                //NOTE: This is a recursive call... :|
                                //It will recursively call GetQuickCodeTreeNodes if this connection is for remote mode
                                connection.RuntimeProperties.IncrementActiveConnectionCount();

                                DataTable quickCodeDataTable = new DataTable();
                                using (IDbCommand cmd = connection.Connection.CreateCommand())
                                {
                                    cmd.CommandText = selectCommand;

                                    using (IDataReader reader = cmd.ExecuteReader())
                                    {
                                        quickCodeDataTable.Load(reader);
                                    }
                                }
                                return quickCodeDataTable.AsEnumerable().Select(r => r.Field<int>("ID")).ToList();
                            });
            // The IDs are added to the caller's set, which this method changes in place.
            foreach (var quickCodeTreeID in quickCodeTreeIDs)
            {
                includedTreeIDs.Add(quickCodeTreeID);
            }
        }

        /// <summary>
        /// This method accepts a set of windowset relationships and filters out any that are associated withultimate element part group rules which have determined them to not
        /// be included.  It consolidates a guid-based series relationship to a single windowset using the integer series id, then uses that windowset id to as the return key to the
        /// filter type associated with it.
        /// </summary>
        /// <param name="connection">The connection to use to query the database for windowset information.</param>
        /// <param name="localDataProviderType">DataProviderType of DBMS.  Ex: for DBMSs that use NOLOCK</param>
        /// <param name="cpfRuleSets">The pertinent filter rules for PartGroup (Ultimate Element) CPF Rules.</param>
        /// <returns>A key/value pair hashtable of each windowset matching the search criteria and its CPF rule filter type.</returns>
        internal static Dictionary<int, TormeVex.ProductGroups.FilteringTypes> FilterOutSeriesWindowSeriesByCPFR(FENMERO.ParadigmSqlRetry.OnDemandConnection connection, Nullable<TormeVex.DataProviderType> localDataProviderType, TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet cpfRuleSets)
        {
            // Builds a map from WindowSetID to the CPF filter type (Hide or Show_Hide) for
            // windowsets that the series or series-windowset rules hide. It returns an empty map
            // when no rules apply.
            List<WindowSetSeries> WindowSeriesList = new List<WindowSetSeries>();
            Dictionary<int, FilteringTypes> RtnRuleList = new Dictionary<int, FilteringTypes>();
            ProductGroupKey SeriesProductGroupObjectKey = new ProductGroupKey();
            FilteringTypes ObjectFilterType = FilteringTypes.None;

            bool filterBySeries = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesStock, cpfRuleSets.UsedFilterTypes);
            bool filterBySeriesWindowSeries = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesWindowSeries, cpfRuleSets.UsedFilterTypes);

            if (filterBySeries || filterBySeriesWindowSeries)
            {
                // The rules hash is built only if empty, so it is built once per rule set.
                if (cpfRuleSets.FilterRulesHash.Count == 0)
                {
                    cpfRuleSets.BuildFilterRulesHashTable();
                }

                // The NOLOCK hint is added only when no provider type is given.
                string hintText = !localDataProviderType.HasValue ? " with (NOLOCK)" : string.Empty;
                //Get the list of involved series and windowsetids
                using (IDbCommand cmd = connection.Connection.CreateCommand())
                {
                    cmd.CommandText = "Select WS.WindowSetID, WS.SeriesID FROM WindowSets WS " + hintText;
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WindowSeriesList.Add(new WindowSetSeries()
                            {
                                SeriesID = int.Parse(reader["SeriesID"].ToString()),
                                WindowSetID = int.Parse(reader["WindowSetID"].ToString())
                            });
                        }
                    }
                }

                //Apply the filter set check
                if (filterBySeries)
                {
                    //Loop through each windowset series, we need to grab a unique set to first filter it out since multiple collections will reference the same series id
                    foreach (var oSeriesNode in WindowSeriesList.Distinct(new WindowSetSeriesComparer()).Select(windowSetSeries => new { seriesID = windowSetSeries.SeriesID }))
                    {
                        SeriesProductGroupObjectKey.SetData(LinkedObjectsForProductGroups.SeriesStock, null, null, oSeriesNode.seriesID, null);
                        ObjectFilterType = cpfRuleSets.DetermineObjectRuleFilterType(SeriesProductGroupObjectKey);
                        if (ObjectFilterType == FilteringTypes.Show_Hide || ObjectFilterType == FilteringTypes.Hide)
                        {
                            //Now we grab the individual windowsetids from the WindowSeriesList, this is where they combine (1 windowset with 1 or more collection relationships)
                            IEnumerable<int> windowSetIDs = WindowSeriesList.Where(oItem => oItem.SeriesID == oSeriesNode.seriesID).Select(oItem => oItem.WindowSetID);

                            foreach (var windowSetID in windowSetIDs)
                            {
                                //If there are multiple collections to the same windowset, we only want one entry so we can remove that one window set later on since all other collections that reference the set need to be removed.
                                RtnRuleList.Add(windowSetID, ObjectFilterType);
                            }
                        }
                    }
                }

                if (filterBySeriesWindowSeries)
                {
                    //Now go through WindowSetSeries to determine via the CPF Rule Set
                    foreach (var ws in WindowSeriesList)
                    {
                        SeriesProductGroupObjectKey.SetData(LinkedObjectsForProductGroups.SeriesWindowSeries, null, null, ws.SeriesID, ws.WindowSetID);
                        ObjectFilterType = cpfRuleSets.DetermineObjectRuleFilterType(SeriesProductGroupObjectKey);
                        if (ObjectFilterType == FilteringTypes.Show_Hide || ObjectFilterType == FilteringTypes.Hide)
                        {
                            // A windowset already marked by its series keeps that filter type. The
                            // series-windowset rule only adds windowsets that are not yet present.
                            if (!RtnRuleList.ContainsKey(ws.WindowSetID))
                            {
                                //Determine the existance of this windowset, if it's already been deemed to be removed via the collection check, this does nothing. Otherwise, it is an addition.
                                RtnRuleList.Add(ws.WindowSetID, ObjectFilterType);
                            }
                        }
                    }
                }
            }
            return RtnRuleList;
        }

        /// <summary>
        /// Returns the windowset's icon bytes, or null when there is no row or the icon is null,
        /// because "as byte[]" turns DBNull into null.
        /// </summary>
        internal static byte[] GetWindowSetImage(IDbConnection Connection, int WSID, bool RemoteMode)
        {
            using (IDbCommand cmd = Connection.CreateCommand())
            {
                // Build in NOLOCK if Remote.
                string selectCommand = "SELECT Icon FROM WindowSets ";
                // NOLOCK is added only in remote mode.
                if (RemoteMode)
                {
                    selectCommand += "WITH (NOLOCK) ";
                }
                // Finish the query.
                selectCommand += "WHERE WindowSetID = @WindowSetID";
                cmd.CommandText = selectCommand;

                IDbDataParameter p = cmd.CreateParameter();
                p.ParameterName = "@WindowSetID";
                p.Value = WSID;
                cmd.Parameters.Add(p);

                return cmd.ExecuteScalar() as byte[];
            }
        }

        /// <summary>
        /// Loads retail product categories as ProductCategory nodes for the current brand. Below
        /// schema 155 the list is empty.
        /// </summary>
        internal static TreeNodeList GetProductCategoryNodes(IDbConnection connection, bool remoteMode, DBSchemaVersions schemaVersion, bool enableTranslator, Translator translator, string configuratorImagesPath, int currentBrandID)
        {
            TreeNodeList nodeCategoryList = new TreeNodeList();
            if (schemaVersion >= DBSchemaVersions.SchemaVersion155)
            {
                string commandText = @"SELECT CategoryID, DisplayName, ImageLocation FROM RetailProductCategories ";
                if (remoteMode)
                {
                    commandText += "WITH (NOLOCK) ";
                }
                commandText += "order by ";
                if (schemaVersion >= DBSchemaVersions.SchemaVersion143)
                {
                    commandText += " -DisplayOrder DESC,";
                }
                commandText += " DisplayName ASC";

                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = commandText;
                    cmd.CommandType = CommandType.Text;
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        object tmpObj;
                        while (reader.Read())
                        {
                            NormalTreeNode oCategory = new NormalTreeNode(); 

                            oCategory.ID = Convert.ToInt32(reader["CategoryID"]);

                            tmpObj = reader["DisplayName"];
                            // Match against translated choices
                            if (tmpObj != System.DBNull.Value)
                            {
                                // The category ID is the translation key for both the display name
                                // and the image path.
                                oCategory.DisplayName = Translate(reader["DisplayName"].ToString(), 
                                    TranslationTables.RetailProductCategories, 
                                    oCategory.ID.ToString(),
                                    "DisplayName", enableTranslator, translator);
                            }

                            tmpObj = reader["ImageLocation"];
                            // Grab the image location
                            if (tmpObj != System.DBNull.Value)
                            {
                                // Match against translated images
                                oCategory.ImageRelativePath = Translate(reader["ImageLocation"].ToString(), 
                                    TranslationTables.RetailProductCategories, 
                                    oCategory.ID.ToString(),
                                    "ImageLocation", enableTranslator, translator);

                                // Make sure the image exists. If not then pull from the english content.
                                if (!File.Exists(Path.Combine(configuratorImagesPath, oCategory.ImageRelativePath)))
                                {
                                    // If the translated image file is not found under the images
                                    // path, the untranslated path from the database is used
                                    // instead.
                                    oCategory.ImageRelativePath = tmpObj.ToString();
                                }
                            }

                            oCategory.NodeType = TreeNodeType.ProductCategory;
                            oCategory.BrandID = currentBrandID;

                            // Append to the node list.
                            nodeCategoryList.Add(oCategory);
                        }//end while(reader.Read()))
                    }
                }
            }

            return nodeCategoryList;
        }
        #endregion
    }
}
