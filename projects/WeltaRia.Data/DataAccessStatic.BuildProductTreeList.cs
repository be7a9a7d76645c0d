/*
 * Builds the product tree that callers display, starting from the Tree table and ending with a
 * sorted hierarchy of nodes. Rows are read once per locale and cached. They are then filtered by
 * security tags, hidden IDs and names, token and product-group dates. The survivors are linked
 * into parent/child nodes, trimmed against the centrally filtered window sets, renamed with
 * client-specific alternate names, sorted, and optionally filled with window sets or pruned. The
 * other lookups here (alternate descriptions, token nodes, marketing text, quick-code tree IDs)
 * each query one table and store the result through RunCachedLookup under the ProductTree cache
 * type.
 */
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ConfiguratorAndEditor;
using TormeVex.ProductGroups;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;
using ZALDETIA.User;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using CommonLibrary = TormeVex;
using IDbCommand = System.Data.IDbCommand;
using IDataReader = System.Data.IDataReader;
using IDataRecord = System.Data.IDataRecord;
using CommandType = System.Data.CommandType;
using DbType = System.Data.DbType;
using User = ZALDETIA.User;
using ParadigmPlus = WeltaRia;

namespace WeltaRia.Data {
    internal partial class DataAccessStatic {
        /// <summary>
        /// Runs the tree pipeline in a fixed order: load, filter records, convert, link, trim by
        /// product filters, rename, sort, then add window sets. Each stage after loading returns
        /// the still-empty list as soon as nothing is left, so a caller gets an empty TreeNodeList
        /// rather than null whenever the data or filters leave no nodes. filteredWindowsetsCache is
        /// passed by ref. The set computed by ApplyProductFilters on the first call is handed back
        /// to the caller and reused by AddWindowSets later in the same call.
        /// </summary>
        internal static TreeNodeList BuildProductTreeList(
            bool loadWindowsetsIntoTree,
            Int32 tokenID,
            bool pruneTreeNodesWithoutWindowsets,
            string securityXML,
            OnDemandConnection connection,
            CommonLibrary.DataProviderType? localDataProviderType,
            ParadigmPlus.DBSchemaVersions schemaVersion,
            ParadigmPlusAppConfig appConfig,
            LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
            clsProductGroupsHelper productGroupHelper,
            Hashtable productGroups,
            ClientInfo client,
            User.clsUser user,
            WebConfiguratorContext currentContext,
            string businessSegmentCode,
            Int32 brandID,
            bool enableTranslator,
            Translator translator,
            HashSet<int> restrictToWindowSetIDs,
            ref HashSet<Int32> filteredWindowsetsCache,
            CentralizedProductFilterRuleSet cpfRuleSets,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            // The list holds only root nodes (ParentID 0). Deeper nodes hang off their parents'
            // Children after BuildHierarchy.
            var tree = new TreeNodeList();

            // A default ClientInfo stands in for a missing client, so the later reads of
            // client.ClientID in FilterTreeRecords and GetAltDescriptions do not need null checks.
            if (client == null) {
                client = new ClientInfo();
            }

            // Returns the raw Tree rows from the cache or the database. These rows are shared
            // cache contents and are only read here; filtering builds a new list.
            var treeNodes = LoadTreeTable(
                schemaVersion,
                localDataProviderType,
                connection,
                cache,
                cacheSettings,
                enableTranslator,
                translator);

            if (treeNodes.Count == 0) {
                return tree;
            }

            // Filtering works on flat records before any node objects or bitmaps are created. Rows
            // that are hidden never cost an icon decode.
            treeNodes = FilterTreeRecords(
                treeNodes,
                securityXML,
                appConfig,
                tokenID,
                usedProductGroupObjectFilterTypes,
                productGroupHelper,
                productGroups,
                client,
                businessSegmentCode);

            if (treeNodes.Count == 0) {
                return tree;
            }

            // The dictionary is keyed by TreeID. It covers every record that passed
            // FilterTreeRecords, so the alternate-name step below can reach nodes at any depth
            // without walking the tree.
            Dictionary<int, TreeNodeWithParent> allNodes = ConvertTreeNodes(
                treeNodes,
                brandID);

            // Links children to parents and places parentless (ParentID 0) nodes in tree. A node
            // whose parent was filtered out is removed together with its children instead of
            // becoming a root.
            BuildHierarchy(allNodes, tree);

            if (tree.Count == 0) {
                return tree;
            }

            // May fill filteredWindowsetsCache and trims the hierarchy to tree IDs tied to the
            // allowed window sets. If the filtered set is empty, the tree is left as it is.
            ApplyProductFilters(
                tree,
                ref filteredWindowsetsCache,
                connection,
                localDataProviderType,
                client,
                user,
                currentContext,
                schemaVersion,
                cache,
                cacheSettings,
                cpfRuleSets);

            if (tree.Count == 0) {
                return tree;
            }

            // Alternate names are per client. GetAltDescriptions returns an empty list for an
            // empty ClientID or a schema before V5_2, so the loop below is skipped in those cases.
            IReadOnlyList<AlternateDescriptions> altDesc = GetAltDescriptions(
                client.ClientID,
                connection,
                schemaVersion,
                localDataProviderType,
                cache,
                cacheSettings);

            if (altDesc.Count > 0) {
                foreach (var desc in altDesc) {
                    TreeNodeWithParent tnp;
                    // Only rows that carry a TreeID rename a node, and only when that ID survived
                    // filtering into allNodes. Rows that only hold a window-set alternate name are
                    // ignored here.
                    if (desc.TreeID != null && allNodes.TryGetValue(desc.TreeID.Value, out tnp)) {
                        tnp.TreeNode.DisplayName = desc.AlternateNodeName;
                    }
                }
            }

            // Sorting happens after renaming. If the comparer looks at DisplayName, it sees the
            // client-specific name.
            var comparer = new TreeNodeComparer();

            // Sort our generated tree according to the order defined in the database
            tree.Sort(comparer);
            // Top-level nodes were sorted by the call above. Each root's descendants are then
            // sorted through SortTreeChildren. The cast assumes every root built by BuildHierarchy
            // is a NormalTreeNode.
            foreach (TreeNode child in tree) {
                SortTreeChildren((NormalTreeNode)child, comparer);
            }

            // Add window sets to the tree for each node

            if (loadWindowsetsIntoTree) {
                // Each root is passed with the same filter inputs used for the tree itself,
                // including the shared filteredWindowsetsCache, so window sets are checked against
                // the same rule set that trimmed the nodes.
                foreach (TreeNode child in tree) {
                    AddWindowSets(
                        (NormalTreeNode)child,
                        restrictToWindowSetIDs,
                        appConfig,
                        usedProductGroupObjectFilterTypes,
                        brandID,
                        productGroupHelper,
                        productGroups,
                        client,
                        user,
                        currentContext,
                        businessSegmentCode,
                        securityXML,
                        localDataProviderType,
                        connection,
                        enableTranslator,
                        translator,
                        schemaVersion,
                        ref filteredWindowsetsCache,
                        cpfRuleSets,
                        cache,
                        cacheSettings);
                }
                // Prune any trees that have nothing in them
                if (pruneTreeNodesWithoutWindowsets) {
                    // Pruning runs after every root has received its window sets. Otherwise every
                    // node would look empty and be removed.
                    TrimTreeNodesWithoutWindowSetNodes(tree);
                }
            } else if (pruneTreeNodesWithoutWindowsets) {
                // Get back a list of all tree IDs that we should actually include
                HashSet<int> includedTreeIDs = GetIncludedTreeIDs(
                    restrictToWindowSetIDs,
                    restrictToWindowSetIDs == null,
                    localDataProviderType,
                    connection,
                    false,
                    cache,
                    cacheSettings);

                // Get rid of everything else
                TrimTree(tree, includedTreeIDs);
            }

            // On every path, the returned list is the same instance created at the start of the
            // method, possibly trimmed.
            return tree;
        }

