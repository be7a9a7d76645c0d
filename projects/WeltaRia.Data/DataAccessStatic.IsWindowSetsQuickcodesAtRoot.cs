/*
 * Reads window-set product-tree data from the database and shapes it for one caller. It covers
 * category mappings, root-level presence checks, per-tree window set lists, recursive tree
 * building, tree ID selection, full and inclusion-based window set lists, and quick codes. Several
 * reads go through RunCachedLookup under keys that leave out client, security and restriction
 * inputs; those are applied to the looked-up result on each call, and some results are cloned
 * before names are replaced. The filtered window set collection is passed by ref, so one
 * GetFilteredWindowsets result serves a whole chain of calls, including the AddWindowSets
 * recursion. Queries add NOLOCK hints based on either a remote-mode flag or the provider type.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Runtime.Caching;
using System.Text;
using System.Xml;
using System.IO.Compression;
using System.Linq;
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.OracleQueryOptimization;
using TormeVex.ProductGroups;
using WeltaRia;
using WeltaRia.Data.Cache;
using FENMERO.ParadigmSqlRetry;

namespace WeltaRia.Data
{
	internal partial class DataAccessStatic
	{
        /// <summary>
        /// Builds mappings from window sets to retail product categories, grouped under CategoryID.
        /// Below schema SixtySix it returns an empty dictionary without touching the connection, so
        /// callers get an empty result rather than null.
        /// </summary>
        internal static Dictionary<int, List<RetailProductCategoryMapping>> GetRetailProductCategoryMappings(IDbConnection connection, bool remoteMode, DBSchemaVersions schemaVersion)
        {
            Dictionary<int, List<RetailProductCategoryMapping>> productCategoryMappings = new Dictionary<int, List<RetailProductCategoryMapping>>();
            if (schemaVersion >= DBSchemaVersions.SixtySix)
            {
                // The SQL is concatenated piece by piece so that the table hint can sit directly
                // after each table name, which is where it has to go.
                string query = "SELECT WindowSets.TreeID, WindowSets.WindowSetID, WindowSetsToRetailProductCategories.CategoryID FROM WindowSets ";

                if (remoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                query += "INNER JOIN WindowSetsToRetailProductCategories ";
                
                if (remoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                query += "ON WindowSets.WindowSetID = WindowSetsToRetailProductCategories.WindowSetID ";

                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = query;
                    command.CommandType = CommandType.Text;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            RetailProductCategoryMapping filterDataNode = new RetailProductCategoryMapping();
                            
                            // Convert.ToInt32 on each column; a DBNull value in any of the three
                            // columns would throw here rather than produce a zero.
                            filterDataNode.TreeID = Convert.ToInt32(reader["TreeID"]);
                            filterDataNode.WindowSetID = Convert.ToInt32(reader["WindowSetID"]);
                            filterDataNode.CategoryID = Convert.ToInt32(reader["CategoryID"]);

                            // Keyed by CategoryID, so a category linked to several window sets
                            // gathers several mappings in one list.
                            AddGroupedItem(productCategoryMappings, filterDataNode.CategoryID, filterDataNode);
                        }
                    }
                }
            }
            return productCategoryMappings;
        }

        /// <summary>
        /// Returns true when rows with TreeID 0 exist in any of three tables: WindowSets, QuickCode
        /// or FullyConfiguredQuickCodes. From schema SixtyEight, the first two counts leave out
        /// window sets in the filtered set. The filtered set is filled here when null and handed
        /// back through ref.
        /// </summary>
        internal static bool IsWindowSetsQuickcodesAtRoot(IDbConnection Connection, bool RemoteMode, DBSchemaVersions dbSchema, ClientInfo Client, User.clsUser user, WebConfiguratorContext currentContext, ref HashSet<int> lFilteredWindowsCache, CentralizedProductFilterRuleSet cpfrSet, DataProviderType? ProviderType, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // A null client is replaced with a default ClientInfo so that GetFilteredWindowsets
            // always receives an instance.
            if (Client == null)
            {
                Client = new ClientInfo();
            }
            // Filling the caller's variable means later calls that pass the same variable skip
            // this lookup.
            if (lFilteredWindowsCache == null)
            {
                //This will also cache the filteredWindows!
                lFilteredWindowsCache = new HashSet<int>(GetFilteredWindowsets(new OnDemandConnection(Connection), ProviderType, Client, user, currentContext, dbSchema, cache, cacheSettings, cpfrSet));
            }
            // Turns the set into a comma list, e.g. {4, 9} gives "4,9", for the NOT IN clauses. An
            // empty set is never inserted because "not in ()" is invalid SQL, hence the Count > 0
            // checks.
            string filteredList = string.Join(",", Array.ConvertAll(lFilteredWindowsCache.ToArray(), x => x.ToString()));
            using (Connection.CreateCommand())
            {
                // Three COUNT selects joined by UNION ALL return three rows in table order. The
                // TreeIDCount alias from the first select names the single column for all three
                // rows.
                string query = "SELECT COUNT(TreeID) AS TreeIDCount FROM WindowSets ";

                if (RemoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                query += "where TreeID = 0 ";
                if (dbSchema >= DBSchemaVersions.SixtyEight && lFilteredWindowsCache.Count > 0)
                {
                    // This only narrows the count, so a root that holds nothing but filtered
                    // window sets counts as empty.
                    query += " And WindowSetID not in (" + filteredList + ")";
                }

                query += "UNION ALL ";
                query += "SELECT COUNT(TreeID) FROM QuickCode ";

                if (RemoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                query += "where TreeID = 0 ";
                if (dbSchema >= DBSchemaVersions.SixtyEight && lFilteredWindowsCache.Count > 0)
                {
                    query += " And WindowSetID not in (" + filteredList + ")";
                }

                query += "UNION ALL ";
                // FullyConfiguredQuickCodes gets no filtered-set exclusion at any schema version.
                query += "SELECT COUNT(TreeID) FROM FullyConfiguredQuickCodes ";

                if (RemoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                query += "where TreeID = 0"; ;

                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = query;
                    command.CommandType = CommandType.Text;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // Stops at the first positive count: counts 0, 3, 0 return true on the
                        // second row, and 0, 0, 0 fall through to false.
                        while (reader.Read())
                        {
                            if (Convert.ToInt32(reader["TreeIDCount"]) > 0)
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Returns the window sets of one tree, visible to this caller, with display names and
        /// optional icons. The raw per-tree list is cached under tree, locale and loadIcon only.
        /// The restriction set, security hiding, the filtered set and product-group date filtering
        /// are applied on every call, in that order. Any item that fails one of them is left out
        /// entirely.
        /// </summary>
        internal static WindowSetImagesList GetWindowSetImages(
                int treeID,
                HashSet<int> restrictToWindowSetIDs,
                bool loadIcon,
                string securityXML,
                DataProviderType? localDataProviderType,
                OnDemandConnection connection,
                ParadigmPlusAppConfig appConfig,
                LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
                clsProductGroupsHelper productGroupHelper,
                Hashtable productGroups,
                ClientInfo client,
                User.clsUser user,
                WebConfiguratorContext currentContext,
                string businessSegmentCode,
                int brandID,
                bool enableTranslator,
                ParadigmPlus.Translator translator,
                DBSchemaVersions dbSchema,
                ref HashSet<int> filteredWindowsCache,
                CentralizedProductFilterRuleSet cpfrSet,
                FENMEROObjectCache cache,
                DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var result = new WindowSetImagesList();

            // Client, security XML and restrictions are not part of the key, so one cached entry
            // serves every caller for the same tree, locale and icon setting.
            var cacheKey = string.Join(KeySeparator, "GetWindowSetImages",
                treeID,
                GetLocaleCacheKey(enableTranslator, translator),
                loadIcon);

            // The lambda is the database read for this key; it returns rows that are already
            // translated for the current translator.
            var windowSetImagesCached = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () => GetWindowSetImagesUncached(treeID, loadIcon, localDataProviderType, connection,
                    enableTranslator, translator, dbSchema));

            // An empty tree returns before alternate descriptions, security and filtered sets are
            // looked up.
            if (windowSetImagesCached.Length == 0)
                return result;

            // This runs before the null client is replaced, so a null client queries with
            // Guid.Empty.
            var altDescriptions = GetAltDescriptions(client == null ? Guid.Empty : client.ClientID, connection, dbSchema, localDataProviderType, cache, cacheSettings);

            // if client is null create a "Null" client
            client = client ?? new ClientInfo();

            // setup product group info
            var filterByProductGroupDates = appConfig != null
                                            && appConfig.UseProductGroupDates
                                            && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(
                                                LinkedObjectsForProductGroupsFlags.Windowsets,
                                                usedProductGroupObjectFilterTypes);

            // A single key object is created lazily and reused for all rows; SetData overwrites
            // its window set ID on each iteration.
            ProductGroupKey pgKeyInfo = null;

            // Security Stuff
            var hiddenWindowsetNames = new ArrayList();
            // Without security XML, nothing is hidden; hidden names only matter when the
            // ShowAllWindowset right is not granted.
            var showAllWindowsets = true;
            if (!string.IsNullOrEmpty(securityXML))
            {
                hiddenWindowsetNames = GetHiddenWindowsets(securityXML);
                showAllWindowsets = User.UserSecurityParser.ValidateSecurity(securityXML, "ShowAllWindowset");
            }

            // Filled on first need and returned through ref, so the AddWindowSets recursion
            // computes it once for all tree levels.
            if (filteredWindowsCache == null)
            {
                filteredWindowsCache = GetFilteredWindowsets(connection, localDataProviderType, client, user, currentContext, dbSchema, cache, cacheSettings, cpfrSet);				
			}

            foreach (var cwsi in windowSetImagesCached)
            {
                // A null restriction set means no restriction; otherwise only listed IDs pass.
                if (restrictToWindowSetIDs != null && !restrictToWindowSetIDs.Contains(cwsi.WindowSetID))
                    continue;

                //Security checks
                if (!showAllWindowsets)
                {
                    //The node is by default visible, so hide the node if
                    //its name is found to be in the header of securityXml
                    if (HideThisNode(hiddenWindowsetNames, cwsi.WindowSetID.ToString()))
                        continue;
                }

                // Setup product group info
                if (filterByProductGroupDates)
                {
                    if (pgKeyInfo == null)
                        pgKeyInfo = new ProductGroupKey();
                    pgKeyInfo.SetData(LinkedObjectsForProductGroups.Windowsetid, cwsi.WindowSetID);
                }

                //check to see if RetailProduct Category Filtering turned on then if its filtered
                if (filteredWindowsCache.Contains(cwsi.WindowSetID))
                    continue;

                // Figure filter type for WS based on product groups
                var windowsetFilterType = filterByProductGroupDates
                                          ? productGroupHelper.GetObjectFilterType(productGroups, pgKeyInfo, client.ClientID, businessSegmentCode)
                                          : FilteringTypes.NoFiltering;

                // Any result other than NoFiltering drops the window set from the list.
                if (filterByProductGroupDates && windowsetFilterType != FilteringTypes.NoFiltering)
                    continue;

                var windowSetImages = new WindowSetImages();

                windowSetImages.WindowSetID = cwsi.WindowSetID;
                // BrandID comes from the caller and is not cached, so the same cached rows can
                // carry different brands.
                windowSetImages.BrandID = brandID;
                windowSetImages.Order = cwsi.Order;
                windowSetImages.InfoLinkIconURL = cwsi.InfoLinkIconURL;
                windowSetImages.InfoLinkToolTipMessage = cwsi.InfoLinkToolTipMessage;
                windowSetImages.InfoLinkURL = cwsi.InfoLinkURL;

                if (loadIcon && cwsi.ImageBytes != null)
                {
                    // Each result gets its own stream over the looked-up bytes, so reading one
                    // result's image does not move another's position.
                    windowSetImages.Image = new MemoryStream(cwsi.ImageBytes);
                }

                // A client alternate description wins over the translated cached name; the lookup
                // is a linear search per window set.
                var alternateDescription = altDescriptions.FirstOrDefault(x => x.WindowSetID == windowSetImages.WindowSetID);
                if (alternateDescription != null)
                {
                    windowSetImages.Name = alternateDescription.AlternateWSName;
                }
                else
                {
                    windowSetImages.Name = cwsi.Name;
                }

                result.Add(windowSetImages);
            }

            return result;
        }

        /// <summary>
        /// Reads all window sets of one tree ordered by fldOrder into cacheable records. The Icon
        /// column is selected only when loadIcon is set, and info-link columns only from schema
        /// SixtySix. The same two conditions guard the reads below, so selected and read columns
        /// stay in step.
        /// </summary>
        internal static CachedWindowSetImage[] GetWindowSetImagesUncached(
            int treeID, 
            bool loadIcon, 
            DataProviderType? localDataProviderType,
            OnDemandConnection connection,
            bool enableTranslator,
            Translator translator,
            DBSchemaVersions dbSchema)
        {
            var list = new List<CachedWindowSetImage>();
            var query = new StringBuilder("select WindowSetID,DispName,fldOrder");
            if (loadIcon)
            {
                query.Append(",Icon");
            }

            if (dbSchema >= DBSchemaVersions.SixtySix)
            {
                query.Append(AddInfoLinksSelect());
            }

            query.Append(" from WindowSets ");
            // Adds the table hint or nothing, depending on localDataProviderType.
            query.AppendWithNoLock(localDataProviderType);

            query.Append("WHERE TreeID = " + treeID);
            query.Append(" ORDER BY fldOrder");
           
            using (IDbCommand command = connection.Connection.CreateCommand())
            {
                command.CommandText = query.ToString();
                command.CommandType = CommandType.Text;

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var cwsi = new CachedWindowSetImage();

                        cwsi.WindowSetID = Convert.ToInt32(reader["WindowSetID"]);
                        if (dbSchema >= DBSchemaVersions.SixtySix)
                        {
                            // Reads the columns that AddInfoLinksSelect added; both calls share
                            // the same schema check.
                            AddInfoLinks(cwsi, reader, TranslationTables.Windowsets, cwsi.WindowSetID.ToString(), enableTranslator, translator);
                        }
                        if (loadIcon)
                        {
                            var imageObj = reader["Icon"];
                            // A NULL icon leaves ImageBytes null, which GetWindowSetImages checks
                            // before making a stream.
                            if (imageObj != DBNull.Value)
                            {
                                cwsi.ImageBytes = (byte[])imageObj;
                            }
                        }

                        var orderObj = reader["fldOrder"];
                        // A NULL fldOrder leaves Order at its default instead of throwing.
                        if (orderObj != DBNull.Value)
                        {
                            cwsi.Order = Convert.ToInt32(orderObj);
                        }

                        cwsi.Name = reader["dispname"].ToString();
                        // The stored display name is replaced with its translation for the
                        // Windowsets table, this window set ID and the DispName field.
                        cwsi.Name = Translate(cwsi.Name, TranslationTables.Windowsets, cwsi.WindowSetID.ToString(), "DispName", enableTranslator, translator);

                        list.Add(cwsi);
                    }
                }
            }
            return list.ToArray();
        }

        /// <summary>
        /// Plain string equality over the list. Window set IDs are compared as decimal text, so ID
        /// 12 is hidden only if the list holds exactly "12".
        /// </summary>
        internal static bool HideThisNode(ArrayList HiddenNodes, string NodeName)
        {
            foreach (string s in HiddenNodes)
                if (s == NodeName)
                    return true;
            return false;
        }

        /// <summary>
        /// Collects hidden window set IDs from security XML. It looks under the root's
        /// Configurators element for the first configuration whose attribute at index 0 equals the
        /// fixed configurator name. It then gathers that attribute from each child of its
        /// Windowsets element. Missing elements give an empty list, and malformed XML makes LoadXml
        /// throw.
        /// </summary>
        internal static ArrayList GetHiddenWindowsets(string SecurityXML)
        {
            ArrayList HiddenWindowsets = new ArrayList();

            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(SecurityXML);

            XmlNode ConfigurationsNode = xmlDoc.DocumentElement.SelectSingleNode("Configurators");
            XmlNode WindowsetNode;

            if (ConfigurationsNode != null)
            {
                foreach (XmlNode ConfigurationNode in ConfigurationsNode.ChildNodes)
                {
                    if (GetAttrValue(ConfigurationNode, 0) == "ParadigmPlus")
                    {
                        WindowsetNode = ConfigurationNode.SelectSingleNode("Windowsets");
                        // break rather than continue: later configurations with the same name are
                        // never searched, even when this one has no Windowsets element.
                        if (WindowsetNode == null)
                            break;
                        foreach (XmlNode WNode in WindowsetNode.ChildNodes)
                        {
                            HiddenWindowsets.Add(GetAttrValue(WNode, 0));
                        }
                        break;
                    }
                }
            }
            return HiddenWindowsets;
        }

        /// <summary>
        /// Appends window set nodes for parent.ID under parent, then recurses into every Normal
        /// child. Items that GetWindowSetImages drops never become nodes; each node that is added
        /// records its product-group filter type. The ref filtered set is computed at most once
        /// across the whole recursion.
        /// </summary>
        internal static void AddWindowSets(
                NormalTreeNode parent,
                HashSet<int> restrictToWindowSetIDs,
                ParadigmPlusAppConfig appConfig,
                LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
                int BrandID,
                clsProductGroupsHelper productGroupHelper,
                Hashtable productGroups,
                ClientInfo client,
                User.clsUser user,
                WebConfiguratorContext currentContext,
                string businessSegmentCode,
                string securityXML,
                DataProviderType? localDataProviderType,
                OnDemandConnection connection,
                bool enableTranslator,
                ParadigmPlus.Translator translator,
                DBSchemaVersions dbSchema,
                ref HashSet<int> filteredWindowsCache,
                CentralizedProductFilterRuleSet cpfrSet,
                FENMEROObjectCache cache,
                DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // if client is null create a "Null" client
            client = client ?? new ClientInfo();

            // loadIcon is false because tree nodes carry no images.
            WindowSetImagesList lWindowSetList =
                GetWindowSetImages(parent.ID, restrictToWindowSetIDs, false, securityXML, localDataProviderType,
                    connection, appConfig, usedProductGroupObjectFilterTypes, productGroupHelper, productGroups, client,
                    user, currentContext, businessSegmentCode, BrandID, enableTranslator, translator, dbSchema, ref filteredWindowsCache, cpfrSet, cache, cacheSettings);

            // Existing children are kept, and window set nodes are appended after them.
            if (parent.Children == null)
            {
                parent.Children = new ArrayList();
            }

            // Setup product group info
            var filterByProductGroupDates = appConfig != null
                                            && appConfig.UseProductGroupDates
                                            && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(
                                                LinkedObjectsForProductGroupsFlags.Windowsets,
                                                usedProductGroupObjectFilterTypes);

            ProductGroupKey pgKeyInfo = null;

            foreach (WindowSetImages wsi in lWindowSetList)
            {
                var windowSetTreeNode = new WindowSetTreeNode();
                windowSetTreeNode.WindowSetID = wsi.WindowSetID;
                windowSetTreeNode.DisplayName = wsi.Name;
                windowSetTreeNode.ID = wsi.WindowSetID;
                windowSetTreeNode.BrandID = BrandID;
                
                FilteringTypes windowsetFilterType;
                if (filterByProductGroupDates)
                {
                    if (pgKeyInfo == null)
                        pgKeyInfo = new ProductGroupKey();
                    pgKeyInfo.SetData(LinkedObjectsForProductGroups.Windowsetid, wsi.WindowSetID);

                    // Figure filter type for WS based on product groups
                    windowsetFilterType = productGroupHelper.GetObjectFilterType(productGroups, pgKeyInfo,
                        client.ClientID, businessSegmentCode, windowSetTreeNode);
                }
                else
                {
                    // Without date filtering, each node is explicitly cleared of an active product
                    // group and marked NoFiltering.
                    windowSetTreeNode.ActiveProductGroup = null;
                    windowsetFilterType = FilteringTypes.NoFiltering;
                }

                windowSetTreeNode.FilterType = windowsetFilterType;
                parent.Children.Add(windowSetTreeNode);
            }

            // Walks all children, including the window set nodes just added, but only Normal nodes
            // recurse. Recursion ends at levels with no Normal children.
            foreach (TreeNode node in parent.Children)
            {
                if (node.NodeType == TreeNodeType.Normal)
                {
                    AddWindowSets((NormalTreeNode) node, restrictToWindowSetIDs, appConfig, usedProductGroupObjectFilterTypes,
                        BrandID, productGroupHelper, productGroups, client, user, currentContext, businessSegmentCode, securityXML,
                        localDataProviderType, connection, enableTranslator, translator, dbSchema, ref filteredWindowsCache, cpfrSet, cache, cacheSettings);
                }
            }
        }

        /// <summary>
        /// Chooses tree IDs from every (WindowSetID, TreeID) pair, cached under one fixed key. When
        /// allWindowSets is true or the restriction set is null, all tree IDs are returned.
        /// Otherwise excludeWindowSets picks the trees of unlisted window sets, and its absence
        /// picks the trees of listed ones. Example: pairs (1,10), (2,10), (3,20) with set {1} give
        /// {10} when including, and {10,20} when excluding, because window set 2 also sits in tree
        /// 10.
        /// </summary>
        internal static HashSet<int> GetIncludedTreeIDs(
                    HashSet<int> restrictToWindowSetIDs,
                    bool allWindowSets,
                    DataProviderType? localDataProviderType,
                    OnDemandConnection connection,
                    bool excludeWindowSets,
                    FENMEROObjectCache cache,
                    DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // The key is fixed, so localDataProviderType and the restriction inputs do not
            // separate cache entries.
            const string cacheKey = "IncludedTreeIDs";

            //Better chance of hitting cache if we cache all list
            var wsTreeIDs = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey,
                () =>
                {
                    var query = new StringBuilder();
                    query.Append("select WindowSetID, TreeID from WindowSets").AppendWithNoLock(localDataProviderType);

                    var resultList = new List<Tuple<int, int>>();
               
                    using (IDbCommand command = connection.Connection.CreateCommand())
                    {
                        command.CommandText = query.ToString();

                        using (IDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                resultList.Add(Tuple.Create(reader.GetInt32(0), reader.GetInt32(1)));
                            }
                        }
                    }

                    return resultList;
                });

            var includedTreeIds = new HashSet<int>();

            // allWindowSets overrides the restriction set entirely.
            if (allWindowSets == false && restrictToWindowSetIDs != null)
            {
                if (excludeWindowSets)
                {			
                    foreach (var item in wsTreeIDs)
                    {
                        if (restrictToWindowSetIDs.Contains(item.Item1) == false)
                        {
                            includedTreeIds.Add(item.Item2);
                        }
                    }
                }
                else
                {
                    foreach (var item in wsTreeIDs)
                    {
                        if (restrictToWindowSetIDs.Contains(item.Item1))
                        {
                            includedTreeIds.Add(item.Item2);
                        }
                    }
                }
            }
            else
            {
                foreach (var item in wsTreeIDs)
                {
                    includedTreeIds.Add(item.Item2);
                }
            }

            return includedTreeIds;
        }

        /// <summary>
        /// Runs caller-supplied SQL and gathers the first column as integers, cached under the
        /// query text. A null or empty query returns null, not an empty set, so callers must handle
        /// null. Duplicate IDs collapse in the set.
        /// </summary>
        internal static HashSet<int> RunInclusionsQuery(string query, OnDemandConnection connection, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (string.IsNullOrEmpty(query))
                return null;

            // The full query text is part of the key, so queries that differ at all are cached
            // separately.
            var cacheKey = string.Join(KeySeparator, "IncludedWindowSetIDs", query);

            //Better chance of hitting cache if we cache all list
            var wsTreeIDs = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey, () =>
            {
                var resultList = new HashSet<int>();
                
                //very basic solution to massive inclusion / exclusion lists, we could concat the whole query or
                //split ito queries and parallel execute or page results or ... all of these have drawbacks
                using (IDbCommand command = connection.Connection.CreateCommand())
                {
                    command.CommandText = query;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The first column must be a non-null int; GetInt32 throws otherwise.
                            resultList.Add(reader.GetInt32(0));
                        }
                    }
                }
                return resultList;
            });
            
            return wsTreeIDs;
        }
        
        /// <summary>
        /// Returns every window set ordered by WindowSetID, with translated names cached per
        /// locale. Client alternate descriptions are then applied to clones on each call.
        /// </summary>
        public static ArrayList GetAllWindowsets(IInternalDataAccess dataAccess, OnDemandConnection connection)
        {
            var cacheKey = string.Join(KeySeparator, "GetAllWindowsets",
                GetLocaleCacheKey(dataAccess.EnableTranslator, dataAccess.Translator));
            var datasetList = RunCachedLookup(dataAccess.Cache, dataAccess.CacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree, cacheKey, () =>
            {
                var query = new StringBuilder();

                query.Append("select WindowSetID, Name, TreeID from WindowSets")
                    .AppendWithNoLock(dataAccess.LocalDataProviderType).Append(" order by WindowSetID");
                var resultList = new List<WindowSetInfo>();
                using (IDbCommand command = connection.Connection.CreateCommand())
                {
                    command.CommandText = query.ToString();

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var newWSIitem = new WindowSetInfo();
                            newWSIitem.WindowSetID = reader.GetInt32(0);
                            newWSIitem.WindowSetName = reader.GetString(1);
                            newWSIitem.TreeID = reader.GetInt32(2);
                            // Translation happens inside the lookup, so cached names belong to the
                            // locale in the cache key.
                            newWSIitem.WindowSetName = Translate(newWSIitem.WindowSetName, TranslationTables.Windowsets, newWSIitem.WindowSetID.ToString(), "Name", dataAccess.EnableTranslator, dataAccess.Translator);

                            resultList.Add(newWSIitem);
                        }
                    }
                }
                return resultList.ToArray();
            });
           
            ArrayList result = new ArrayList();

            // Alternate descriptions depend on ClientID, which is not in the key, so they are
            // applied after the lookup.
            var altDescriptions = GetAltDescriptions(dataAccess.ClientID, connection, dataAccess.CurrentSchemaVersion, dataAccess.LocalDataProviderType, dataAccess.Cache, dataAccess.CacheSettings);
           
            foreach (var row in datasetList)
            {
                // need to clone the "original" because otherwise this would create some really funky cache issues...
                // e.g. this is the same object that we cache, which is by reference. However, when the result goes
                // out of scope in caller land, the next time the function runs and loads it from the cache the name we 
                // replace may no longer even be in cache and we keep updating info that never actually gets set back to cache
                // so our multi-lingual config 1 / config 2 switching is bizzare and always broken
                var newItem = row.Clone();

                var alternateDescription = altDescriptions.FirstOrDefault(x => x.WindowSetID == newItem.WindowSetID);
                if (alternateDescription != null)
                {
                    newItem.WindowSetName = alternateDescription.AlternateWSName;
                }
                
                result.Add(newItem);
            }
           
            return result;
        }

        /// <summary>
        /// Lists the window sets that windowSetID includes through CustomInclusions for the given
        /// location. It is read on every call without caching, and names are translated without
        /// alternate descriptions.
        /// </summary>
        internal static ArrayList GetCustomInclusions(int windowSetID, CustomLocation location, IInternalDataAccess dataAccess, IDbConnection connection)
        {
            ArrayList result = new ArrayList();
            StringBuilder query = new StringBuilder();
            
            query.Append("select WindowSets.WindowSetID, WindowSets.Name, WindowSets.TreeID from WindowSets")
                .AppendWithNoLock(dataAccess.LocalDataProviderType);
            query.Append(" inner join CustomInclusions")
                .AppendWithNoLock(dataAccess.LocalDataProviderType);

            // The location enum is written as its integer value. Rows marked Both match any
            // requested location, and a request for Both matches only Both rows.
            query.Append(" on CustomInclusions.WindowSetIncluded = WindowSets.WindowSetID where CustomInclusions.WindowSetID = " + windowSetID + " and (CustomInclusions.Location = " + Convert.ToInt32(location) + " or CustomInclusions.Location = " + Convert.ToInt32(CustomLocation.Both) + ")");
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = query.ToString();
                command.CommandType = CommandType.Text;

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        WindowSetInfo item = new WindowSetInfo();
                        item.WindowSetID = reader.GetInt32(0);
                        item.TreeID = reader.GetInt32(2);
                        item.WindowSetName = Translate(reader.GetString(1), TranslationTables.Windowsets, item.WindowSetID.ToString(), "Name", dataAccess.EnableTranslator, dataAccess.Translator);
                        result.Add(item);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Same shape as GetCustomInclusions but over the Inclusions table, with no location
        /// condition and no caching.
        /// </summary>
        internal static ArrayList GetAllowedWISDs(int windowSetID, IInternalDataAccess dataAccess, IDbConnection connection)
        {
            ArrayList result = new ArrayList();
            StringBuilder query = new StringBuilder();
            
            query.Append("select WindowSets.WindowSetID, WindowSets.Name, WindowSets.TreeID from WindowSets")
                .AppendWithNoLock(dataAccess.LocalDataProviderType);
            query.Append(" inner join Inclusions")
                .AppendWithNoLock(dataAccess.LocalDataProviderType);
        
            query.Append(" on Inclusions.WindowSetIncluded = WindowSets.WindowSetID where Inclusions.WindowSetID = " + windowSetID);
            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = query.ToString();
                command.CommandType = CommandType.Text;

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        WindowSetInfo item = new WindowSetInfo();
                        item.WindowSetID = reader.GetInt32(0);
                        item.TreeID = reader.GetInt32(2);
                        item.WindowSetName = Translate(reader.GetString(1), TranslationTables.Windowsets, item.WindowSetID.ToString(), "Name", dataAccess.EnableTranslator, dataAccess.Translator);

                        result.Add(item);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns all quick codes except those whose WSID is in the caller's filtered window set
        /// IDs. The full list is cached under one key, and filtering happens per call.
        /// </summary>
        internal static QuickCodeList GetAllQuickCodes(IInternalDataAccess dataAccess, OnDemandConnection conn)
        {
            //This lists doesn't discriminate for WSIDs, so cache all the result and purge the non permited WSIDs after
            var cachedListResult = RunCachedLookup(dataAccess.Cache, dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree,
                "GetAllQuickCodes", () => GetAllQuickCodesUncached(dataAccess, conn.Connection));

            // Capacity is sized to the full list, as an upper bound on what survives filtering.
            var returnList = new QuickCodeList(cachedListResult.Count);

            foreach (QuickCode qc in cachedListResult)
            {
                if (!dataAccess.GetFilteredWindowSetIDs().Contains(qc.WSID))
                {
                    // Callers receive clones rather than the cached objects, so changes they make
                    // do not reach the cached list.
                    returnList.Add(qc.Clone());
                }
            }
			
            return returnList;
        }
    }
}
