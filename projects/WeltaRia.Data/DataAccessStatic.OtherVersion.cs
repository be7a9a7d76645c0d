/*
 * Provides static data-access helpers that the rest of the partial class shares: reading settings
 * and question extra fields over an open IDbConnection, wrapping lookups in the object cache,
 * opening the RaptorDB attribute tables, and assigning filter types across a window set. Most
 * helpers are independent and take everything they need as arguments. The RaptorDB loader changes
 * the caller's state only through its ref parameters, under the caller's lock. The product-group
 * loader walks a window set, then its dimensions and their answers, then its layout questions and
 * their answers. It reuses one ProductGroupKey and re-keys it before every lookup.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Caching;
using TormeVex;
using WeltaRia.Data.Cache;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using RaptorDB;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        internal const string KeySeparator = "\0||\0";

        /// <summary>
        /// Chooses the access method from the file system alone: if a file named Inject.dat sits
        /// directly under basePath, Injection is returned, otherwise SQL. No other file or setting
        /// is consulted, so adding or removing that file switches the method for the next caller.
        /// </summary>
        internal static PKDataMethods DeterminePKVersionAccess(string basePath)
        {
            // basePath is joined with a backslash and the file name, so a path given without a
            // trailing separator still resolves to a file inside that folder.
            string injectFile = basePath + @"\Inject.dat";
            if (System.IO.File.Exists(injectFile))
                return PKDataMethods.Injection;

            return PKDataMethods.SQL;
        }

        /// <summary>
        /// Returns false instead of throwing when the config, its brand list, or the requested
        /// brand is missing. The method is true only when the brand exists and its
        /// DefinesNomenclature flag is set.
        /// </summary>
        internal static bool IsNomenclatureBrand(ParadigmPlusAppConfig appConfig, int brandID)
        {
            if (appConfig == null || appConfig.Brands == null)
                return false;

            var brand = appConfig.Brands.Find(brandID);
            return brand != null && brand.DefinesNomenclature;
        }

        /// <summary>
        /// Picks the centralized filter result for either a window set within a series or a series
        /// on its own. When both IDs are given the window-set rule is tried. When only the series
        /// is given the series rule is tried. A window set with no series, or no usable rule set,
        /// yields FilteringTypes.None.
        /// </summary>
        internal static FilteringTypes DetermineCPRFForWindowsetOrSeries(int? iWindowSet, int? iSeriesID,
            CentralizedProductFilterRuleSet cpfRuleSets)
        {
            // At most one of these flags becomes true, because the two branches below are
            // exclusive and the window-set case takes priority whenever both IDs are present.
            bool bAttemptToReduceWindowsetProducts = false, bAttemptToReduceSeriesProducts = false;

            // The rule set must be non-null, non-empty and actually use the matching filter type.
            // Otherwise no key is built and the method falls through to None.
            if (iWindowSet != null && iSeriesID != null)
                bAttemptToReduceWindowsetProducts = cpfRuleSets != null && cpfRuleSets.Count > 0 &&
                    LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetSeriesDefault, cpfRuleSets.UsedFilterTypes);
            else if (iSeriesID != null)
                bAttemptToReduceSeriesProducts = cpfRuleSets != null && cpfRuleSets.Count > 0 &&
                    LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesDefault, cpfRuleSets.UsedFilterTypes);

            if (bAttemptToReduceWindowsetProducts || bAttemptToReduceSeriesProducts)
            {
                // Both SetData calls can dereference .Value safely here: each flag was set only
                // after its IDs were checked for null above.
                var pgKey = new ProductGroupKey();
                if (bAttemptToReduceWindowsetProducts)
                    pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesDefault, null, null, iSeriesID.Value, iWindowSet.Value);
                else
                    pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesDefault | LinkedObjectsForProductGroups.SeriesDefault,
                        null, null, iSeriesID.Value, null);

                // The rule hash is built into the key before the lookup.
                // DetermineObjectRuleFilterType is called only after this step.
                BuildProductFilterRulesHash(cpfRuleSets, ref pgKey);
                return cpfRuleSets.DetermineObjectRuleFilterType(pgKey);
            }
            else
                return FilteringTypes.None;
        }

        /// <summary>
        /// Reads one named numeric setting from globalSystemSettings. The name is sent as a
        /// parameter, not spliced into the SQL. Only the first returned row is used. When no row
        /// matches, the result stays 0.0.
        /// </summary>
        internal static float GetGlobalSystemSetting(string Name, IDbConnection connection)
        {
            float nResult = (float)0.0;

            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = "select sysvalue from globalSystemSettings where Name = @Name";
                command.CommandType = CommandType.Text;
                AddAndReturnParameter(command, "@Name", Name, DbType.String);

                using (IDataReader reader = command.ExecuteReader())
                {
                    if (reader.Read())
                        nResult = (float)Convert.ToDouble(reader[0]);
                }
            }
            return nResult;
        }

        /// <summary>
        /// Flattens a dictionary into key/value tuples for the array form that ArrayToDictionary
        /// reverses. A null dictionary maps to null, not to an empty array. The order follows the
        /// dictionary's enumeration order.
        /// </summary>
        internal static Tuple<K, V>[] DictionaryToArray<K, V>(IDictionary<K, V> dict)
        {
            if (dict == null)
                return null;

            return dict.Select(pair => new Tuple<K, V>(pair.Key, pair.Value)).ToArray();
        }

        /// <summary>
        /// Rebuilds a dictionary from tuples produced by DictionaryToArray, with null in giving
        /// null out. Dictionary.Add throws on a repeated key or a null key, so the array must hold
        /// distinct, non-null keys.
        /// </summary>
        internal static IDictionary<K, V> ArrayToDictionary<K, V>(Tuple<K, V>[] arr)
        {
            if (arr == null)
                return null;

            // Sizing the dictionary to the array length avoids regrowth while adding.
            var dict = new Dictionary<K, V>(arr.Length);
            foreach (var tuple in arr)
                dict.Add(tuple.Item1, tuple.Item2);
            
            return dict;
        }

        /// <summary>
        /// Loads FieldName/Value pairs from QuestionExtraValues for one question type. When an
        /// integer question ID is given it narrows the query. Otherwise a Guid question ID narrows
        /// it. Only when neither is present, and the type is in the list below, are all rows of
        /// that type returned. Any other type without an ID returns null rather than an empty
        /// array, so callers must handle both.
        /// </summary>
        internal static KeyValuePair<string, string>[] GetQuestionExtraFields(int? questionIntID, Guid? questionID, QuestionExtraFieldType questionType, DataProviderType? localDataProviderType, IDbConnection pplusConn)
        {
            var extraFields = new List<KeyValuePair<string, string>>();
            using (IDbCommand cmd = pplusConn.CreateCommand())
            {
                // The trailing space keeps the later " AND ..." clauses separated. The SQL text is
                // built up here and assigned to the command only after every condition has been
                // added.
                string sql = "SELECT FieldName, Value FROM QuestionExtraValues WHERE QuestionType = @questionType ";

                AddAndReturnParameter(cmd, "@questionType", Convert.ToInt32(questionType), DbType.Int32);

                // The integer ID wins when both IDs are supplied; the Guid is then ignored.
                if (questionIntID != null)
                {
                    sql += " AND QuestionIntID = @questionIntID";
                    AddAndReturnParameter(cmd, "@questionIntID", questionIntID.Value, DbType.Int32);
                }
                else if (questionID != null)
                {
                    sql += " AND QuestionID = @questionID";

                    var param = cmd.CreateParameter();
                    param.ParameterName = "@questionID";
                    // Parameter typing depends on the provider. With no provider given, or SQL
                    // Server, the Guid is bound natively. Any other provider gets the Guid's
                    // string form as a fixed-length string of size 38.
                    if (localDataProviderType == null || localDataProviderType.Value == DataProviderType.SqlServer)
                    {
                        param.DbType = DbType.Guid;
                        param.Value = questionID.Value;
                    }
                    else
                    {
                        param.DbType = DbType.StringFixedLength;
                        param.Size = 38;
                        param.Value = questionID.ToString();
                    }

                    cmd.Parameters.Add(param);
                }
                else if (questionType != QuestionExtraFieldType.SliderQuestionLabels
                     &&  questionType != QuestionExtraFieldType.QuestionGridTotalRows
                     &&  questionType != QuestionExtraFieldType.QuestionGridTotalColumns
                     &&  questionType != QuestionExtraFieldType.QuestionGridTotalRowsAndColumns
                     &&  questionType != QuestionExtraFieldType.FilterInformation
                     &&  questionType != QuestionExtraFieldType.ExternallyFormattedList
                     &&  questionType != QuestionExtraFieldType.ListOfValuesDynamicSequence)
                {
                    // We don't have enough information to filter question extra fields
                    return null;
                }

                cmd.CommandText = sql;
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                        extraFields.Add(new KeyValuePair<string, string>(reader.GetString(0), reader.GetString(1)));
                }
            }
            return extraFields.ToArray();
        }

        /// <summary>
        /// Produces the locale part of a cache key. It returns 0 when translation is off, the
        /// current culture's LCID when translation is on but no translator is supplied, and
        /// otherwise the translator's LCID. For example, with translation on, no translator and an
        /// en-US thread culture, the key is 1033.
        /// </summary>
        public static int GetLocaleCacheKey(bool enableTranslator, Translator translator)
        {
            if (!enableTranslator)
                return 0;

            if (translator == null)
                return System.Globalization.CultureInfo.CurrentCulture.LCID;

            return translator.LCID;
        }

        #region Cache adapters

        /// <summary>
        /// Run a function with the FENMEROApps cache.
        /// </summary>
        internal static V RunCachedLookup<V>(FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings settings,
            DataAccessCacheTimeToLiveSettings.CacheTypes cacheType, string key, Func<V> acquireData)
        {
            // Delegates to the two-type overload with V as both types and no transforms, which
            // takes the untransformed path.
            return RunCachedLookup<V, V>(cache, settings, cacheType, key, acquireData, null, null);
        }

        /// <summary>
        /// Run a function with the FENMEROApps cache. Gives you transformations, good for lightweight cached objects
        /// <paramref name="transformBeforeCache"/>,  <paramref name="transformAfterCache"/> can transform the item for caching. Only implement them if you need them for light-weight-ness. They may be null.
        /// </summary>
        internal static V RunCachedLookup<V, T>(FENMEROObjectCache cache, DataAccessCacheTimeToLiveSettings settings,
            DataAccessCacheTimeToLiveSettings.CacheTypes cacheType, string key, Func<V> acquireData, Func<V, T> transformBeforeCache, Func<T, V> transformAfterCache)
        {
            // With no cache, or with this cache type disabled in settings, the data is acquired
            // fresh on every call and nothing is stored.
            if (cache == null || (!settings.Enabled(cacheType)))
                return acquireData();

            // The cache type's enum name serves as the region, so identical keys under different
            // cache types do not collide.
            var region = cacheType.ToString();
            var useTimeOutFromCacheProvider = false;

            // The policy is passed as a factory, not a ready object. Each policy it makes carries
            // a sliding expiration equal to the configured time-to-live for this cache type.
            Func<CacheItemPolicy> policyForItem = () => new CacheItemPolicy
            {
                SlidingExpiration = settings.TimeToLive(cacheType)
            };

            // Get, with or without transformations
            if (transformAfterCache == null || transformBeforeCache == null)  // No transformations
            {
                return cache.Get(region, key, policyForItem, useTimeOutFromCacheProvider, acquireData).Value;
            }
            else // Transformations
            {
                // On a miss the fresh value is transformed before storing, so the cache holds the
                // T form. Every read, hit or miss, is then converted back to V by
                // transformAfterCache.
                Func<T> acquireTransformedData = () => transformBeforeCache(acquireData());
                var transformedItem = cache.Get(region, key, policyForItem, useTimeOutFromCacheProvider, acquireTransformedData).Value;

                return transformAfterCache(transformedItem);  // Blow it back up.
            }
        }
        #endregion

        /// <summary>
        /// Opens the RaptorDB attribute table for either the two-attribute key or the
        /// three-attribute key, at most once per key kind. All results go back through the ref
        /// parameters, which hold the caller's state. The caller's locker serializes concurrent
        /// calls so two threads do not both open the same table.
        /// </summary>
        internal static void InitRaptorDB(bool twoAttrKey,
                                          object locker,
                                          bool useRaptorDB,
                                          int pkVersion,
                                          PKDLLInfoByVersionList pkDLLList,
                                          int currentBrandID,
                                          TormeVex.Brands.BrandList brands,
                                          string configuratorPath,
                                          ref RaptorDBAttributeSchemaVersion raptorAttributeSchemaVersion,
                                          ref bool lookedUpRaptorTwoKeyDBInfo,
                                          ref ARaptorDBString attributeTableTwoAttrKey,
                                          ref bool lookedUpRaptorThreeKeyDBInfo,
                                          ref ARaptorDBString attributeTableThreeAttrKey)
        {
            lock (locker)
            {
                if (useRaptorDB)
                {
                    // Each key kind has its own looked-up flag, so loading the two-key table does
                    // not stop a later call from loading the three-key table.
                    if (twoAttrKey && !lookedUpRaptorTwoKeyDBInfo ||
                        !twoAttrKey && !lookedUpRaptorThreeKeyDBInfo)
                    {
                        PKDLLInfoByVersion raptorDBInfo = null;
                        // A negative pkVersion marks the enhanced case. It skips the DLL list
                        // search and builds the path from pkVersion itself.
                        bool enhancedPK = pkVersion < 0;
                        if (!enhancedPK)
                            raptorDBInfo = pkDLLList.Find(oDLLInfo => oDLLInfo.BrandID == currentBrandID &&
                                                           oDLLInfo.PKDLLType == PKDLLTypes.RaptorDB);
                        // The flag is set before the directory check. If no DLL info is found or
                        // the directory is missing, later calls do not retry and the table
                        // reference stays as it was.
                        if (twoAttrKey)
                            lookedUpRaptorTwoKeyDBInfo = true;
                        else
                            lookedUpRaptorThreeKeyDBInfo = true;
                        // Setup and load RaptorDB RaptorDBStrings if required
                        if (raptorDBInfo != null || enhancedPK)
                        {
                            string raptorDBDirPath = MakeRaptorDBDirPath(twoAttrKey, raptorDBInfo, pkVersion, currentBrandID, brands, configuratorPath);

                            // The database name sits inside the attributes directory and differs
                            // by key kind, matching the Attributes12/Attributes split made in
                            // MakeRaptorDBDirPath.
                            string attrDBName = raptorDBDirPath + 
                                (twoAttrKey ? @"\AttributeDB12" : @"\AttributeDB");

                            if (System.IO.Directory.Exists(raptorDBDirPath))
                            {
                                if (twoAttrKey)
                                {
                                    attributeTableTwoAttrKey = new RaptorDBString32(attrDBName, false, true);
                                    // Both key kinds write the same schema-version reference, so
                                    // it holds the version of whichever table was opened most
                                    // recently.
                                    raptorAttributeSchemaVersion = RaptorDataAccessStatic.GetSchemaVersion(attributeTableTwoAttrKey);
                                }
                                else
                                {
                                    attributeTableThreeAttrKey = new RaptorDBString32(attrDBName, false, true);
                                    raptorAttributeSchemaVersion = RaptorDataAccessStatic.GetSchemaVersion(attributeTableThreeAttrKey);
                                }
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Builds the attributes directory from configuratorPath, a PK version segment, an optional
        /// backend segment and a key-kind segment. For example, with path C:\Cfg, pkVersion -3 and
        /// brand 0 the result is C:\Cfg\PK-3\Attributes12 for two-attribute keys. With brand 7,
        /// backend North and a DLL version of 12 it is C:\Cfg\PK12\North\Attributes for
        /// three-attribute keys.
        /// </summary>
        private static string MakeRaptorDBDirPath(bool twoAttrKey, PKDLLInfoByVersion raptorDBInfo, int pkVersion, int currentBrandID, TormeVex.Brands.BrandList brands, string configuratorPath)
        {
            string backendName = brands.Find(currentBrandID).BackendName;
            // Brand 0 contributes no backend folder. Any other brand gets its backend name
            // prefixed with a backslash.
            if (currentBrandID != 0)
                backendName = "\\" + backendName;
            else
                backendName = string.Empty;

            var path = configuratorPath + @"\PK" +
                       (pkVersion < 0 ? pkVersion.ToString() : raptorDBInfo.DLLPKVersion.ToString()) +
                       backendName +
                       (twoAttrKey ? @"\Attributes12" : @"\Attributes");
                      
            return path;
        }

        /// <summary>
        /// Creates, types, fills and attaches a parameter in one step. The parameter is returned so
        /// a caller can still adjust it, for example its size, after it is added.
        /// </summary>
        internal static IDbDataParameter AddAndReturnParameter(IDbCommand command, 
                                                               string Name,
                                                               object Value,
                                                               DbType type)
        {
            var param = command.CreateParameter();
            param.ParameterName = Name;
            param.DbType = type;
            param.Value = Value;
            command.Parameters.Add(param);
            return param;
        }

        /// <summary>
        /// Assigns a filter type, and resets the active product group, for the window set, every
        /// dimension and its answers, and every layout question and its answers. For each object a
        /// window-set-specific product-group link is tried first, then a series-level link only if
        /// that gave None. A centralized rule, when one applies, replaces the result. The single
        /// pgKey is re-keyed with SetData before each lookup, so the order of steps below decides
        /// what each lookup sees.
        /// </summary>
        internal static void LoadWindowSetProductGroups(AWindowset oWindowSet, 
                                                        bool bUseProductGroups, 
                                                        LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes, 
                                                        clsProductGroupsHelper ProductGroupHelper,
                                                        Hashtable ProductGroups, 
                                                        Guid ClientID, 
                                                        string BizSegmentCode,
                                                        CentralizedProductFilterRuleSet cpfRuleSets)
        {
            // Fetch all the product group linkages for all dimensions and answers in this window set.
            int nWindowSetID = oWindowSet.WSID;

            // The key exists only when product groups are in use.
            ProductGroupKey pgKey = bUseProductGroups ? new ProductGroupKey() : null;
            FilteringTypes oLocalFilterType;

            if (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetSeriesDefault, UsedProductGroupObjectFilterTypes))
            {
                pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesDefault,
                              nWindowSetID);

                oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey, 
                                                                         ClientID, 
                                                                         BizSegmentCode,
                                                                         oWindowSet);
            }
            else
            {
                // Without window-set product groups the window set is cleared and unfiltered. The
                // later loops still run and may set filters on their children.
                oWindowSet.ActiveProductGroup = null;
                oLocalFilterType = FilteringTypes.None;
            }
            oWindowSet.FilterType = oLocalFilterType;

            // Each flag below combines the global product-group switch with one link type from
            // UsedProductGroupObjectFilterTypes. They are computed once here instead of once per
            // object in the loops.
            bool bUseDimQuestionProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetSeriesDimQuestionDefault, UsedProductGroupObjectFilterTypes));
            bool bUseQuestionProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesDimQuestionDefault, UsedProductGroupObjectFilterTypes));
            bool bUseDimAnswerProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetSeriesDimQuestionAnswerDefault, UsedProductGroupObjectFilterTypes));
            bool bUseAnswerProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesDimQuestionAnswerDefault, UsedProductGroupObjectFilterTypes));
            bool bUseQuestionDateProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetSeriesQuestionDateDefault, UsedProductGroupObjectFilterTypes));
            bool bUseSeriesQuestionProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesQuestionDefault, UsedProductGroupObjectFilterTypes));
            bool bUseQuestionAnswerDateProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowSetSeriesQuestionAnswerDateDefault, UsedProductGroupObjectFilterTypes));
            bool bUseSeriesQuestionAnswerProdGroups = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.SeriesQuestionAnswerDefault, UsedProductGroupObjectFilterTypes));

            // Centralized Product Filter stuff                                    
            bool bDetermineCPRFForDims = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DimensionDefault, cpfRuleSets.UsedFilterTypes));
            bool bDetermineCPRFForDimAnswers = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.DimensionAnswerDefault, cpfRuleSets.UsedFilterTypes));            
            bool bDetermineCPRFForQuestions = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.QuestionDefault, cpfRuleSets.UsedFilterTypes));
            bool bDetermineCPRFForQuestionAnswers = (cpfRuleSets != null && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.QuestionAnswerDefault, cpfRuleSets.UsedFilterTypes));

            // The rule hash is built into pgKey once, before any loop, and only when at least one
            // centralized rule type applies to this window set's objects.
            if ( bDetermineCPRFForDims || bDetermineCPRFForDimAnswers || bDetermineCPRFForQuestions || bDetermineCPRFForQuestionAnswers)
                BuildProductFilterRulesHash(cpfRuleSets, ref pgKey);

            #region Dimensions and Answers            
            foreach (Dimension oDimension in oWindowSet.Dimensions)
            {
                // Each dimension starts unfiltered with no active group, so values from an earlier
                // dimension never carry over.
                oLocalFilterType = FilteringTypes.None;
                oDimension.ActiveProductGroup = null;
                if (bUseDimQuestionProdGroups)
                {
                    pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesDimQuestionDefault,
                                  nWindowSetID, oDimension.DimensionID);

                    oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey, 
                                                                             ClientID, 
                                                                             BizSegmentCode,
                                                                             oDimension);
                }

                // The series-level link is a fallback. It is consulted only when the
                // window-set-level link gave None or was not in use.
                if (bUseQuestionProdGroups && oLocalFilterType == FilteringTypes.None)
                {                    
                    pgKey.SetData(LinkedObjectsForProductGroups.SeriesDimQuestionDefault,
                        oDimension.DimensionID);

                    oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey,
                                                                            ClientID, 
                                                                            BizSegmentCode, 
                                                                             oDimension);
                }

                // A centralized dimension rule does not check the product-group result. When it
                // applies, its result replaces whatever the product groups produced.
                if (bDetermineCPRFForDims)
                {
                    pgKey.SetData(LinkedObjectsForProductGroups.DimensionDefault,
                        oDimension.DimensionID, null);

                    oLocalFilterType = cpfRuleSets.DetermineObjectRuleFilterType(pgKey);
                }

                // The dimension's filter type is stored before its answers are processed, because
                // each answer's centralized check below reads it.
                oDimension.FilterType = oLocalFilterType;

                foreach (Answer oAnswer in oDimension.Answers)
                {
                    oLocalFilterType = FilteringTypes.None;
                    oAnswer.ActiveProductGroup = null;
                    if (bUseDimAnswerProdGroups)
                    {
                        pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesDimQuestionAnswerDefault,
                            nWindowSetID, oDimension.DimensionID, oAnswer.ID);

                        oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey,
                                                                                ClientID, 
                                                                                BizSegmentCode, 
                                                                                oAnswer);
                    }

                    if (bUseAnswerProdGroups && oLocalFilterType == FilteringTypes.None)
                    {
                        pgKey.SetData(LinkedObjectsForProductGroups.SeriesDimQuestionAnswerDefault,
                                      oAnswer.ID);

                        oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey,
                                                                                ClientID, 
                                                                                BizSegmentCode, 
                                                                                oAnswer);
                    }

                    // Centralized answer rules run only when the parent dimension is unfiltered or
                    // hidden. For example, a dimension whose own result is Hide still lets each
                    // answer take its rule's result, while any other dimension result leaves the
                    // answers with their product-group outcome.
                    if ((oDimension.FilterType == FilteringTypes.None || oDimension.FilterType == FilteringTypes.Hide) && 
                        bDetermineCPRFForDimAnswers)
                    {
                        pgKey.SetData(LinkedObjectsForProductGroups.DimensionAnswerDefault,
                            oDimension.DimensionID, oAnswer.ID);

                        oLocalFilterType = cpfRuleSets.DetermineObjectRuleFilterType(pgKey);
                    }

                    oAnswer.FilterType = oLocalFilterType;
                }
            }
            #endregion

            #region Questions and Answers
            // Layout questions follow the same pattern as dimensions: a window-set-level date
            // link, then a series-level fallback, then an overriding centralized rule.
            foreach (Question oQuestion in oWindowSet.LayoutQuestions)
            {
                oLocalFilterType = FilteringTypes.None;
                oQuestion.ActiveProductGroup = null;
                if (bUseQuestionDateProdGroups)
                {
                    pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesQuestionDateDefault,
                        nWindowSetID, oQuestion.QuestionID);

                    oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey,
                                                                            ClientID, 
                                                                            BizSegmentCode,
                                                                            oQuestion);
                }
                if (bUseSeriesQuestionProdGroups && oLocalFilterType == FilteringTypes.None)
                {
                    pgKey.SetData(LinkedObjectsForProductGroups.SeriesQuestionDefault,
                        oQuestion.QuestionID);

                    oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey,
                                                                            ClientID, 
                                                                            BizSegmentCode,
                                                                            oQuestion);
                }

                if (bDetermineCPRFForQuestions)
                {
                    pgKey.SetData(LinkedObjectsForProductGroups.QuestionDefault,
                        oQuestion.QuestionID, null);

                    oLocalFilterType = cpfRuleSets.DetermineObjectRuleFilterType(pgKey);
                }

                // As with dimensions, the question's filter type must be set before its answers so
                // the parent check in the answer loop sees the final value.
                oQuestion.FilterType = oLocalFilterType;

                foreach (Answer oAnswer in oQuestion.Answers)
                {
                    oLocalFilterType = FilteringTypes.None;
                    oAnswer.ActiveProductGroup = null;
                    if (bUseQuestionAnswerDateProdGroups)
                    {
                        pgKey.SetData(LinkedObjectsForProductGroups.WindowSetSeriesQuestionAnswerDateDefault,
                            nWindowSetID, oQuestion.QuestionID, oAnswer.ID);

                        oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey, 
                                                                                ClientID, 
                                                                                BizSegmentCode, 
                                                                                oAnswer);
                    }
                    if (bUseSeriesQuestionAnswerProdGroups && oLocalFilterType == FilteringTypes.None)
                    {
                        pgKey.SetData(LinkedObjectsForProductGroups.SeriesQuestionAnswerDefault,
                                      oAnswer.ID);

                        oLocalFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, pgKey,
                                                                                ClientID, 
                                                                                BizSegmentCode,
                                                                                oAnswer);
                    }

                    // Question answers take a centralized result only under a question that ended
                    // up None or Hide. Otherwise the product-group result from the two lookups
                    // above stands.
                    if ((oQuestion.FilterType == FilteringTypes.None ||
                        oQuestion.FilterType == FilteringTypes.Hide) &&
                        bDetermineCPRFForQuestionAnswers)
                    {
                        pgKey.SetData(LinkedObjectsForProductGroups.QuestionAnswerDefault,
                            oQuestion.QuestionID, oAnswer.ID);

                        oLocalFilterType = cpfRuleSets.DetermineObjectRuleFilterType(pgKey);
                    }

                    oAnswer.FilterType = oLocalFilterType;

                }
            }
            #endregion
        }
    }
}