        /// <summary>
        /// Reports whether the Tree table has a Tag column. For schemas from V4_0 on, the answer is
        /// always true without a query. For older schemas, the column is probed by running a
        /// one-row select.
        /// </summary>
        private static bool HasTreeTagColumn(
            OnDemandConnection connection,
            DBSchemaVersions schemaVersion,
            CommonLibrary.DataProviderType? localDataProviderType) {
            // Starts true so that newer schemas skip the probe entirely.
            var hasTreeTagColumn = true;
            if (schemaVersion < DBSchemaVersions.V4_0) {
                // new schema versions have this column so we can skip explicit column check
                using (IDbCommand dbCommand = connection.Connection.CreateCommand()) {
                    dbCommand.CommandType = CommandType.Text;
                    var isSqlLite = localDataProviderType.HasValue &&
                        localDataProviderType.Value == CommonLibrary.DataProviderType.SQLite;
                    // The probe syntax differs by provider. SQLite gets "SELECT Tag FROM Tree
                    // LIMIT 1", and any other provider, including an unspecified one, gets "SELECT
                    // TOP 1 Tag FROM Tree".
                    string sql = "SELECT ";
                    if (!isSqlLite) {
                        sql += "TOP 1 ";
                    }
                    sql += "Tag FROM Tree";
                    if (isSqlLite) {
                        sql += " LIMIT 1";
                    }
                    dbCommand.CommandText = sql;
                    // Any exception from the probe is taken to mean the column does not exist. The
                    // result of ExecuteScalar is discarded, so an empty table still counts as
                    // having the column.
                    try {
                        dbCommand.ExecuteScalar();
                    } catch {
                        hasTreeTagColumn = false;
                    }
                }
            }
            return hasTreeTagColumn;
        }

