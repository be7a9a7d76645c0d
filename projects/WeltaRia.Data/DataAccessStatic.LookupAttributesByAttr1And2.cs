/*
 * Reads attribute values, grille apps and grille patterns from the database.
 * LookupAttributesByAttr1And2 returns Attr3-to-value pairs for one group and two key strings, and
 * the attribute table format picks the table, the parameter string types and whether an
 * effective-date filter applies. GetGrilleApp and GetGrillePattern follow the same steps. They
 * work out which product group and centralized rule filters apply, try the per-brand PK cache
 * found through GetPKDataCache, and read one row by ID if the cache has no entry. They then set
 * the filter type and load questions from the cache, the database or an embedded resource. When
 * caching is allowed they store a clone, update hit and miss counters and MRU numbers on the
 * shared PKDataCache, and run least-recently-used eviction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using WeltaRia.Data.Cache;
using AttributesTableFormat = WeltaRia.AttributesTableFormat;
using ParadigmPlus = WeltaRia;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        #region Lookup attributes by Attr1 and Attr2

        // efficiently get the set of matching attributes for the specified attribute attr1 and attr2 search strings
        internal static IDictionary<string, string> LookupAttributesByAttr1And2(string attr1, string attr2, int groupID, IDbConnection connection, DBSchemaVersions schemaVersion,
            DateTime effectiveDate, WeltaRia.Data.Cache.FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            // Keys are Attr3 values. Only the first row seen for each key is kept, so row order
            // decides which value wins.
            var result = new Dictionary<string, string>();

                // The returned format drives three later choices: the table name, Unicode or ANSI
                // parameters, and whether the effective-date clause and its parameter are used.
                var tableFormat = GetAttributeTableFormat(connection, AttributesTableType.FailOverToOldFormat, groupID, schemaVersion, cache, cacheSettings);
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandType = CommandType.Text;
                    // The {0} placeholder is filled with the table name below. The search values
                    // are bound as parameters, not concatenated into the text.
                    string qry = "SELECT Attr3,AttrValue FROM {0} WHERE GroupID = @GroupID AND Attr1 = @Attr1 AND Attr2 = @Attr2";
                    // The date clause applies only to the old format from schema version 2 on.
                    // Rows with a null EffectiveDate are also accepted; where they sort among
                    // dated rows follows the database's null ordering. Sorting newest first makes
                    // the first row per Attr3 the latest one in effect on effectiveDate.
                    if ((int)schemaVersion >= 2 && (tableFormat == AttributesTableFormat.OldFormat))
                    {
                        qry += " AND (EffectiveDate <= @EffectiveDate OR EffectiveDate is null) ORDER BY EffectiveDate DESC";
                    }
                    if (tableFormat == AttributesTableFormat.NewFormat)
                    {
                        // The new format lives in a separate AttributesN table with the same
                        // column names used by this query.
                        qry = string.Format(qry, "AttributesN");
                    }
                    else
                    {
                        qry = string.Format(qry, "Attributes");
                    }
                    cmd.CommandText = qry;
                    // GroupID is bound in both formats because it appears in the base WHERE
                    // clause.
                    DBFactory.AddParameterInt32(cmd, "@GroupID", groupID);
                    if (tableFormat == AttributesTableFormat.NewFormat)
                    {
                        // A null attr1 or attr2 is sent as an empty string, so a null search
                        // matches rows whose column is empty rather than binding a null. Values
                        // are bound with a length of 254.
                        DBFactory.AddParameterUnicodeString(cmd, "@Attr1", attr1 ?? string.Empty, 254, false);
                        DBFactory.AddParameterUnicodeString(cmd, "@Attr2", attr2 ?? string.Empty, 254, false);
                    }
                    else
                    {
                        // The old format binds ANSI strings, while the new format binds Unicode
                        // ones, each matching its table's columns.
                        DBFactory.AddParameterAnsiString(cmd, "@Attr1", attr1 ?? string.Empty, 254, false);
                        DBFactory.AddParameterAnsiString(cmd, "@Attr2", attr2 ?? string.Empty, 254, false);
                        // This test must stay in step with the one that appends the date clause:
                        // both require schema version 2 or later, and this one sits in the
                        // old-format branch. If they differ, the command has a missing or an
                        // unused @EffectiveDate.
                        if ((int)schemaVersion >= 2)
                        {
                            DBFactory.AddParameterDate(cmd, "@EffectiveDate", effectiveDate);
                        }
                    }

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Columns are read by ordinal, in SELECT order: 0 is Attr3 and 1 is
                            // AttrValue.
                            object attr3Obj = reader[0];
                            object attrValueObj = reader[1];
                            // Rows with a null key or a null value are skipped, so they never
                            // reach the dictionary.
                            if (attr3Obj != DBNull.Value && attrValueObj != DBNull.Value)
                            {
                                string attr3 = attr3Obj.ToString();
                                // Example with date ordering: rows (Color, Red) with a later
                                // effective date and (Color, Blue) with an earlier one arrive Red
                                // first, so the result holds Color=Red and Blue is ignored.
                                if (!result.ContainsKey(attr3))
                                {
                                    result[attr3] = attrValueObj.ToString();
                                }
                            }
                        }
                    }
                }
            // When no row matches, this is an empty dictionary, not null.
            return result;
        }
        #endregion

        /// <summary>
        /// Returns the cached data for the given brand, or null when there is no cache object or
        /// that brand has no entry. Callers treat null as "no PK caching for this brand".
        /// </summary>
        internal static PKCachedData GetPKDataCache(PKDataCache PKDataCache, int CurrentBrandID)
        {
            PKCachedData pkDataCache = null;
            if (PKDataCache != null && PKDataCache.BrandCache.ContainsKey(CurrentBrandID))
            {
                pkDataCache = PKDataCache.BrandCache[CurrentBrandID];
            }
            return pkDataCache;
        }

        /// <summary>
        /// Returns the grille app with ID GAI, or null when neither the cache nor the GrilleApp
        /// table has it. In order it reads from the cache or the database, fills properties, sets
        /// FilterType and Visible, and loads or refreshes the questions; on a database read it then
        /// stores a clone in the brand cache.
        /// </summary>
        internal static AGrilleApp GetGrilleApp(
            int GAI,
            int WID,
            int WSID,
            ParadigmPlusAppConfig AppConfig,
            LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes,
            PKDataCache PKDataCache,
            IDataAccess DataAccess,
            DBSchemaVersions SchemaVersion,
            OnDemandConnection OnDemandConnection,
            bool EnableTranslator,
            ParadigmPlus.Translator Translator,
            clsProductGroupsHelper ProductGroupHelper,
            Guid ClientID,
            string BusinessSegmentCode,
            PKDataMethods PKDataMethod,
            bool RemoteMode,
            ConfigNameValue ConfigNameValues,
            string UserSecurityXML,
            ClientInfo ClientInfo,
            ParadigmPerformanceList PerformanceData,
            Hashtable PropertyBag,
            DataProviderType? LocalDataProviderType,
            CentralizedProductFilterRuleSet cpfRuleSets)
        {
            AGrilleApp result = null;
            // Product group filtering needs an AppConfig with UseProductGroupDates. Otherwise
            // productGroupHash starts as null and both product-group flags below are false, so
            // their SetData calls never run.
            bool productGroupHashInit = (AppConfig != null && AppConfig.UseProductGroupDates);
            ProductGroupKey productGroupHash = productGroupHashInit ? new ProductGroupKey() : null;
            // The object-level flag tests the combined WSID, GAI and WID filter type; the second
            // flag tests the GAI-only filter type. Both are read from
            // UsedProductGroupObjectFilterTypes.
            bool grilleAppIDProductGroupEnabled = productGroupHashInit && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WSIDAndGAIAndWID, UsedProductGroupObjectFilterTypes);
            bool qsIDProductGroupEnabled = productGroupHashInit && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleAppID, UsedProductGroupObjectFilterTypes);
            // determine if RuleSet filtering is enabled for grilleapp and qs
            bool grilleAppIDProductRuleEnabled = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.HierarchyToGrilleAppID, cpfRuleSets.UsedFilterTypes);
            // Each rule flag requires a non-empty rule set and tests a different filter type
            // recorded in the rule set's UsedFilterTypes.
            bool wsIDGrilleAppIDProductRuleEnabled = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.VendorSubdivisionToGrilleAppID, cpfRuleSets.UsedFilterTypes);
            bool grilleAppIDQSProductRuleEnabled = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.HierarchyToGrilleAppIDAndQS, cpfRuleSets.UsedFilterTypes);
            bool wsIDGrilleAppIDQSProductRuleEnabled = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.VendorSubdivisionToGrilleAppIDAndQS, cpfRuleSets.UsedFilterTypes);

            // productGroupHash is passed by ref, so this call can replace it. The rule branches
            // below use whatever hash it leaves, even when productGroupHashInit was false.
            if (grilleAppIDProductRuleEnabled || wsIDGrilleAppIDProductRuleEnabled || grilleAppIDQSProductRuleEnabled || wsIDGrilleAppIDQSProductRuleEnabled)
            {
                BuildProductFilterRulesHash(ref cpfRuleSets, ref productGroupHash);
            }

            // First check the cache
            var pkDataCache = GetPKDataCache(PKDataCache, DataAccess.CurrentBrandID);
            // While DataAccess.CreatingPKCache is set the cache is bypassed, so cache building
            // always reads the database. A hit needs a brand cache that already contains GAI.
            var useCache = !DataAccess.CreatingPKCache && (pkDataCache != null) && pkDataCache.GrilleAppCacheClass.ContainsClass(GAI);

            if (useCache)
            {
                // The caller gets the object returned by Clone(DataAccess) rather than the cached
                // entry itself.
                result = pkDataCache.GrilleAppCacheClass[GAI].GrilleApp.Clone(DataAccess);
                PKDataCache.GrilleAppHits++;
                // Stamping the entry with the current MRU number marks it as recently used for
                // later least-recently-used eviction.
                pkDataCache.GrilleAppCacheClass[GAI].MRUNumber = PKDataCache.CurrentGrilleAppMRUNumber;
                LogPKCacheHitOrMiss(PKDLLTypes.GrilleApp, GAI.ToString(), true, result, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions, pkDataCache.GrilleAppCacheClass[GAI].MRUNumber);
            }
            else
            {
                // Second check the database
                string query = "SELECT DisplayName,BarThickness,ExteriorOffset,InteriorOffset,InternalOffset,LightSpeedOffsetHead,LightSpeedOffsetSide,MinDistance,TDL,Moniker,GrilleAppOrder";
                // The help columns exist only from schema version 10. SchemaVersion is also passed
                // to CreateGrilleAppFromDataReader so it reads the same set of columns.
                if (SchemaVersion >= DBSchemaVersions._10)
                {
                    query += ",HelpImage,HelpDescription";
                }
                query += " FROM GrilleApp ";
                if (RemoteMode)
                {
                    // WITH (NOLOCK) is a SQL Server table hint that reads without shared locks, so
                    // remote-mode reads may see uncommitted rows.
                    query += "WITH (NOLOCK) ";
                }
                query += "WHERE GAI = @GrilleAppID";

                using (IDbCommand cmd = OnDemandConnection.Connection.CreateCommand())
                {
                    // Query the DB
                    cmd.CommandText = query;
                    cmd.CommandType = CommandType.Text;
                    // ---- parameters ----
                    IDbDataParameter param = cmd.CreateParameter();
                    param.ParameterName = "@GrilleAppID";
                    param.DbType = DbType.Int32;
                    param.Value = GAI;
                    cmd.Parameters.Add(param);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        // Only the first row is used. If there is none, result stays null and the
                        // method returns null with no caching and no miss counted.
                        if (reader.Read())
                        {
                            result = CreateGrilleAppFromDataReader(GAI, reader, false, SchemaVersion, DataAccess, EnableTranslator, Translator, false);
                            if (pkDataCache != null)
                            {
                                // The miss is logged only when this brand has a cache.
                                LogPKCacheHitOrMiss(PKDLLTypes.GrilleApp, GAI.ToString(), false, result, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions);
                            }
                        }
                    }
                }
            }

            if (result != null)
            {
                // DataAccess must also implement IAppDataAccess; otherwise this cast throws
                // InvalidCastException.
                FillGrilleAppProperties(result, (IAppDataAccess)DataAccess);
                FilteringTypes filterType = FilteringTypes.FilterTypeNoFilter;

                // Set the object's product group: Used for user interface, has no filtering implications
                result.ActiveProductGroup = null;
                // The combined WSID/WID/GAI product group is checked first. The GAI-only group is
                // consulted only if that check left no filter.
                if (grilleAppIDProductGroupEnabled)
                {
                    productGroupHash.SetData(LinkedObjectsForProductGroups.WSIDAndGAIAndWID, WSID, WID, GAI);
                    filterType = ProductGroupHelper.GetObjectFilterType(DataAccess.ProductGroups, productGroupHash, ClientID, BusinessSegmentCode, result);
                }
                if (qsIDProductGroupEnabled && (filterType == FilteringTypes.FilterTypeNoFilter))
                {
                    productGroupHash.SetData(LinkedObjectsForProductGroups.GrilleAppID, GAI);
                    filterType = ProductGroupHelper.GetObjectFilterType(DataAccess.ProductGroups, productGroupHash, ClientID, BusinessSegmentCode, result);
                }

                // Centralized product filtering rules
                if (grilleAppIDProductRuleEnabled)
                {
                    // The hierarchy rule result overwrites any filter type set by the
                    // product-group checks above.
                    productGroupHash.SetData(LinkedObjectsForProductGroups.HierarchyTypeLine);
                    filterType = cpfRuleSets.DetermineObjectRuleFilterType(productGroupHash);
                }
                // The WS-and-GAI rule is consulted only while the current result is no filter or
                // allow; any other earlier result stands.
                if ((filterType == FilteringTypes.FilterTypeNoFilter || filterType == FilteringTypes.FilterTypeAllow) && wsIDGrilleAppIDProductRuleEnabled)
                {
                    // Only the fifth argument, the GAI, is supplied for this key type; the other
                    // positions are null.
                    productGroupHash.SetData(LinkedObjectsForProductGroups.WSAndGAI, null, null, null, result.GAI);
                    filterType = cpfRuleSets.DetermineObjectRuleFilterType(productGroupHash);
                }

                result.FilterType = filterType;
                // Visible is set to true whatever the filter type; the restriction is carried only
                // by FilterType.
                result.Visible = true;

                // A cached clone already carries its questions, so only their product groups are
                // reloaded for this call's WID, WSID, rule sets and parent filter type.
                if (useCache)
                {
                    LoadGrilleQuestionProductGroups(
                        result.Questions,
                        WID,
                        WSID,
                        result.GAI,
                        true,
                        productGroupHashInit,
                        productGroupHash,
                        ProductGroupHelper,
                        UsedProductGroupObjectFilterTypes,
                        DataAccess.ProductGroups,
                        ClientID,
                        BusinessSegmentCode,
                        cpfRuleSets,
                        result.FilterType);
                }
                else
                {
                    if (PKDataMethod == PKDataMethods.Database)
                    {
                        // Questions are read with the same product group and rule settings, and
                        // with result.FilterType as the parent filter. Default answers are then
                        // applied from the app's typed config.
                        result.Questions = GetGrilleAppQuestions(
                            result.GAI,
                            WID,
                            WSID,
                            productGroupHashInit,
                            productGroupHash,
                            OnDemandConnection.Connection,
                            UsedProductGroupObjectFilterTypes,
                            ProductGroupHelper,
                            ClientID,
                            BusinessSegmentCode,
                            DataAccess.ProductGroups,
                            SchemaVersion,
                            EnableTranslator,
                            Translator,
                            RemoteMode,
                            LocalDataProviderType,
                            cpfRuleSets,
                            result.FilterType);
                        SetDefaultAnswer(result.Questions, result.ParadigmPlusAppConfigTyped);
                    }
                    else if (PKDataMethod == PKDataMethods.InjectedWithDatabaseFallback)
                    {
                        // The resource is looked up in the assembly that defines the result's
                        // runtime type. If it is found, the deserialized questions replace
                        // result.Questions. If not, InitDatabaseObjects(WID) is the database
                        // fallback.
                        Stream MyResourceStream = ExtractResource("Injected.bin", Assembly.GetAssembly(result.GetType()));
                        if (MyResourceStream != null)
                        {
                            var gawrapper = new GrilleAppDataWrapper();
                            gawrapper.LoadBinarySerialization(MyResourceStream, null);
                            MyResourceStream.Dispose();
                            result.Questions = gawrapper.Questions;
                            SetDefaultAnswer(result.Questions, result.ParadigmPlusAppConfigTyped);
                        }
                        else
                        {
                            result.InitDatabaseObjects(WID);
                        }
                        // Product groups are loaded for the questions in both the resource and the
                        // fallback branch.
                        LoadGrilleQuestionProductGroups(result.Questions, WID, WSID, result.GAI, true, productGroupHashInit, productGroupHash, ProductGroupHelper, UsedProductGroupObjectFilterTypes, DataAccess.ProductGroups, ClientID, BusinessSegmentCode, cpfRuleSets, result.FilterType);
                    }
                    else
                    {
                        // Any other PKDataMethod value throws here, so nothing is cached for it.
                        throw new Exception("ERROR - no DB method? " + PKDataMethod.ToString());
                    }

                    // Cache the results, if applicable
                    if (!DataAccess.CreatingPKCache && (pkDataCache != null) && (AppConfig != null) && !PKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.GrilleApp))
                    {
                        // The enclosing test allows caching only when not building the cache, when
                        // a brand cache and an AppConfig exist, and when GrilleApp is not
                        // excluded. A miss is counted whenever that test passes, even with a limit
                        // of 0, which only stops the add.
                        if (PKDataCache.GrilleAppLimit > 0)
                        {
                            var MRUNumber = PKDataCache.CurrentGrilleAppMRUNumber;
                            // Reaching this point means ContainsClass(GAI) was false earlier,
                            // because useCache was false while CreatingPKCache was false and
                            // pkDataCache was set. The entry stores the object returned by
                            // result.Clone(), not result itself.
                            pkDataCache.GrilleAppCacheClass.Add(GAI, new GrilleAppCacheInfo((AGrilleApp)result.Clone(), Assembly.GetAssembly(result.GetType()), MRUNumber, GAI, DataAccess.CurrentBrandID));
                            LogPKCacheClassAdd(PKDLLTypes.GrilleApp, GAI.ToString(), result, AppConfig, DataAccess.CurrentBrandID, MRUNumber);
                            // The entry is also listed in AllCachedGrilleApps. Eviction runs after
                            // the add, so the limit check counts the new entry.
                            PKDataCache.AllCachedGrilleApps.Add(pkDataCache.GrilleAppCacheClass[GAI]);
                            PKDataCache.EvictLeastRecentlyUsedGrilleApps();
                        }
                        PKDataCache.GrilleAppMisses++;
                    }
                }
            }
            // Null when the ID was found in neither the cache nor the database.
            return result;
        }

        /// <summary>
        /// Returns the grille pattern with ID GPI, following the same cache, database, filtering,
        /// questions and caching steps as GetGrilleApp. Product groups come from the ProductGroups
        /// argument, two rule flags are checked, and question product groups are loaded without
        /// rule sets.
        /// </summary>
        internal static AGrillePattern GetGrillePattern(
            int GPI,
            int WID,
            int WSID,
            ParadigmPlusAppConfig AppConfig,
            LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes,
            IDataAccess DataAccess,
            PKDataCache PKDataCache,
            DBSchemaVersions SchemaVersion,
            bool RemoteMode,
            OnDemandConnection OnDemandConnection,
            bool EnableTranslator,
            ParadigmPlus.Translator Translator,
            ConfigNameValue ConfigNameValues,
            string UserSecurityXML,
            ClientInfo ClientInfo,
            ParadigmPerformanceList PerformanceData,
            Hashtable PropertyBag,
            clsProductGroupsHelper ProductGroupHelper,
            Hashtable ProductGroups,
            Guid ClientID,
            string BusinessSegmentCode,
            PKDataMethods PKDataMethod,
            DataProviderType? LocalDataProviderType,
            CentralizedProductFilterRuleSet cpfRuleSets)
        {
            AGrillePattern result = null;
            // As in GetGrilleApp, productGroupHash is null unless AppConfig enables product group
            // dates, and then both product-group flags are false.
            bool productGroupHashInit = (AppConfig != null && AppConfig.UseProductGroupDates);
            ProductGroupKey productGroupHash = productGroupHashInit ? new ProductGroupKey() : null;
            // One flag tests the combined WSID, GPI and WID filter type; the other tests the
            // GPI-only filter type.
            bool grillePatternIDProductGroupEnabled = productGroupHashInit && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WSIDAndGPIAndWID, UsedProductGroupObjectFilterTypes);
            bool qsIDProductGroupEnabled = productGroupHashInit && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrillePatternID, UsedProductGroupObjectFilterTypes);

            // determine if RuleSet filtering is enabled for grillepattern and qs
            bool grillePatternIDProductRuleEnabled = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.HierarchyToGrillePatternID, cpfRuleSets.UsedFilterTypes);
            // Both rule flags need a non-empty rule set. The second tests the vendor workplace
            // version filter type.
            bool wsIDVersionGrillePatternIDProductRuleEnabled = cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.VendorWorkplaceVersionToGrillePatternID, cpfRuleSets.UsedFilterTypes);
            if (grillePatternIDProductRuleEnabled || wsIDVersionGrillePatternIDProductRuleEnabled)
            {
                // productGroupHash may be replaced through the ref argument before the rule
                // branches use it.
                BuildProductFilterRulesHash(ref cpfRuleSets, ref productGroupHash);
            }

            // First check the cache
            var pkDataCache = GetPKDataCache(PKDataCache, DataAccess.CurrentBrandID);
            // The cache is bypassed while building it; a hit needs this brand's cache to contain
            // GPI.
            var useCache = !DataAccess.CreatingPKCache && (pkDataCache != null) && pkDataCache.GrillePatternCacheClass.ContainsClass(GPI);

            if (useCache)
            {
                result = pkDataCache.GrillePatternCacheClass[GPI].GrillePattern.Clone(DataAccess);
                PKDataCache.GrillePatternHits++;
                // Refreshing the MRU number keeps a hit entry from being evicted as least recently
                // used.
                pkDataCache.GrillePatternCacheClass[GPI].MRUNumber = PKDataCache.CurrentGrillePatternMRUNumber;
                LogPKCacheHitOrMiss(PKDLLTypes.GrillePattern, GPI.ToString(), true, result, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions, pkDataCache.GrillePatternCacheClass[GPI].MRUNumber);
            }
            else
            {
                // Second check the database
                string query = "SELECT DisplayName,Moniker,GrillePatternOrder";
                if (SchemaVersion >= DBSchemaVersions._10)
                {
                    query += ",HelpImage,HelpDescription";
                }
                // Schema version 63 adds three columns on top of the version 10 help columns.
                // CreateGrillePatternFromDataReader gets SchemaVersion so it reads the same set.
                if (SchemaVersion >= DBSchemaVersions._63)
                {
                    query += ",IsStandardPattern,ParentGrillePatternID,BackendName";
                }
                query += " FROM GrillePattern ";
                if (RemoteMode)
                {
                    // Same SQL Server NOLOCK hint as for grille apps, applied only in remote mode.
                    query += "WITH (NOLOCK) ";
                }
                query += "WHERE GPI = @GrillePatternID";

                using (IDbCommand cmd = OnDemandConnection.Connection.CreateCommand())
                {
                    // Query the DB
                    cmd.CommandText = query;
                    cmd.CommandType = CommandType.Text;
                    // ---- parameters ----
                    IDbDataParameter param = cmd.CreateParameter();
                    param.ParameterName = "@GrillePatternID";
                    param.DbType = DbType.Int32;
                    param.Value = GPI;
                    cmd.Parameters.Add(param);
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        // No row leaves result null, and the method returns null without caching.
                        if (reader.Read())
                        {
                            result = CreateGrillePatternFromDataReader(GPI, reader, false, DataAccess, EnableTranslator, Translator, SchemaVersion);
                            if (pkDataCache != null)
                            {
                                LogPKCacheHitOrMiss(PKDLLTypes.GrillePattern, GPI.ToString(), false, result, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions);
                            }
                        }
                    }
                }
            }

            if (result != null)
            {
                // DataAccess must implement IAppDataAccess; otherwise this cast throws
                // InvalidCastException.
                FillGrillePatternProperties(result, (IAppDataAccess)DataAccess);
                FilteringTypes filterType = FilteringTypes.FilterTypeNoFilter;

                // Set the object's product group: Used for user interface, has no filtering implications
                result.ActiveProductGroup = null;
                // Filtering uses the ProductGroups hashtable argument, not
                // DataAccess.ProductGroups. The combined key is checked before the GPI-only key.
                if (grillePatternIDProductGroupEnabled)
                {
                    productGroupHash.SetData(LinkedObjectsForProductGroups.WSIDAndGPIAndWID, WSID, WID, GPI);
                    filterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, productGroupHash, ClientID, BusinessSegmentCode, result);
                }
                if (qsIDProductGroupEnabled && (filterType == FilteringTypes.FilterTypeNoFilter))
                {
                    productGroupHash.SetData(LinkedObjectsForProductGroups.GrillePatternID, GPI);
                    filterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, productGroupHash, ClientID, BusinessSegmentCode, result);
                }

                // Centralized product filtering rules
                if (grillePatternIDProductRuleEnabled)
                {
                    // The hierarchy rule result replaces any product-group filter type found
                    // above.
                    productGroupHash.SetData(LinkedObjectsForProductGroups.HierarchyTypeSchemeDesignPattern);
                    filterType = cpfRuleSets.DetermineObjectRuleFilterType(productGroupHash);
                }
                // The version rule runs only while the result is no filter or allow, and it keys
                // on result.GPI alone.
                if ((filterType == FilteringTypes.FilterTypeNoFilter || filterType == FilteringTypes.FilterTypeAllow) && wsIDVersionGrillePatternIDProductRuleEnabled)
                {
                    productGroupHash.SetData(LinkedObjectsForProductGroups.WSVersionAndGPI, null, null, null, result.GPI);
                    filterType = cpfRuleSets.DetermineObjectRuleFilterType(productGroupHash);
                }

                result.FilterType = filterType;
                result.Visible = true;

                if (useCache)
                {
                    // A cached clone already carries its questions, so only their product groups
                    // are reloaded. Here false is passed where GetGrilleApp passes true, together
                    // with no rule set and a no-filter parent.
                    LoadGrilleQuestionProductGroups(result.Questions, WID, WSID, result.GPI, false, productGroupHashInit, productGroupHash, ProductGroupHelper, UsedProductGroupObjectFilterTypes,
                        ProductGroups, ClientID, BusinessSegmentCode, null, FilteringTypes.FilterTypeNoFilter);
                }
                else
                {
                    if (PKDataMethod == PKDataMethods.Database)
                    {
                        // Database questions are read with the product group settings only; no
                        // rule set or parent filter type is passed.
                        result.Questions = GetGrillePatternQuestions(result.GPI, WID, WSID, productGroupHashInit, productGroupHash, OnDemandConnection.Connection, RemoteMode, UsedProductGroupObjectFilterTypes,
                            EnableTranslator, Translator, ProductGroupHelper, ProductGroups, ClientID, BusinessSegmentCode, SchemaVersion, LocalDataProviderType);
                    }
                    else if (PKDataMethod == PKDataMethods.InjectedWithDatabaseFallback)
                    {
                        // The embedded resource is preferred; if it is absent,
                        // InitDatabaseObjects(WID) is the fallback. Question product groups are
                        // loaded afterwards in either case.
                        Stream MyResourceStream = ExtractResource("Injected.bin", Assembly.GetAssembly(result.GetType()));
                        if (MyResourceStream != null)
                        {
                            var gpwrapper =  new GrillePatternDataWrapper();
                            gpwrapper.LoadBinarySerialization(MyResourceStream, null);
                            MyResourceStream.Dispose();
                            result.Questions = gpwrapper.Questions;
                            SetDefaultAnswer(result.Questions, result.ParadigmPlusAppConfigTyped);
                        }
                        else
                        {
                            result.InitDatabaseObjects(WID);
                        }
                        LoadGrilleQuestionProductGroups(result.Questions, WID, WSID, result.GPI, false, productGroupHashInit, productGroupHash, ProductGroupHelper, UsedProductGroupObjectFilterTypes,
                            ProductGroups, ClientID, BusinessSegmentCode, null, FilteringTypes.FilterTypeNoFilter);
                    }
                    else
                    {
                        // Any other PKDataMethod value throws, so nothing is cached.
                        throw new Exception("ERROR - no DB method? " + PKDataMethod.ToString());
                    }

                    // Cache the results, if applicable
                    if (!DataAccess.CreatingPKCache && (pkDataCache != null) && (AppConfig != null) && !PKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.GrillePattern))
                    {
                        // A limit of 0 stops the add but not the miss count below, which still
                        // needs the enclosing cache conditions.
                        if (PKDataCache.GrillePatternLimit > 0)
                        {
                            var MRUNumber = PKDataCache.CurrentGrillePatternMRUNumber;
                            // GPI cannot already be in this brand cache here, because useCache was
                            // false while pkDataCache was set and CreatingPKCache was false.
                            pkDataCache.GrillePatternCacheClass.Add(GPI, new GrillePatternCacheInfo((AGrillePattern)result.Clone(), Assembly.GetAssembly(result.GetType()), MRUNumber, GPI, DataAccess.CurrentBrandID));
                            LogPKCacheClassAdd(PKDLLTypes.GrillePattern, GPI.ToString(), result, AppConfig, DataAccess.CurrentBrandID, MRUNumber);
                            PKDataCache.AllCachedGrillePatterns.Add(pkDataCache.GrillePatternCacheClass[GPI]);
                            // Eviction runs after the entry has been listed in
                            // AllCachedGrillePatterns, so the limit counts the new entry.
                            PKDataCache.EvictLeastRecentlyUsedGrillePatterns();
                        }
                        PKDataCache.GrillePatternMisses++;
                    }
                }
            }

            // Null when the ID was found in neither the cache nor the database.
            return result;
        }
    }
}
