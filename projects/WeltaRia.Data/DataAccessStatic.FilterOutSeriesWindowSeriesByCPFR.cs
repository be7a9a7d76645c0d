/*
 * Reads window set, series, quick code and retail category data from the database and turns it
 * into ID sets, lookup maps and tree nodes for the product tree. Per-tree window set rows and
 * window-set-to-tree maps go through RunCachedLookup on the ProductTree cache. Per-user filters
 * are applied after each cached read: the restriction set, the security XML hidden list, the
 * filtered window set set and product group dates. The filtered window set set arrives by ref, so
 * it is computed on first use and then shared by later calls, including each level of the
 * AddWindowSets recursion. A centralized product filter rule set decides which window sets are
 * hidden or suppressed, first at series level and then at window set level.
 */
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using WeltaRia.Data.Cache;
using ZALDETIA.User;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Caching;
using System.Text;
using System.Xml;
using User = ZALDETIA.User;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Returns a map from window set ID to Hide or Suppress as the rule set decides; window
        /// sets the rules leave at Display are not in the map. When the rule set is null, empty, or
        /// uses neither the Series nor the WindowSet filter type, no query runs and an empty
        /// dictionary comes back. The series pass runs first, so a window set hidden through its
        /// series keeps that series result even if its own window set rule differs.
        /// </summary>
        internal static Dictionary<int, FilteringTypes> FilterOutSeriesWindowSeriesByCPFR(OnDemandConnection connection, DataProviderType? localDataProviderType, CentralizedProductFilterRuleSet cpfRuleSets)
        {
            var windowSetSeriesData = new List<WindowSetSeries>();
            var outWindowSetTypes = new Dictionary<int, FilteringTypes>();
            // One key object is reused for every lookup and refilled with SetData before each
            // DetermineObjectRuleFilterType call.
            var cpfProductGroupKey = new ProductGroupKey();
            var cpfFilterRuleType = FilteringTypes.Display;
            // Each pass runs only when the rule set's UsedFilterTypes flags include the matching
            // object type, so unused passes cost no rule lookups.
            var useRuleOnSeriesList = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Series, cpfRuleSets.UsedFilterTypes);
            var useRuleOnWindowSetList = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSet, cpfRuleSets.UsedFilterTypes);
            if (useRuleOnSeriesList || useRuleOnWindowSetList)
            {
                // The hash table is built on the shared rule set the first time it is needed and
                // then left in place for later calls.
                if (cpfRuleSets.FilterRulesHash.Count == 0)
                {
                    cpfRuleSets.BuildFilterRulesHashTable();
                }
                // The NOLOCK hint is added only when no local provider type is given; with a
                // provider type the query has no table hint.
                string noLockCommandText = localDataProviderType == null ? " with (NOLOCK)" : string.Empty;

                using (IDbCommand command = connection.Connection.CreateCommand())
                {
                    // Every row of WindowSets is read, with no WHERE clause, because both passes
                    // need the full window set to series mapping.
                    command.CommandText = "Select WS.WindowSetID, WS.SeriesID FROM WindowSets WS " + noLockCommandText;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Values go through ToString and int.Parse, so a NULL SeriesID or
                            // WindowSetID becomes an empty string and int.Parse throws
                            // FormatException.
                            windowSetSeriesData.Add(new WindowSetSeries
                            {
                                SeriesID = int.Parse(reader["SeriesID"].ToString()),
                                WindowSetID = int.Parse(reader["WindowSetID"].ToString()),
                            });
                        }
                    }
                }

                if (useRuleOnSeriesList)
                {
                    // Series IDs come from the pairs after de-duplication with
                    // WindowSetSeriesComparer, so each pair it treats as distinct gets its own
                    // series rule lookup.
                    foreach (var oSeriesNode in windowSetSeriesData.Distinct(new WindowSetSeriesComparer()).Select(windowSetSeries => new { seriesID = windowSetSeries.SeriesID }))
                    {
                        // The key is filled with the series ID only, without a window set ID, so
                        // the rule found applies to the series as a whole.
                        cpfProductGroupKey.SetData(LinkedObjectsForProductGroups.Series, null, null, oSeriesNode.seriesID, null);
                        cpfFilterRuleType = cpfRuleSets.DetermineObjectRuleFilterType(cpfProductGroupKey);
                        // Only Hide and Suppress lead to entries; Display is the default and adds
                        // nothing.
                        if (cpfFilterRuleType == FilteringTypes.Hide ||
                            cpfFilterRuleType == FilteringTypes.Suppress)
                            foreach (var windowSetID in windowSetSeriesData
                                .Where(oItem => oSeriesNode.seriesID == oItem.SeriesID)
                                .Select(oItem => oItem.WindowSetID))
                            {
                                // Every window set of a hidden series gets the series result: if
                                // series 7 owns window sets 3 and 5 and resolves to Hide, both 3
                                // and 5 map to Hide. Dictionary.Add throws ArgumentException if
                                // the same window set ID is added twice in this pass.
                                outWindowSetTypes.Add(windowSetID, cpfFilterRuleType);
                            }
                    }
                }

                if (useRuleOnWindowSetList)
                {
                    foreach (var oItem in windowSetSeriesData)
                    {
                        // The window set key carries both the series ID and the window set ID, so
                        // rules for a single window set can be matched.
                        cpfProductGroupKey.SetData(LinkedObjectsForProductGroups.WindowSet, null, null, oItem.SeriesID, oItem.WindowSetID);
                        cpfFilterRuleType = cpfRuleSets.DetermineObjectRuleFilterType(cpfProductGroupKey);
                        if (cpfFilterRuleType == FilteringTypes.Hide ||
                            cpfFilterRuleType == FilteringTypes.Suppress)
                        {
                            // The ContainsKey check keeps the series pass result and prevents Add
                            // from throwing on a window set that pass already recorded.
                            if (!outWindowSetTypes.ContainsKey(oItem.WindowSetID))
                            {
                                outWindowSetTypes.Add(oItem.WindowSetID, cpfFilterRuleType);
                            }
                        }
                    }
                }
            }
            return outWindowSetTypes;
        }

        /// <summary>
        /// Returns the Icon column for one window set, read through a parameter rather than string
        /// concatenation. The result is null when no row matches, when the column is NULL (DBNull
        /// cast with as gives null), or when the value is not a byte array.
        /// </summary>
        internal static byte[] GetWindowSetImage(IDbConnection Connection, int WSID, bool RemoteMode)
        {
            using (IDbCommand oCommand = Connection.CreateCommand())
            {
                var sCommand = "SELECT Icon FROM WindowSets ";
                if (RemoteMode)
                    sCommand += "WITH (NOLOCK) ";
                sCommand += "WHERE WindowSetID = @WindowSetID";
                oCommand.CommandText = sCommand;
                IDbDataParameter oIDParameter = oCommand.CreateParameter();
                oIDParameter.ParameterName = "@WindowSetID";
                oIDParameter.Value = WSID;
                oCommand.Parameters.Add(oIDParameter);
                return oCommand.ExecuteScalar() as byte[];
            }
        }

        /// <summary>
        /// Builds one RetailGroup node per row of RetailProductCategories, with translated name and
        /// image path and the given brand ID. Databases older than Ver_3_5_0_66 get an empty list
        /// and no query runs.
        /// </summary>
        internal static TreeNodeList GetProductCategoryNodes(IDbConnection connection, bool remoteMode, DBSchemaVersions schemaVersion, bool enableTranslator, Translator translator,
                                                    string configuratorImagesPath, int currentBrandID)
        {
            var retVal = new TreeNodeList();

            if (schemaVersion >= DBSchemaVersions.Ver_3_5_0_66)
            {
                var sCommand = "SELECT CategoryID, DisplayName, ImageLocation FROM RetailProductCategories ";
                if (remoteMode)
                {
                    sCommand += "WITH (NOLOCK) ";
                }
                // The ORDER BY always ends with DisplayName ASC; DisplayOrder is put in front of
                // it only from Ver_3_5_0_90 on.
                sCommand += "order by ";
                if (schemaVersion >= DBSchemaVersions.Ver_3_5_0_90)
                {
                    // Sorting the negated DisplayOrder descending gives ascending DisplayOrder
                    // with NULLs last: orders 1, 2 and NULL become -1, -2 and NULL, and SQL Server
                    // puts NULL last in a descending sort, so rows come out as 1, 2, NULL, with
                    // DisplayName breaking ties.
                    sCommand += " -DisplayOrder DESC,";
                }
                sCommand += " DisplayName ASC";

                using (var selectCommand = connection.CreateCommand())
                {
                    selectCommand.CommandText = sCommand;
                    selectCommand.CommandType = CommandType.Text;

                    using (var dataReader = selectCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var oNode = new NormalTreeNode();
                            oNode.ID = Convert.ToInt32(dataReader["CategoryID"]);
                            var oColumnValue = dataReader["DisplayName"];
                            // A NULL DisplayName leaves the node's DisplayName at its default;
                            // only non-NULL names go through Translate.
                            if (oColumnValue != System.DBNull.Value)
                            {
                                oNode.DisplayName = Translate(dataReader["DisplayName"].ToString(),
                                    TranslationTables.RetailProductCategories, oNode.ID.ToString(), "DisplayName",
                                    enableTranslator, translator);
                            }
                            oColumnValue = dataReader["ImageLocation"];
                            if (oColumnValue != DBNull.Value)
                            {
                                oNode.ImageRelativePath = Translate(dataReader["ImageLocation"].ToString(),
                                    TranslationTables.RetailProductCategories, oNode.ID.ToString(), "ImageLocation",
                                    enableTranslator, translator);
                                // When the translated image path has no file under
                                // configuratorImagesPath, the untranslated column value is used,
                                // so a translation that points to a missing image never replaces a
                                // working one.
                                if (!File.Exists(Path.Combine(configuratorImagesPath, oNode.ImageRelativePath)))
                                {
                                    oNode.ImageRelativePath = oColumnValue.ToString();
                                }
                            }
                            // Every category node gets the RetailGroup type and the caller's
                            // brand, whatever the row holds.
                            oNode.NodeType = TreeNodeType.RetailGroup;
                            oNode.BrandID = currentBrandID;

                            retVal.Add(oNode);
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Groups window set to category links by CategoryID; each list holds the tree ID and
        /// window set ID of every window set linked to that category. The inner join drops window
        /// sets with no category link. Databases older than Ver_3_5_0_66 get an empty dictionary.
        /// </summary>
        internal static Dictionary<int, List<RetailProductCategoryMapping>> GetRetailProductCategoryMappings(IDbConnection connection, bool remoteMode, DBSchemaVersions schemaVersion)
        {
            var retVal = new Dictionary<int, List<RetailProductCategoryMapping>>();

            if (schemaVersion >= DBSchemaVersions.Ver_3_5_0_66)
            {
                var sCommand = "SELECT WindowSets.TreeID, WindowSets.WindowSetID, WindowSetsToRetailProductCategories.CategoryID FROM WindowSets ";
                if (remoteMode)
                {
                    sCommand += "WITH (NOLOCK) ";
                }
                sCommand += "INNER JOIN WindowSetsToRetailProductCategories ";
                if (remoteMode)
                {
                    sCommand += "WITH (NOLOCK) ";
                }
                sCommand += "ON WindowSets.WindowSetID = WindowSetsToRetailProductCategories.WindowSetID ";

                using (var selectCommand = connection.CreateCommand())
                {
                    selectCommand.CommandText = sCommand;
                    selectCommand.CommandType = CommandType.Text;

                    using (var dataReader = selectCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            var mapping = new RetailProductCategoryMapping();
                            mapping.TreeID = Convert.ToInt32(dataReader["TreeID"]);
                            mapping.WindowSetID = Convert.ToInt32(dataReader["WindowSetID"]);
                            mapping.CategoryID = Convert.ToInt32(dataReader["CategoryID"]);
                            List<RetailProductCategoryMapping> mList;
                            // The first row for a category creates its list and later rows append
                            // to it, so a category linked to three window sets ends up with a list
                            // of three mappings.
                            if (!retVal.TryGetValue(mapping.CategoryID, out mList))
                            {
                                mList = new List<RetailProductCategoryMapping>();
                                retVal.Add(mapping.CategoryID, mList);
                            }
                            mList.Add(mapping);
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns true when any window set or quick code sits at the root, which is TreeID 0.
        /// Three counts are joined with UNION ALL, and the first nonzero count ends the read. From
        /// Ver_3_6_0_68 on, filtered window sets are left out of the WindowSets and QuickCode
        /// counts but not the FullyConfiguredQuickCodes count. A null filtered window set cache is
        /// filled here and handed back by ref for the caller to reuse.
        /// </summary>
        internal static bool IsWindowSetsQuickcodesAtRoot(IDbConnection Connection,
                                                 bool RemoteMode,
                                                 DBSchemaVersions dbSchema,
                                                 ClientInfo Client,
                                                 User.clsUser user,
                                                 WebConfiguratorContext currentContext,
                                                 ref HashSet<int> lFilteredWindowsCache,
                                                 CentralizedProductFilterRuleSet cpfrSet,
                                                 DataProviderType? ProviderType,
                                                 Data.Cache.FENMEROObjectCache cache,
                                                 DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // A null client is replaced so GetFilteredWindowsets always gets a ClientInfo.
            if (Client == null) Client = new ClientInfo();
            if (lFilteredWindowsCache == null) lFilteredWindowsCache = new HashSet<int>(GetFilteredWindowsets(new OnDemandConnection(Connection), ProviderType, Client, user, currentContext, dbSchema, cache, cacheSettings, cpfrSet));
            // The filtered IDs are joined into a comma list for NOT IN: the set {4, 9} becomes
            // "4,9" and then "not in (4,9)".
            string sIDs = String.Join(",", Array.ConvertAll(lFilteredWindowsCache.ToArray(), x => x.ToString()));
            //getting windowsets 
            using (Connection.CreateCommand())
            {
                string sCommand = "SELECT COUNT(TreeID) AS TreeIDCount FROM WindowSets ";
                if (RemoteMode)
                    sCommand += "WITH (NOLOCK) ";
                sCommand += "where TreeID = 0 ";
                if (dbSchema >= DBSchemaVersions.Ver_3_6_0_68)
                {
                    // The NOT IN clause is added only when the set is not empty, because "not in
                    // ()" is not valid SQL.
                    if (lFilteredWindowsCache.Count > 0)
                        sCommand = string.Concat(sCommand, " And WindowSetID not in (", sIDs, ")");
                }
                // Each SELECT returns exactly one count row, and in a UNION the column names come
                // from the first SELECT, so all three rows can be read as TreeIDCount.
                sCommand += "UNION ALL ";
                sCommand += "SELECT COUNT(TreeID) FROM QuickCode ";
                if (RemoteMode)
                    sCommand += "WITH (NOLOCK) ";
                sCommand += "where TreeID = 0 ";
                if (dbSchema >= DBSchemaVersions.Ver_3_6_0_68)
                {
                    if (lFilteredWindowsCache.Count > 0)
                        sCommand = string.Concat(sCommand, " And WindowSetID not in (", sIDs, ")");
                }

                sCommand += "UNION ALL ";

                #region Ticket 109378: Include FullyConfigureQuickCodes
                // Fully configured quick codes at the root also count as root content, but this
                // count takes no window set filter.
                sCommand += "SELECT COUNT(TreeID) FROM FullyConfiguredQuickCodes ";
                if (RemoteMode)
                    sCommand += "WITH (NOLOCK) ";
                sCommand += "where TreeID = 0";
                #endregion Ticket 109378: Include FullyConfigureQuickCodes

                using (var selectCommand = Connection.CreateCommand())
                {
                    selectCommand.CommandText = sCommand;
                    selectCommand.CommandType = CommandType.Text;
                    using (var dataReader = selectCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            //quickcode values are on root, no need to loop removes overhead
                            if (Convert.ToInt32(dataReader["TreeIDCount"]) > 0) return true;
                        }
                    }
                }
            }

            // Reached only when all three counts are zero.
            return false;
        }

        /// <summary>
        /// Returns the window sets of one tree that pass every per-user check, with their alternate
        /// name for the client when one exists. The cache key holds only the tree, locale and
        /// loadIcon, because restriction, security, filtering and product group checks run after
        /// the cached read and depend on the caller. Rows keep the fldOrder sequence of the cached
        /// query.
        /// </summary>
        internal static WindowSetImagesList GetWindowSetImages(int treeID, HashSet<int> restrictToWindowSetIDs, bool loadIcon, string securityXML,
            DataProviderType? localDataProviderType, OnDemandConnection connection, ParadigmPlusAppConfig appConfig, LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
            clsProductGroupsHelper productGroupHelper, Hashtable productGroups, ClientInfo client, User.clsUser user, WebConfiguratorContext currentContext, string businessSegmentCode,
            int brandID, bool enableTranslator, Translator translator, DBSchemaVersions dbSchema, ref HashSet<int> filteredWindowsCache,
            CentralizedProductFilterRuleSet cpfrSet, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            var retVal = new WindowSetImagesList();
            var cacheKey = string.Join(KeySeparator, "GetWindowSetImages", treeID, DataAccessStatic.GetLocaleCacheKey(enableTranslator, translator), loadIcon);
            var cachedResults = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree,
                cacheKey, () => { return GetWindowSetImagesUncached(treeID, loadIcon, localDataProviderType, connection, enableTranslator, translator, dbSchema); });
            // An empty tree returns before the alternate description and filtered window set work,
            // so a null filteredWindowsCache stays null in this case.
            if (cachedResults.Length == 0) return retVal;

            // This call runs before the null client is replaced, so a null client looks up
            // alternate descriptions under Guid.Empty.
            var oAltDescriptions = GetAltDescriptions(client == null ? Guid.Empty : client.ClientID, connection, dbSchema, localDataProviderType, cache, cacheSettings);

            if (client == null) client = new ClientInfo();
            var useProductGroupDates = appConfig != null && appConfig.UseProductGroupDates && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSet, usedProductGroupObjectFilterTypes);
            ProductGroupKey userProductGroupKey = null;
            var hiddenWindowSets = new ArrayList();
            // Without security XML nothing is hidden; with it, the hidden list is checked only
            // when ValidateSecurity returns false for ShowAllWindowset.
            var filterSecurity = true;
            if (!string.IsNullOrEmpty(securityXML))
            {
                hiddenWindowSets = GetHiddenWindowsets(securityXML);
                filterSecurity = UserSecurityParser.ValidateSecurity(securityXML, "ShowAllWindowset");
            }
            // The filtered window set set is computed only on first use and handed back by ref, so
            // recursive callers such as AddWindowSets query it once.
            if (filteredWindowsCache == null) filteredWindowsCache = GetFilteredWindowsets(connection, localDataProviderType, client, user, currentContext, dbSchema, cache, cacheSettings, cpfrSet);
            foreach (var wsImage in cachedResults)
            {
                // A null restriction set means every window set of the tree is a candidate.
                if (restrictToWindowSetIDs == null || restrictToWindowSetIDs.Contains(wsImage.WindowSetID))
                {
                    if (!filterSecurity)
                    {
                        if (HideThisNode(hiddenWindowSets, wsImage.WindowSetID.ToString()))
                        {
                            continue;
                        }
                    }
                    if (useProductGroupDates)
                    {
                        // The key is created once, on the first window set that needs it, and
                        // refilled for each later one.
                        if (userProductGroupKey == null) userProductGroupKey = new ProductGroupKey();
                        userProductGroupKey.SetData(LinkedObjectsForProductGroups.WindowSet, wsImage.WindowSetID);
                    }
                    if (!filteredWindowsCache.Contains(wsImage.WindowSetID))
                    {
                        // The product group check runs only when dates are in use, thanks to
                        // short-circuit evaluation, and only a Display result keeps the window
                        // set. The null argument is cast to ProductGroupInterface to select that
                        // overload.
                        if (!useProductGroupDates || productGroupHelper.GetObjectFilterType(productGroups, userProductGroupKey, client.ClientID, businessSegmentCode, (ProductGroupInterface)null) == FilteringTypes.Display)
                        {
                            var wi = new WindowSetImages();
                            wi.WindowSetID = wsImage.WindowSetID;
                            wi.BrandID = brandID;
                            wi.Order = wsImage.Order;
                            wi.InfoLinkIconURL = wsImage.InfoLinkIconURL;
                            wi.InfoLinkToolTipMessage = wsImage.InfoLinkToolTipMessage;
                            wi.InfoLinkURL = wsImage.InfoLinkURL;
                            // ImageBytes can be set only when the cached query ran with loadIcon,
                            // which is part of the cache key, so icon and icon-free rows never
                            // mix.
                            if (loadIcon && wsImage.ImageBytes != null)
                            {
                                wi.Image = new MemoryStream(wsImage.ImageBytes);
                            }
                            // FirstOrDefault scans the whole alternate description list for each
                            // window set, and a match overrides the translated name.
                            var oAltDescription = oAltDescriptions.FirstOrDefault(x => x.WindowSetID == wi.WindowSetID);
                            if (oAltDescription != null)
                            {
                                wi.Name = oAltDescription.AlternateWSName;
                            }
                            else
                            {
                                wi.Name = wsImage.Name;
                            }
                            retVal.Add(wi);
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Reads every window set of one tree in fldOrder order, with translated names, optional
        /// icons, and info links from Ver_3_5_0_66 on; the array it returns is what
        /// GetWindowSetImages caches.
        /// </summary>
        internal static CachedWindowSetImage[] GetWindowSetImagesUncached(int treeID, bool loadIcon, DataProviderType? localDataProviderType, OnDemandConnection connection,
            bool enableTranslator, Translator translator, DBSchemaVersions dbSchema)
        {
            var images = new List<CachedWindowSetImage>();
            var sCommand = new StringBuilder("select WindowSetID,DispName,fldOrder");
            if (loadIcon)
            {
                sCommand.Append(",Icon");
            }
            if (dbSchema >= DBSchemaVersions.Ver_3_5_0_66)
            {
                // The extra info link columns selected here are read back per row by AddInfoLinks
                // under the same schema check.
                sCommand.Append(AddInfoLinksSelect());
            }
            sCommand.Append(" from WindowSets ");
            sCommand.AppendWithNoLock(localDataProviderType);
            // treeID is appended as an integer value rather than passed as a parameter.
            sCommand.Append("WHERE TreeID = ").Append(treeID);
            sCommand.Append(" ORDER BY fldOrder");
            using (var selectCommand = connection.Connection.CreateCommand())
            {
                selectCommand.CommandText = sCommand.ToString();
                selectCommand.CommandType = CommandType.Text;
                using (var dataReader = selectCommand.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        var wsImage = new CachedWindowSetImage();
                        wsImage.WindowSetID = Convert.ToInt32(dataReader["WindowSetID"]);
                        if (dbSchema >= DBSchemaVersions.Ver_3_5_0_66)
                        {
                            AddInfoLinks(wsImage, dataReader, TranslationTables.WindowSets, wsImage.WindowSetID.ToString(), enableTranslator, translator);
                        }
                        if (loadIcon)
                        {
                            var iconValue = dataReader["Icon"];
                            // A NULL icon leaves ImageBytes unset, which GetWindowSetImages checks
                            // before building a stream.
                            if (iconValue != System.DBNull.Value)
                            {
                                wsImage.ImageBytes = (byte[])iconValue;
                            }
                        }
                        var oValue = dataReader["fldOrder"];
                        // A NULL fldOrder leaves Order at its default.
                        if (oValue != System.DBNull.Value)
                        {
                            wsImage.Order = Convert.ToInt32(oValue);
                        }
                        wsImage.Name = dataReader["dispname"].ToString();
                        // The raw DispName is replaced by its translation from the WindowSets
                        // table under the "DispName" field.
                        wsImage.Name = Translate(wsImage.Name, TranslationTables.WindowSets, wsImage.WindowSetID.ToString(), "DispName", enableTranslator, translator);
                        images.Add(wsImage);
                    }
                }
            }
            return images.ToArray();
        }

        /// <summary>
        /// Checks an exact, case-sensitive string match of the node name against each entry of the
        /// list; an empty list returns false.
        /// </summary>
        internal static bool HideThisNode(ArrayList HiddenNodes, string NodeName)
        {
            foreach (string node in HiddenNodes)
            {
                if (node == NodeName)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Collects window set IDs, as strings, from the Windowsets children of the first child of
        /// Configurators whose first attribute value is "ParadigmPlus". LoadXml throws XmlException
        /// on malformed input.
        /// </summary>
        internal static ArrayList GetHiddenWindowsets(string SecurityXML)
        {
            var oHiddenList = new ArrayList();
            var Wdocument = new XmlDocument();
            // With no resolver, external DTDs and entity references in the security XML are not
            // fetched.
            Wdocument.XmlResolver = null;
            Wdocument.LoadXml(SecurityXML);
            var configuratorList = Wdocument.DocumentElement.SelectSingleNode("Configurators");
            if (configuratorList != null)
            {
                foreach (XmlNode n in configuratorList.ChildNodes)
                {
                    var ct = GetAttrValue(n, 0);
                    if (ct == "ParadigmPlus")
                    {
                        var WSList = n.SelectSingleNode("Windowsets");
                        // Either branch leaves the loop at the first ParadigmPlus configurator, so
                        // later configurators of that kind are never read.
                        if (WSList == null)
                            break;
                        else
                        {
                            foreach (XmlNode n2 in WSList.ChildNodes)
                            {
                                var wsID = GetAttrValue(n2, 0);
                                oHiddenList.Add(wsID);
                            }
                        }
                        break;
                    }
                }
            }
            return oHiddenList;
        }

        /// <summary>
        /// Adds window set child nodes, in fldOrder order, under a tree node and then recurses into
        /// the children whose NodeType is Normal. The filtered window set cache is shared by ref
        /// across the whole recursion, so it is computed once. Children already on the parent are
        /// kept; new window set nodes are appended after them.
        /// </summary>
        internal static void AddWindowSets(NormalTreeNode parent, HashSet<int> restrictToWindowSetIDs, ParadigmPlusAppConfig appConfig, LinkedObjectsForProductGroupsFlags usedProductGroupObjectFilterTypes,
            int BrandID, clsProductGroupsHelper productGroupHelper, Hashtable productGroups, ClientInfo client, User.clsUser user, WebConfiguratorContext currentContext,
            string businessSegmentCode, string securityXML, DataProviderType? localDataProviderType, OnDemandConnection connection,
            bool enableTranslator, Translator translator, DBSchemaVersions dbSchema, ref HashSet<int> filteredWindowsCache,
            CentralizedProductFilterRuleSet cpfrSet, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (client == null) client = new ClientInfo();
            // Icons are not loaded (loadIcon is false), since tree nodes need only IDs and names.
            var wsImages = GetWindowSetImages(parent.ID, restrictToWindowSetIDs, false, securityXML, localDataProviderType,
                connection, appConfig, usedProductGroupObjectFilterTypes, productGroupHelper, productGroups, client, user, currentContext, businessSegmentCode,
                BrandID, enableTranslator, translator, dbSchema, ref filteredWindowsCache, cpfrSet, cache, cacheSettings);
            if (parent.Children == null)
            {
                parent.Children = new ArrayList();
            }
            var useProductGroupDates = appConfig != null && appConfig.UseProductGroupDates && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSet, usedProductGroupObjectFilterTypes);

            ProductGroupKey userProductGroupKey = null;
            foreach (var wsImage in wsImages)
            {
                var child = new WindowSetTreeNode();
                child.WindowSetID = wsImage.WindowSetID;
                child.DisplayName = wsImage.Name;
                child.ID = wsImage.WindowSetID;
                child.BrandID = BrandID;
                FilteringTypes userWindowSetType;
                // With product group dates the filter type is computed again with the node passed
                // to the helper; without them the node gets Display and no active product group.
                if (useProductGroupDates)
                {
                    if (userProductGroupKey == null) userProductGroupKey = new ProductGroupKey();
                    userProductGroupKey.SetData(LinkedObjectsForProductGroups.WindowSet, wsImage.WindowSetID);
                    userWindowSetType = productGroupHelper.GetObjectFilterType(productGroups, userProductGroupKey, client.ClientID, businessSegmentCode, child);
                }
                else
                {
                    child.ActiveProductGroup = null;
                    userWindowSetType = FilteringTypes.Display;
                }
                child.FilterType = userWindowSetType;
                parent.Children.Add(child);
            }

            // The loop walks all children, the new window set nodes included, but recurses only
            // into those whose NodeType is Normal.
            foreach (TreeNode child in parent.Children)
            {
                if (child.NodeType == TreeNodeType.Normal)
                {
                    AddWindowSets((NormalTreeNode)child, restrictToWindowSetIDs, appConfig, usedProductGroupObjectFilterTypes, BrandID, productGroupHelper, productGroups, client, user, currentContext,
                        businessSegmentCode, securityXML, localDataProviderType, connection, enableTranslator, translator, dbSchema, ref filteredWindowsCache, cpfrSet, cache, cacheSettings);
                }
            }
        }

        /// <summary>
        /// Returns the tree IDs that hold matching window sets. With allWindowSets or a null
        /// restriction, that is every tree with any window set; otherwise it is trees with at least
        /// one window set in the set, or with excludeWindowSets, trees with at least one not in it.
        /// With maps (1→10), (2→10) and (3→20) and the set {1}, including gives {10} and excluding
        /// gives {10, 20}.
        /// </summary>
        internal static HashSet<int> GetIncludedTreeIDs(HashSet<int> restrictToWindowSetIDs, bool allWindowSets, DataProviderType? localDataProviderType, OnDemandConnection connection, bool excludeWindowSets,
            FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // The key is fixed, so one cached map of every window set to its tree serves all
            // callers, and each call's filter runs on that map.
            var cacheKey = "IncludedTreeIDs";
            var allWindowSetToTreeIDMaps = RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree,
                   cacheKey, () =>
                   {
                       var commandText = new StringBuilder();
                       commandText.Append("select WindowSetID, TreeID from WindowSets");
                       commandText.AppendWithNoLock(localDataProviderType);
                       var windowSetToTreeIDMaps = new List<Tuple<int, int>>();
                       using (IDbCommand command = connection.Connection.CreateCommand())
                       {
                           command.CommandText = commandText.ToString();
                           using (var reader = command.ExecuteReader())
                           {
                               while (reader.Read())
                               {
                                   // GetInt32 needs non-NULL integer values in both columns:
                                   // column 0 is WindowSetID and column 1 is TreeID.
                                   windowSetToTreeIDMaps.Add(new Tuple<int, int>(reader.GetInt32(0), reader.GetInt32(1)));
                               }
                           }
                       }
                       return windowSetToTreeIDMaps;
                   });
            var includedTreeIDs = new HashSet<int>();
            if (!allWindowSets && restrictToWindowSetIDs != null)
            {
                if (excludeWindowSets)
                {
                    foreach (var map in allWindowSetToTreeIDMaps)
                    {
                        if (!restrictToWindowSetIDs.Contains(map.Item1))
                        {
                            includedTreeIDs.Add(map.Item2);
                        }
                    }
                }
                else
                {
                    foreach (var map in allWindowSetToTreeIDMaps)
                    {
                        if (restrictToWindowSetIDs.Contains(map.Item1))
                        {
                            includedTreeIDs.Add(map.Item2);
                        }
                    }
                }
            }
            else
            {
                foreach (var map in allWindowSetToTreeIDMaps)
                {
                    includedTreeIDs.Add(map.Item2);
                }
            }
            return includedTreeIDs;
        }

        /// <summary>
        /// Runs a caller-supplied query whose first column must be an integer window set ID, and
        /// caches the result under the query text. A null or empty query returns null rather than
        /// an empty set. In GetWindowSetImages and GetIncludedTreeIDs a null restriction means no
        /// restriction, while an empty set would match nothing.
        /// </summary>
        internal static HashSet<int> RunInclusionsQuery(string query, OnDemandConnection connection, FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (string.IsNullOrEmpty(query))
            {
                return null;
            }
            // The full query text is part of the key, so each distinct query is cached on its own.
            var cacheKey = string.Join(KeySeparator, "IncludedWindowSetIDs", query);
            return RunCachedLookup(cache, cacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.ProductTree,
                cacheKey, () =>
                {
                    var includedWindowSetIDs = new HashSet<int>();
                    using (IDbCommand command = connection.Connection.CreateCommand())
                    {
                        command.CommandText = query;
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                includedWindowSetIDs.Add(reader.GetInt32(0));
                            }
                        }
                    }
                    return includedWindowSetIDs;
                });
        }
    }
}