        /// <summary>
        /// Reads every Tree row into CachedTreeNode records, with translated names, and caches the
        /// list per locale. The column list grows with the schema version and provider, and each
        /// column is read only when the matching flag added it to the select.
        /// </summary>
        private static List<CachedTreeNode> LoadTreeTable(
            DBSchemaVersions schemaVersion,
            CommonLibrary.DataProviderType? providerType,
            OnDemandConnection connection,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings,
            bool enableTranslator,
            Translator translator) {
            // The key combines "Tree" with the locale key, so each language keeps its own
            // translated copy of the rows.
            string cacheKey = string.Join(KeySeparator, "Tree", GetLocaleCacheKey(enableTranslator, translator));
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () => {
                    // The column probe runs inside the loader, so it only costs a query on a cache
                    // miss.
                    var hasTreeTagColumn = HasTreeTagColumn(connection, schemaVersion, providerType);

                    // These flags must match between the select built below and the reads in the
                    // reader loop. A column read without being selected would fail at rdr["..."].
                    bool hasTokenNodeIDCol = schemaVersion >= DBSchemaVersions.V4_0;
                    var hasImageLocationCol = schemaVersion >= DBSchemaVersions.V3_5;
                    bool hasQuestionNameCol = schemaVersion >= DBSchemaVersions.V4_7;
                    // ShortInfo and LongInfo are selected only for SQL Server from V2_3, so other
                    // providers leave both fields unset even on new schemas.
                    bool supportsTreeShortLongInfo = DataAccessExtensions.IsSqlServer(providerType) && schemaVersion >= DBSchemaVersions.V2_3;
                    bool supportsStructuredInfoLinks = schemaVersion >= DBSchemaVersions.V6_6;

                    var sbSQL = new StringBuilder();
                    sbSQL.Append("select ID, Parent, Name, TreeOrder, Icon");
                    if (hasTreeTagColumn) {
                        sbSQL.Append(", Tag");
                    }

                    if (hasTokenNodeIDCol) {
                        sbSQL.Append(", TokenNodeID");
                    }


                    if (supportsTreeShortLongInfo) {
                        sbSQL.Append(", ShortInfo, LongInfo");
                    }

                    if (hasImageLocationCol) {
                        sbSQL.Append(", ImageLocation");
                    }

                    if (hasQuestionNameCol) {
                        sbSQL.Append(", QuestionName");
                    }

                    // From V6_6, two sets of info-link columns are added, the plain set and the
                    // "_Child" set. The reader loop feeds them into QuestionInfoLink and
                    // AnswerInfoLink in that order.
                    if (supportsStructuredInfoLinks) {
                        sbSQL.Append(AddInfoLinksSelect(Prefix: "tree"));
                        sbSQL.Append(AddInfoLinksSelect(Prefix: "tree", sSuffix: "_Child"));
                    }

                    // AppendWithNoLock receives the provider type, so any lock hint is chosen per
                    // provider.
                    sbSQL.Append(" from Tree").AppendWithNoLock(providerType);

                    // Records are collected in reader order. Sibling order comes later from
                    // TreeOrder via the sorting in BuildProductTreeList.
                    var ret = new List<CachedTreeNode>();

                    using (var cmd = connection.Connection.CreateCommand()) {
                        cmd.CommandText = sbSQL.ToString();
                        using (var rdr = cmd.ExecuteReader()) {
                            while (rdr.Read()) {
                                var cachedData = new CachedTreeNode();

                                cachedData.TreeID = Convert.ToInt32(rdr["ID"]);
                                cachedData.ParentID = Convert.ToInt32(rdr["Parent"]);

                                // A row that names itself as parent is dropped. Otherwise
                                // BuildHierarchy would add the node to its own Children and tree
                                // walks would never end.
                                if (cachedData.TreeID == cachedData.ParentID) continue;

                                if (hasTreeTagColumn) {
                                    var tag = rdr["Tag"];
                                    if (tag != DBNull.Value) {
                                        cachedData.Tag = tag.ToString();
                                    }
                                }

                                if (hasTokenNodeIDCol) {
                                    var tokenNodeId = rdr["TokenNodeID"];
                                    if (tokenNodeId != DBNull.Value) {
                                        cachedData.TokenNodeID = Convert.ToInt32(tokenNodeId);
                                    }
                                }

                                // The record key is the tree ID as text. Translate uses it with
                                // the table and column name to find the translation for this exact
                                // row and field.
                                var recordKey = cachedData.TreeID.ToString();

                                // RawName is kept next to TranslatedName because FilterTreeRecords
                                // matches hidden names against the untranslated text, while the
                                // display uses the translated one.
                                cachedData.RawName = rdr["Name"].ToString();
                                cachedData.TranslatedName = Translate(
                                    cachedData.RawName,
                                    WeltaRia.TranslationTables.ProductTreeNodes,
                                    recordKey, "Name", enableTranslator, translator);

                                // The icon is stored as raw bytes and only turned into a Bitmap in
                                // ConvertTreeNodes, once per filtered record.
                                var icon = rdr["Icon"];
                                if (icon != DBNull.Value) {
                                    cachedData.Icon = (byte[])icon;
                                }

                                var order = rdr["TreeOrder"];
                                if (order != DBNull.Value) {
                                    cachedData.TreeOrder = Convert.ToInt32(order);
                                }

                                if (supportsTreeShortLongInfo) {
                                    var shortInfo = rdr["ShortInfo"];
                                    if (shortInfo != DBNull.Value) {
                                        cachedData.ShortInfo = shortInfo.ToString();
                                    }

                                    var longInfo = rdr["LongInfo"];
                                    if (longInfo != DBNull.Value) {
                                        cachedData.LongInfo = longInfo.ToString();
                                    }
                                }

                                if (hasImageLocationCol) {
                                    var imageLocation = rdr["ImageLocation"];
                                    if (imageLocation != DBNull.Value) {
                                        cachedData.ImageLocation = imageLocation.ToString();
                                    }
                                }

                                if (hasQuestionNameCol) {
                                    var questionName = rdr["QuestionName"];

                                    if (questionName != DBNull.Value) {
                                        cachedData.QuestionName = questionName.ToString();

                                        // QuestionName exists from V4_7 but is only translated
                                        // from V4_9. Between those versions the raw text is kept.
                                        if (schemaVersion >= DBSchemaVersions.V4_9) {
                                            cachedData.QuestionName = Translate(
                                                cachedData.QuestionName,
                                                WeltaRia.TranslationTables.ProductTreeNodes,
                                                recordKey,
                                                "QuestionName",
                                                enableTranslator,
                                                translator);
                                        }
                                    }

                                    // Info links are read only inside the QuestionName branch. A
                                    // V6_6 schema therefore needs both flags true, which the
                                    // version checks ensure, since V6_6 is above V4_7.
                                    if (supportsStructuredInfoLinks) {
                                        AddInfoLinks("Tree", cachedData.QuestionInfoLink, rdr, WeltaRia.TranslationTables.ProductTreeNodes, recordKey, enableTranslator, translator);
                                        AddInfoLinks("Tree", cachedData.AnswerInfoLink, rdr, "_Child", WeltaRia.TranslationTables.ProductTreeNodes, recordKey, enableTranslator, translator);
                                    }
                                }

                                // Every row is added, even if most optional fields stayed null
                                // because of the schema version.
                                ret.Add(cachedData);
                            }
                        }
                    }
                    return ret;

                }
            );
        }

        /// <summary>
        /// Returns a new list holding only the records the current user may see. A record is
        /// dropped at the first rule it fails: hidden tag, hidden ID, hidden raw name, token
        /// mismatch, then product-group dates. For tokens, with token filtering on and tokenID 5, a
        /// record with TokenNodeID 3 is dropped, while TokenNodeID 0 or tokenID 0 keeps it.
        /// </summary>
        private static List<CachedTreeNode> FilterTreeRecords(
            List<CachedTreeNode> unfiltered,
            string securityXML,
            ParadigmPlusAppConfig appConfig,
            Int32 tokenID,
            LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
            clsProductGroupsHelper productGroupHelper,
            Hashtable productGroups,
            ClientInfo client,
            string businessSegmentCode) {

            // The hidden tags, IDs and names all come from securityXML.
            GetHiddenTreeInformation(
                securityXML, out TreeTagList tagsToHide, out HashSet<Int32> treeNodesToHide, out HashSet<string> treeNodeNamesToHide);

            // Date filtering applies only when the app config enables product-group dates and the
            // tree-hidden-by-dates filter type is among the used filter types. A null appConfig
            // turns it off.
            var applyProductGroupDates = appConfig != null && appConfig.UseProductGroupDates &&
                LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.TreeHiddenByDatesInProductGroup,
                    usedProductGroupObjectFilterTypes);
            // One key object is reused for every record, with its data reset by SetData in each
            // pass, instead of allocating a key per row.
            var key = applyProductGroupDates ? new ProductGroupKey() : null;

            var retVal = new List<CachedTreeNode>();

            foreach (var rec in unfiltered) {
                // Remove sections of the tree that have a hidden tag
                if (!string.IsNullOrEmpty(rec.Tag) && HideThisTagNode(tagsToHide, rec.Tag)) {
                    continue;
                }

                // Ignore hidden nodes
                if (treeNodesToHide.Count > 0 && treeNodesToHide.Contains(rec.TreeID)) continue;
                // Names are compared by RawName, so a hidden-name entry must match the
                // untranslated database text.
                if (treeNodeNamesToHide.Count > 0 && treeNodeNamesToHide.Contains(rec.RawName)) continue;

                // Evaluate token filtering
                if (tokenID > 0 && appConfig != null && appConfig.UseTokenFiltering && rec.TokenNodeID > 0 && tokenID != rec.TokenNodeID) continue;

                // Evaluate product group filtering
                if (applyProductGroupDates) {
                    // The key identifies this tree ID as a TreeInProductGroup object before asking
                    // the helper for its filter type.
                    key.SetData(LinkedObjectsForProductGroups.TreeInProductGroup, rec.TreeID);

                    var filterType = productGroupHelper.GetObjectFilterType(productGroups, key, client.ClientID, businessSegmentCode, null);
                    // A record survives only when the result is exactly
                    // NoFiltering_GroupNotExpiredYet. Every other filtering type drops the node.
                    if (filterType != CommonLibrary.ProductGroups.FilteringTypes.NoFiltering_GroupNotExpiredYet) continue;
                }

                retVal.Add(rec);
            }

            return retVal;
        }


        /// <summary>
        /// Turns each record into a TreeNodeWithParent with display fields copied over. The whole
        /// brand ID is stamped on every node. A duplicate TreeID makes Dictionary.Add throw, so the
        /// loader's rows must have unique IDs.
        /// </summary>
        private static Dictionary<int, TreeNodeWithParent> ConvertTreeNodes(List<CachedTreeNode> records, int brandID) {
            var allNodes = new Dictionary<int, TreeNodeWithParent>();
            // Create a simple node out of everything
            // Note this is mostly done so that we only have icons parsed once. For some odd reason the perf hit when
            // this wasn't the case was gigantic.
            foreach (var record in records) {
                // The parent ID is carried next to the node because links are only made later,
                // once every node exists.
                var node = new TreeNodeWithParent(record.TreeID, record.ParentID);
                node.TreeNode.BrandID = brandID;
                node.TreeNode.DisplayName = record.TranslatedName;

                if (record.Icon != null) {
                    // The Bitmap is built over a MemoryStream on the cached byte array. Null icons
                    // leave TreeIcon unset.
                    node.TreeNode.TreeIcon = new Bitmap(new System.IO.MemoryStream(record.Icon));
                }

                node.TreeNode.Order = record.TreeOrder;
                node.TreeNode.ShortInfo = record.ShortInfo;
                node.TreeNode.LongInfo = record.LongInfo;
                node.TreeNode.ImageRelativePath = record.ImageLocation;
                node.TreeNode.QuestionName = record.QuestionName;
                node.TreeNode.QuestionInfoLink.InfoLinkURL = record.QuestionInfoLink.InfoLinkURL;
                node.TreeNode.QuestionInfoLink.InfoLinkToolTipMessage = record.QuestionInfoLink.InfoLinkToolTipMessage;
                node.TreeNode.QuestionInfoLink.InfoLinkIconURL = record.QuestionInfoLink.InfoLinkIconURL;
                node.TreeNode.AnswerInfoLink.InfoLinkURL = record.AnswerInfoLink.InfoLinkURL;
                node.TreeNode.AnswerInfoLink.InfoLinkToolTipMessage = record.AnswerInfoLink.InfoLinkToolTipMessage;
                node.TreeNode.AnswerInfoLink.InfoLinkIconURL = record.AnswerInfoLink.InfoLinkIconURL;
                // Nodes are created without links. BuildHierarchy uses ParentID to connect them.
                allNodes.Add(record.TreeID, node);
            }
            return allNodes;
        }

        /// <summary>
        /// Connects nodes using the ParentID stored with each one. ParentID 0 marks a root, which
        /// goes into tree. Any other ParentID must be found in the dictionary, or the node and its
        /// subtree are removed.
        /// </summary>
        private static void BuildHierarchy(Dictionary<int, TreeNodeWithParent> treeIdToNode, TreeNodeList tree) {
            // Walks a snapshot of the values, so the loop stays valid even if
            // RemoveTreeNodeAndChildren, which is handed the dictionary, alters it.
            foreach (var node in new List<TreeNodeWithParent>(treeIdToNode.Values)) {
                var treeNode = node.TreeNode;
                var parentId = node.ParentID;
                // Example: a node with ParentID 12 links under node 12 when 12 passed filtering.
                // If 12 was hidden, the node is dropped rather than shown as a root.
                if (parentId != 0) {
                    TreeNodeWithParent parent;
                    var hasParent = treeIdToNode.TryGetValue(parentId, out parent);

                    //The node has a parent so lets create the node
                    if (hasParent) {
                        var parentTreeNode = parent.TreeNode;
                        // The child gets a back-reference and joins the parent's Children list,
                        // which is created on first use.
                        treeNode.Parent = parentTreeNode;

                        if (parentTreeNode.Children == null)
                            parentTreeNode.Children = new ArrayList();
                        parentTreeNode.Children.Add(treeNode);
                    } else {
                        //When accessing the hashtable, if the item could not be found, it was not added and
                        //is not part of the collection and should be removed.
                        RemoveTreeNodeAndChildren(treeNode, treeIdToNode);
                    }
                } else {
                    // Add with a null parent.
                    tree.Add(treeNode);
                }
            }
        }

        /// <summary>
        /// Applies centralized product filtering to the linked tree. When the ref cache is null, it
        /// is filled once from GetFilteredWindowsets and left for the caller to reuse. A non-null
        /// cache, even an empty one, is used as given.
        /// </summary>
        private static void ApplyProductFilters(
            TreeNodeList treeHierarchy,
            ref HashSet<Int32> filteredWindowsetsCache,
            OnDemandConnection connection,
            CommonLibrary.DataProviderType? localDataProviderType,
            ClientInfo client,
            User.clsUser user,
            WebConfiguratorContext currentContext,
            DBSchemaVersions schemaVersion,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings,
            CentralizedProductFilterRuleSet cpfRuleSets) {
            // Trim the tree based on the filtered window sets
            // Something important to note. If there is a conflict between a TPF and a filtered product where the TPF tags
            // are removed and the filter product tags are not, this will cause a behavior where the TPF tag is removed
            // reportedly this has been intentional in the past as we generally do not want to show nodes that do not
            // match *any* filter tags.
            // If we add in the RemoveUnrelatedTagNodes, before a product has been replaced in CPQ, the product will
            // show up in the branches where the TPF was, despite the fact that the product is filtered out.
            if (filteredWindowsetsCache == null)
                filteredWindowsetsCache = GetFilteredWindowsets(
                    connection,
                    localDataProviderType,
                    client,
                    user,
                    currentContext,
                    schemaVersion,
                    cache,
                    cacheSettings,
                    cpfRuleSets);

            // An empty filtered set means no trimming. TrimTree is only reached when there are
            // window sets to map to tree IDs.
            if (filteredWindowsetsCache.Count > 0) {
                // The false and true flags differ from the pruning call in BuildProductTreeList.
                // There the restrict set may be null and the flags are inverted.
                var treeIDsToKeepOrNull = GetIncludedTreeIDs(
                    filteredWindowsetsCache,
                    false,
                    localDataProviderType,
                    connection,
                    true,
                    cache,
                    cacheSettings);

                // Adds every tree ID that has quick codes into the keep set, so those nodes
                // survive TrimTree even without a matching window set.
                GetQuickCodeTreeNodes(
                    connection,
                    localDataProviderType,
                    schemaVersion,
                    treeIDsToKeepOrNull,
                    cache,
                    cacheSettings);

                // Only call TrimTree() if we have something to trim ... because otherwise we know it will remove the entire tree.
                TrimTree(treeHierarchy, treeIDsToKeepOrNull);
            }
        }

        /// <summary>
        /// Get alt desc. since CPNT 6.3 (schma v5.2); wouldn't load if <paramref name="clientID"/> empty (guid)
        /// </summary>
        /// <param name="clientID"></param>
        /// <returns></returns>
        internal static IReadOnlyList<AlternateDescriptions> GetAltDescriptions(
            Guid clientID,
            OnDemandConnection connection,
            DBSchemaVersions schemaVersion,
            CommonLibrary.DataProviderType? providerType,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            // Rows exist only from schema V5_2, and they are keyed per client, so an empty GUID
            // returns a fresh empty list without touching the cache.
            if (schemaVersion < DBSchemaVersions.V5_2 || clientID == Guid.Empty) {
                return new List<AlternateDescriptions>();
            }

            // The key is built per client, so each client's rows are cached separately.
            var cacheKey = string.Join(KeySeparator, "TreeToClient", clientID);
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () => {
                    var ret = new List<AlternateDescriptions>();
                    using (IDbCommand dbCommand = connection.Connection.CreateCommand()) {
                        var sbSql = new StringBuilder();
                        sbSql.Append("Select WindowSetID, AlternateWSName, TreeID, AlternateNodeName from TreeToClient").AppendWithNoLock(providerType).Append(" where ClientID = @ClientID");
                        dbCommand.CommandText = sbSql.ToString();
                        DBFactory.AddParameterGuid(dbCommand, "@ClientID", clientID, providerType);

                        using (IDataReader dataReader = dbCommand.ExecuteReader()) {
                            while (dataReader.Read()) {
                                var desc = new AlternateDescriptions();
                                // A row can carry a window-set alternate name, a tree-node
                                // alternate name, or both. Each name is read only when its ID
                                // column is non-null.
                                if (!dataReader.IsDBNull(0)) {
                                    desc.WindowSetID = Convert.ToInt32(dataReader[0]);
                                    desc.AlternateWSName = dataReader[1].ToString();
                                }
                                // TreeID stays unset when column 2 is null. BuildProductTreeList
                                // relies on that to skip rows that carry no tree rename.
                                if (!dataReader.IsDBNull(2)) {
                                    desc.TreeID = Convert.ToInt32(dataReader[2]);
                                    desc.AlternateNodeName = dataReader[3].ToString();
                                }
                                ret.Add(desc);
                            }
                        }
                    }
                    return ret;
                });
        }

        /// <summary>
        /// Returns alt window set name
        /// </summary>
        /// <returns>null if not found, else the WS name</returns>
        internal static string GetWindowSetAltDescription(
            Guid clientID,
            int wsid,
            OnDemandConnection connection,
            DBSchemaVersions schemaVersion,
            CommonLibrary.DataProviderType? providerType,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            // Uses the cached per-client list and takes the first row whose WindowSetID matches.
            // It returns null when no row matches, including the empty list for old schemas or an
            // empty client.
            var altDesc = GetAltDescriptions(clientID, connection, schemaVersion, providerType, cache, cacheSettings).FirstOrDefault(x => x.WindowSetID == wsid);
            return altDesc?.AlternateWSName;
        }

        internal static int GetTokenNodeID(
            string tokenNodeName,
            OnDemandConnection connection,
            DBSchemaVersions schemaVersion,
            CommonLibrary.DataProviderType? providerType,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            // Returns 0 for an empty name, for schemas before V4_0 that lack token nodes, and, in
            // the loader, when no row matches. Callers can treat 0 as "no token node".
            if (string.IsNullOrEmpty(tokenNodeName) || schemaVersion < DBSchemaVersions.V4_0) {
                return 0;
            }

            // Cached per name, so a miss that resolves to 0 is also stored and reused.
            var cacheKey = string.Join(KeySeparator, "TokenNodeID", tokenNodeName);
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () => {
                    var sbSql = new StringBuilder();
                    sbSql.Append("select ID from TokenNodes").AppendWithNoLock(providerType).Append(" WHERE Name = @Name");
                    using (IDbCommand dbCommand = connection.Connection.CreateCommand()) {
                        dbCommand.CommandText = sbSql.ToString();
                        // The name is bound as a 50-character Unicode parameter rather than placed
                        // into the SQL text.
                        DBFactory.AddParameterUnicodeString(dbCommand, "@Name", tokenNodeName, 50, false);
                        object o = dbCommand.ExecuteScalar();
                        // ExecuteScalar gives null for no rows and DBNull for a null ID. Both map
                        // to 0.
                        return o == null || o == DBNull.Value ? 0 : Convert.ToInt32(o);
                    }
                });
        }

        internal static string GetTokenNodeName(
            int tokenNodeID,
            OnDemandConnection connection,
            DBSchemaVersions schemaVersion,
            CommonLibrary.DataProviderType? providerType,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            // Mirrors GetTokenNodeID: non-positive IDs and schemas before V4_0 give an empty
            // string, as does a missing row or a null name.
            if (tokenNodeID <= 0 || schemaVersion < DBSchemaVersions.V4_0) {
                return string.Empty;
            }

            var cacheKey = string.Join(KeySeparator, "TokenNodeName", tokenNodeID);
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () => {
                    var sbSql = new StringBuilder();
                    sbSql.Append("select Name from TokenNodes").AppendWithNoLock(providerType).Append(" WHERE ID = @ID");
                    using (IDbCommand dbCommand = connection.Connection.CreateCommand()) {
                        dbCommand.CommandText = sbSql.ToString();
                        DBFactory.AddParameterInt32(dbCommand, "@ID", tokenNodeID);
                        object o = dbCommand.ExecuteScalar();
                        // Null and DBNull both become string.Empty, so callers never receive null
                        // from this method.
                        return o == null || o == DBNull.Value ? string.Empty : o.ToString();
                    }
                });
        }

        //This method loads up all the marketing text for a given tree node
        //and returns it sorted by DisplayOrder
        public static List<string> LoadMarketingTextForTreeNode(
            int nodeID,
            InTreeTypes nodeType,
            OnDemandConnection connection,
            DBSchemaVersions schemaVersion,
            bool enableMarketingText,
            bool enableTranslator,
            Translator translator,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            //Since each tree node can have multiple texts, we will just store a list of some type
            if (schemaVersion >= DBSchemaVersions.V8_2 & enableMarketingText) {
                // The key holds node ID, node type and locale, since the same ID under a different
                // InTreeTypes value is a different set of texts.
                string cacheKey = string.Join(KeySeparator, "ProductTreeMarketingText", nodeID, (int)nodeType, GetLocaleCacheKey(enableTranslator, translator));
                // The loader caches an array, and each call wraps it in a new List, so callers can
                // change the returned list without changing the cached texts.
                return new List<string>(RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                    () => {
                        var ret = new List<string>();
                        //Load all the Marketing Text for the given Tree Node & Type
                        //And sort it based on the DispalyOrder
                        const string sqlMarketingText = "SELECT ID, Text FROM ProductTreeMarketingText " +
                                                        "WHERE TreeNodeID = @TreeNodeID AND TreeNodeType = @TreeNodeType " +
                                                        "ORDER BY DisplayOrder";
                        using (IDbCommand cmdMarketingText = connection.Connection.CreateCommand()) {
                            cmdMarketingText.CommandText = sqlMarketingText;
                            DBFactory.AddParameterInt32(cmdMarketingText, "@TreeNodeID", nodeID);
                            DBFactory.AddParameterInt32(cmdMarketingText, "@TreeNodeType", (int)nodeType);

                            using (IDataReader rdrMarketingText = cmdMarketingText.ExecuteReader()) {
                                while (rdrMarketingText.Read()) {
                                    // Each text is translated using its own row ID as the record
                                    // key, so texts are translated one row at a time in
                                    // DisplayOrder.
                                    ret.Add(Translate(rdrMarketingText["Text"].ToString(), WeltaRia.TranslationTables.ProductTreeNodesMarketingText,
                                        rdrMarketingText["ID"].ToString(), "Text", enableTranslator, translator));
                                }
                            }
                        }
                        // An array is stored in the cache because it is a fixed-size snapshot
                        // shared between callers.
                        return ret.ToArray();
                    }
                ));
            }
            else {
                // Before V8_2, or when marketing text is disabled, a fresh empty list is returned
                // and nothing is cached.
                return new List<string>();
            }
        }

        internal static void GetQuickCodeTreeNodes(
            OnDemandConnection connection,
            CommonLibrary.DataProviderType? localDataProviderType,
            DBSchemaVersions schemaVersion,
            HashSet<Int32> includedTreeIDs,
            FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings) {
            // Quick codes exist only from V3_5. On older schemas the set passed in is left
            // unchanged.
            if (schemaVersion < DBSchemaVersions.V3_5) {
                return;
            }
            // The key has no locale or client part because the list of tree IDs is the same for
            // every caller.
            string cacheKey = "QuickCodeTreeIDs";
            foreach (var id in RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () => {
                    var retVal = new List<int>();
                    using (IDbCommand cmd = connection.Connection.CreateCommand()) {
                        // SQLite gets "group by TreeID" and other providers get "distinct". Both
                        // return each TreeID once.
                        var isSqlLite = localDataProviderType.HasValue &&
                               localDataProviderType.Value == CommonLibrary.DataProviderType.SQLite;
                        var sbSql = new StringBuilder();
                        sbSql.Append("select ");
                        if (!isSqlLite) {
                            sbSql.Append("distinct ");
                        }
                        sbSql.Append("TreeID from TreeNodeQuickCodes").AppendWithNoLock(localDataProviderType);
                        if (isSqlLite) {
                            sbSql.Append(" group by TreeID");
                        }
                        cmd.CommandText = sbSql.ToString();

                        using (IDataReader rdr = cmd.ExecuteReader()) {
                            while (rdr.Read()) {
                                // The column is unboxed straight to int, so the TreeID value must
                                // come back as a 32-bit integer.
                                retVal.Add((int)rdr[0]);
                            }
                        }
                    }
                    return retVal;
                }
            )) {
                // The cached IDs are added into the caller's set, so the method works by changing
                // includedTreeIDs rather than returning a value. IDs already present are skipped
                // by HashSet.Add.
                includedTreeIDs.Add(id);
            }
        }
    }
}
