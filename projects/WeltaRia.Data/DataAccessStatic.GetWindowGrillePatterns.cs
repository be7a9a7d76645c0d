/*
 * Loads the grille applications and grille patterns linked to one window, ordered as the database
 * stores them. Each method queries the rows for the window ID. It either clones a cached object
 * from the per-brand cache or builds one from the row, then works out a filter type from product
 * groups and product filter rules. Questions are loaded only after the reader has closed, split by
 * whether the object came from the cache. Objects not found in the cache are then added to it, and
 * least-recently-used entries are evicted. In generic mode the cache and question loading are
 * skipped, so the objects come straight from the rows.
 */
using System;
using System.Data;

using System.Collections.Generic;
using System.Reflection;
using System.IO;


using TormeVex;
using TormeVex.PKError;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;

using ZALDETIA.IStockUnitDataAccess;
using IDataReader = System.Data.IDataReader;



namespace WeltaRia.Data
{
    internal partial class DataAccessStatic {


        #region PKDLL specific functions
        /// <summary>
        /// Returns the grille apps linked to window WID, in grilleapporder order. Each row becomes
        /// one item in the result, whether it came from the cache or was built from the row. WSID
        /// and oProductGroupKey are used only for filtering, and oProductGroupKey may be rebuilt by
        /// reference before the loop.
        /// </summary>
        internal static GrilleAppList GetWindowGrilleApps(int WID, int WSID, bool bUseProductGroups, ProductGroupKey oProductGroupKey, IInternalDataAccess DataAccess, IDbConnection Connection) {
            PKDataCache oPKDataCache = DataAccess.PKDataCacheTyped;


            GrilleAppList oReturn = new GrilleAppList();
            // Create the sql string
            bool bGenericMode = DataAccess.NoPkDLLs || (DataAccess.ParadigmPlusAppConfig != null && DataAccess.ParadigmPlusAppConfig.WindowGrilleAppsAndGrillePatternsContainGenericObjects);


            string strSQL = "SELECT GA.GAI,GA.DisplayName,GA.BarThickness,GA.ExteriorOffset,GA.InteriorOffset,GA.InternalOffset,GA.LightSpeedOffsetHead,GA.LightSpeedOffsetSide,GA.MinDistance,GA.TDL,GA.Moniker,GA.GrilleAppOrder";
            // The column list grows with the schema version. At version 50, for example, the help
            // columns are selected but the hover text column and its join are not.
            if (DataAccess.CurrentSchemaVersion >= 10) {
                strSQL += ",GA.helpimage,GA.HelpDescription";

            }
            if (DataAccess.CurrentSchemaVersion >= 88) {
                strSQL += ",GAAH.Text AS HoverText ";
            }
            
          
            // The inner join is wrapped in parentheses so that the optional left join below
            // attaches to its result.
            strSQL += " FROM ( GrilleApp GA ";
            // NOLOCK is a SQL Server table hint that reads without taking shared locks. It is
            // added only in remote mode, once per joined table.
            if (DataAccess.RemoteMode) {
                strSQL += "WITH (NOLOCK) ";
            }
            strSQL += "INNER JOIN GrilleAppToWindow ";
            if (DataAccess.RemoteMode) {
                strSQL += "WITH (NOLOCK) ";
            }
            strSQL += "ON GA.GAI = GrilleAppToWindow.GAI)";

            if (DataAccess.CurrentSchemaVersion >= 88) {
                // A left join keeps grille apps that have no hover row; for those, HoverText comes
                // back null.
                strSQL += " LEFT JOIN GrilleAppTypeAnswerHoverData GAAH";
                if (DataAccess.RemoteMode) {
                    strSQL += " WITH (NOLOCK) ";
                }
                strSQL += " ON GA.GAI=GAAH.AnswerID ";
            }
            // The window ID is bound as a parameter below rather than placed in the SQL text.
            strSQL += " WHERE GrilleAppToWindow.WindowID = @WindowID ORDER BY grilleapporder";

            // The four filter flags are worked out once per call. The product-group flags also
            // need bUseProductGroups. The rule flags need only a non-empty CPFRs collection that
            // uses the matching filter type.
            bool bGAProductGroupFiltering = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEAPP_PRODUCT, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bGAFamilyProductGroupFiltering = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEAPP_FAMILY_PRODUCT, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bGrilleAppProductRules = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEAPP_PRODUCT_RULE, DataAccess.CPFRs.UsedFilterTypes);
            bool bGAFamilyProductRules = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEAPP_FAMILY_PRODUCT_RULE, DataAccess.CPFRs.UsedFilterTypes);

            // The rules hash is built only when a rule-based flag is set. It is passed by
            // reference, so the caller's key variable may be replaced.
            if (bGrilleAppProductRules || bGAFamilyProductRules) {
                BuildProductFilterRulesHash(DataAccess.CPFRs, ref oProductGroupKey);
            }


            // This stays null in generic mode, which switches off every cache hit, miss log, add
            // and eviction below.
            PKCachedData oPKCachedData = null;
            if (!bGenericMode) {
                oPKCachedData = GetPKDataCache(oPKDataCache, DataAccess.CurrentBrandID);
            }

            // Grilles are split into cached and uncached lists so that their questions can be
            // loaded after the reader closes. The later loaders take the same Connection and run
            // their own queries on it.
            List<AGrilleApp> oGrillesToLoadInDataReader = new List<AGrilleApp>();
            List<AGrilleApp> oGrillesToLoadOutside = new List<AGrilleApp>();

            using (IDbCommand comm = Connection.CreateCommand()) {
                comm.CommandText = strSQL;
                comm.CommandType = CommandType.Text;
                // Setup our parameters
                IDbDataParameter param;
                param = comm.CreateParameter();
                param.ParameterName = "@WindowID";
                param.DbType = DbType.Int32;
                param.Value = WID;
                comm.Parameters.Add(param);


                using (IDataReader datareader = comm.ExecuteReader()) {
                    while (datareader.Read()) {
                        int GAI = Convert.ToInt32(datareader["GAI"]);
                        // While the cache is being created, every row is treated as a miss and
                        // built from the reader.
                        bool bInPKCache = (!DataAccess.CreatingPKCache && oPKCachedData != null && oPKCachedData.GrilleAppCacheClass.ContainsClass(GAI));
                        // The data about the grille is now sent to the class when instantiated
                        AGrilleApp Grille;
                        if (bInPKCache) {
                            // The grille is cloned because the steps below set FilterType,
                            // ActiveProductGroup and Visible on it. Working on the cached instance
                            // would change what later calls receive.
                            Grille = oPKCachedData.GrilleAppCacheClass[GAI].GrilleApp.Clone(DataAccess); // Need a copy
                            oPKDataCache.GrilleAppHits++;
                            // Stamping the entry with the current MRU number marks it as recently
                            // used for the eviction that runs at the end.
                            oPKCachedData.GrilleAppCacheClass[GAI].MRUNumber = oPKDataCache.CurrentGrilleAppMRUNumber;
                            LogPKCacheHitOrMiss(PKDLLTypes.eGrilleApp, GAI.ToString(), true, Grille, DataAccess.ParadigmPlusAppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, oPKDataCache.PKCacheUsedExclusions, oPKCachedData.GrilleAppCacheClass[GAI].MRUNumber);
                        }
                        else {
                            // On a miss the grille is built from the current row. The Misses
                            // counter is increased later, and only for grilles that qualify for
                            // the cache.
                            Grille = CreateGrilleAppFromDataReader(GAI, datareader, bGenericMode, DataAccess, true);
                            if (oPKCachedData != null) {
                                LogPKCacheHitOrMiss(PKDLLTypes.eGrilleApp, Convert.ToString(GAI), false, Grille, DataAccess.ParadigmPlusAppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, oPKDataCache.PKCacheUsedExclusions);
                            }
                            // We will grab the questions later
                        }

                        FillGrilleAppProperties(Grille, DataAccess);

                        // The filter type is settled in order. The product group is checked first,
                        // and the family group only if the result is still NONE. The product rule,
                        // when enabled, overwrites any earlier result. The family rule runs only
                        // if the result is NONE or INHERITED. For example, if the group gives a
                        // type and the product rule then returns INHERITED, the family rule
                        // decides.
                        FilteringTypes eFilterType = FilteringTypes.NONE;
                        // This is cleared before the checks so that a value carried over on a
                        // cached clone does not remain; each group check is handed the grille.
                        Grille.ActiveProductGroup = null;
                        if (bGAProductGroupFiltering) {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEAPP_PRODUCT, WSID, WID, GAI);
                            eFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, Grille);
                        }
                        if (bGAFamilyProductGroupFiltering && eFilterType == FilteringTypes.NONE) {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEAPP_FAMILY_PRODUCT, GAI);
                            eFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, Grille);
                        }
                        if (bGrilleAppProductRules) {
                            // The product-rule key carries no IDs, while the family-rule key below
                            // carries only the GAI, in its last slot.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEAPP_PRODUCT_RULE, null, null, null, null);
                            eFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
                        }
                        if ((eFilterType == FilteringTypes.NONE || eFilterType == FilteringTypes.INHERITED)  && bGAFamilyProductRules) {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEAPP_FAMILY_PRODUCT_RULE, null, null, null, Grille.GAI);
                            eFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
                        }

                        Grille.FilterType = eFilterType;
                        // Every loaded grille starts out visible.
                        Grille.Visible = true;

                        if (bInPKCache) {
                            oGrillesToLoadInDataReader.Add(Grille);
                        }
                        else {
                            oGrillesToLoadOutside.Add(Grille);

                        }
                        // Add to Collection
                        oReturn.Add(Grille);
                    }
                    // Closing the reader here frees the connection before the question loading
                    // below.
                    datareader.Close();
                }
            }


            // Cached grilles already hold their questions from the clone, so only question product
            // groups are applied to them, using each grille's computed FilterType.
            if (!bGenericMode) {

                // We can now load our questions
                foreach (AGrilleApp Grille in oGrillesToLoadInDataReader) {
                    LoadGrilleQuestionProductGroups(Grille.Questions, WID, WSID, Grille.GAI, true, bUseProductGroups, oProductGroupKey, DataAccess, Grille.FilterType);
                }

                // now deal with the objects that were not found in the cache
                foreach (AGrilleApp Grille in oGrillesToLoadOutside) {
                    // In the database-backed path, questions and their product groups come from
                    // GetGrilleAppQuestions, followed by default answers.
                    // LoadGrilleQuestionProductGroups is not called separately in this branch.
                    if (DataAccess.PKDataMethod == PKDataMethods.eDatabaseBacked) {
                        Grille.Questions = GetGrilleAppQuestions(Grille.GAI, WID, WSID, bUseProductGroups, oProductGroupKey, Connection, DataAccess, Grille.FilterType);
                        SetDefaultAnswer(Grille.Questions, Grille.ParadigmPlusAppConfigTyped);
                    }
                    else if (DataAccess.PKDataMethod == PKDataMethods.eInjected) {
                        // In the injected path, questions are deserialized from an Injected.bin
                        // resource in the grille's own assembly. If that resource is missing, the
                        // grille initializes from the window ID instead, and product groups are
                        // applied in both cases.
                        Stream fileStream = ExtractResource("Injected.bin", Assembly.GetAssembly(Grille.GetType()));
                        if (fileStream != null) {
                            GrilleAppDataWrapper wrapper = new GrilleAppDataWrapper();
                            wrapper.LoadBinarySerialization(fileStream, null);
                            fileStream.Dispose();
                            Grille.Questions = wrapper.Questions;
                            SetDefaultAnswer(Grille.Questions, Grille.ParadigmPlusAppConfigTyped);
                        }
                        else {
                            // No injected data specified
                            Grille.InitDatabaseObjects(WID);
                        }
                        LoadGrilleQuestionProductGroups(Grille.Questions, WID, WSID, Grille.GAI, true, bUseProductGroups, oProductGroupKey, DataAccess, Grille.FilterType);
                    }
                    else {
                        // Any other data method throws. The rows already read are then lost,
                        // because oReturn is never returned.
                        throw new System.Exception("ERROR - no DB method? " + DataAccess.PKDataMethod);
                    }

                    // Last thing, put 'er in the cache
                    if (!DataAccess.CreatingPKCache && oPKCachedData != null && DataAccess.ParadigmPlusAppConfig != null && !oPKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.eGrilleApp) && !oPKCachedData.GrilleAppCacheClass.ContainsKey(Grille.GAI)) {
                        // A limit of zero or less stores nothing, but the miss is still counted.
                        // With GrilleAppLimit 0, for example, GrilleAppMisses rises while the
                        // cache stays empty.
                        if (oPKDataCache.GrilleAppLimit > 0) {
                            int iMRU = oPKDataCache.CurrentGrilleAppMRUNumber;
                            // A separate clone is stored, so that the caller can change the
                            // returned grille without touching the cached copy. The entry is also
                            // added to the shared list of all cached grille apps.
                            oPKCachedData.GrilleAppCacheClass.Add(Grille.GAI, new GrilleAppCacheInfo((AGrilleApp)Grille.Clone(), Assembly.GetAssembly(Grille.GetType()), iMRU, Grille.GAI, DataAccess.CurrentBrandID));
                            LogPKCacheClassAdd(PKDLLTypes.eGrilleApp, Grille.GAI.ToString(), Grille, DataAccess.ParadigmPlusAppConfig, DataAccess.CurrentBrandID, iMRU);
                            oPKDataCache.AllCachedGrilleApps.Add(oPKCachedData.GrilleAppCacheClass[Grille.GAI]);
                        }
                        oPKDataCache.GrilleAppMisses++;


                    }
                }
            }

            // Eviction runs at the end of every call that uses a brand cache, after any new
            // entries were added.
            if (!DataAccess.CreatingPKCache && oPKCachedData != null) {
                // Run effiency routine
                oPKDataCache.EvictLeastRecentlyUsedGrilleApps();
            }

            // Items keep the query's order, with cached and uncached grilles mixed as they were
            // read.
            return oReturn;
        }
        
        /// <summary>
        /// Returns the grille patterns linked to window WID, in grillepatternorder order. It
        /// follows the same cache, filter and question steps as the grille-app loader, with the
        /// differences noted below.
        /// </summary>
        internal static GrillePatternList GetWindowGrillePatterns(int WID, int WSID, bool bUseProductGroups, ProductGroupKey oProductGroupKey, IInternalDataAccess DataAccess, IDbConnection Connection) {
            PKDataCache oPKDataCache = DataAccess.PKDataCacheTyped;

            GrillePatternList oReturn = new GrillePatternList();
            // Create the sql string
            bool bGenericMode = DataAccess.NoPkDLLs || (DataAccess.ParadigmPlusAppConfig != null && DataAccess.ParadigmPlusAppConfig.WindowGrilleAppsAndGrillePatternsContainGenericObjects);


            // At schema version 70, for example, both the help columns and the standard-pattern,
            // parent and backend-name columns are selected. There is no hover-text join for
            // patterns.
            string strSQL = "SELECT GP.GPI,GP.DisplayName,GP.Moniker,GP.GrillePatternOrder";
            if (DataAccess.CurrentSchemaVersion >= 10) {
                strSQL += ",GP.HelpImage,GP.HelpDescription";
            }
            if (DataAccess.CurrentSchemaVersion >= 63) {
                strSQL += ",GP.IsStandardPattern,GP.ParentGrillePatternID,GP.BackendName";
            }
            strSQL += " FROM GrillePattern GP ";
            if (DataAccess.RemoteMode) {
                strSQL += "WITH (NOLOCK) ";
            }
            strSQL += "INNER JOIN GrillePatternToWindow ";
            if (DataAccess.RemoteMode) {
                strSQL += "WITH (NOLOCK) ";
            }
            // With a single join, no parentheses are needed around the FROM clause here.
            strSQL += "ON GP.GPI = GrillePatternToWindow.GPI WHERE GrillePatternToWindow.WindowID = @WindowID ORDER BY grillepatternorder";

            // These are the pattern versions of the four filter flags, with the same requirements
            // as for grille apps.
            bool bGPProductGroupFiltering = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEPATTERN, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bGPFamilyProductGroupFiltering = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEPATTERN_FAMILY, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bGrillePatternProductRules = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEPATTERN_PRODUCT_RULE, DataAccess.CPFRs.UsedFilterTypes);
            bool bGPFamilyProductRules = DataAccess.CPFRs != null && DataAccess.CPFRs.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.LOBJ_GRILLEPATTERN_FAMILY_PRODUCT_RULE, DataAccess.CPFRs.UsedFilterTypes);

            if (bGrillePatternProductRules || bGPFamilyProductRules) {
                BuildProductFilterRulesHash(DataAccess.CPFRs, ref oProductGroupKey);
            }

            PKCachedData oPKCachedData = null;
            if (!bGenericMode) {
                oPKCachedData = GetPKDataCache(oPKDataCache, DataAccess.CurrentBrandID);
            }

            List<AGrillePattern> oGrillesToLoadInDataReader = new List<AGrillePattern>();
            List<AGrillePattern> oGrillesToLoadOutside = new List<AGrillePattern>();

            using (IDbCommand comm = Connection.CreateCommand()) {
                comm.CommandText = strSQL;
                comm.CommandType = CommandType.Text;
                // Setup our parameters
                IDbDataParameter param;
                param = comm.CreateParameter();
                param.ParameterName = "@WindowID";
                param.DbType = DbType.Int32;
                param.Value = WID;
                comm.Parameters.Add(param);


                using (IDataReader datareader = comm.ExecuteReader()) {
                    while (datareader.Read()) {
                        int GPI = Convert.ToInt32(datareader["GPI"]);
                        // As for grille apps, every row is a miss while the cache is being
                        // created.
                        bool bInPKCache = (!DataAccess.CreatingPKCache && oPKCachedData != null && oPKCachedData.GrillePatternCacheClass.ContainsClass(GPI));
                        // The data about the window is now sent to the class when instantiated
                        AGrillePattern Grille;
                        if (bInPKCache) {
                            // The clone keeps the per-call filter state off the cached pattern.
                            Grille = oPKCachedData.GrillePatternCacheClass[GPI].GrillePattern.Clone(DataAccess); // Need a copy
                            oPKDataCache.GrillePatternHits++;
                            oPKCachedData.GrillePatternCacheClass[GPI].MRUNumber = oPKDataCache.CurrentGrillePatternMRUNumber;
                            LogPKCacheHitOrMiss(PKDLLTypes.eGrillePattern, GPI.ToString(), true, Grille, DataAccess.ParadigmPlusAppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, oPKDataCache.PKCacheUsedExclusions, oPKCachedData.GrillePatternCacheClass[GPI].MRUNumber);
                        } else {
                            // Unlike the grille-app builder, this call takes no trailing boolean
                            // argument.
                            Grille = CreateGrillePatternFromDataReader(GPI, datareader, bGenericMode, DataAccess);
                            if (oPKCachedData != null) {
                                LogPKCacheHitOrMiss(PKDLLTypes.eGrillePattern, GPI.ToString(), false, Grille, DataAccess.ParadigmPlusAppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, oPKDataCache.PKCacheUsedExclusions);
                            }
                            // We will grab the questions later
                        }


                        FillGrillePatternProperties(Grille, DataAccess);
                        FilteringTypes eFilterType = FilteringTypes.NONE;
                        Grille.ActiveProductGroup = null;
                        // The filter-type order is the same as for grille apps: group, then family
                        // if NONE, then the product rule overriding, then the family rule if NONE
                        // or INHERITED.
                        if (bGPProductGroupFiltering) {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEPATTERN, WSID, WID, GPI);
                            eFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, Grille);
                        }
                        if (bGPFamilyProductGroupFiltering && eFilterType == FilteringTypes.NONE) {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEPATTERN_FAMILY, GPI);
                            eFilterType = GetObjectFilterType(DataAccess, oProductGroupKey, Grille);
                        }
                        if (bGrillePatternProductRules) {
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEPATTERN_PRODUCT_RULE, null, null, null, null);
                            eFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
                        }
                        if ((eFilterType == FilteringTypes.NONE || eFilterType == FilteringTypes.INHERITED) && bGPFamilyProductRules) {
                            // The family-rule key carries the GPI in its last slot.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.LOBJ_GRILLEPATTERN_FAMILY_PRODUCT_RULE, null, null, null, Grille.GPI);
                            eFilterType = DataAccess.CPFRs.DetermineObjectRuleFilterType(oProductGroupKey);
                        }


                        Grille.FilterType = eFilterType;
                        Grille.Visible = true;

                        if (bInPKCache) {
                            oGrillesToLoadInDataReader.Add(Grille);
                        }
                        else {
                            oGrillesToLoadOutside.Add(Grille);
                        }
                        // Add to Collection
                        oReturn.Add(Grille);
                    }
                    // The reader is closed before any question loading uses the connection again.
                    datareader.Close();
                }
            }
            if (!bGenericMode) {

                // We can now load our questions
                foreach (AGrillePattern Grille in oGrillesToLoadInDataReader) {
                    // Patterns pass false and FilteringTypes.NONE here, where grille apps pass
                    // true and their computed FilterType. The pattern's own FilterType does not
                    // reach its questions.
                    LoadGrilleQuestionProductGroups(Grille.Questions, WID, WSID, Grille.GPI, false, bUseProductGroups, oProductGroupKey, DataAccess, FilteringTypes.NONE);
                }

                // now deal with the objects that were not found in the cache
                foreach (AGrillePattern Grille in oGrillesToLoadOutside) {
                    if (DataAccess.PKDataMethod == PKDataMethods.eDatabaseBacked) {
                        // Unlike grille apps, the database-backed path sets no default answers
                        // here.
                        Grille.Questions = GetGrillePatternQuestions(Grille.GPI, WID, WSID, bUseProductGroups, oProductGroupKey, Connection, DataAccess);
                    }
                    else if (DataAccess.PKDataMethod == PKDataMethods.eInjected) {
                        // We will grab the questions here
                        Stream fileStream = ExtractResource("Injected.bin", Assembly.GetAssembly(Grille.GetType()));
                        if (fileStream != null) {
                            GrillePatternDataWrapper wrapper = new GrillePatternDataWrapper();
                            wrapper.LoadBinarySerialization(fileStream, null);
                            fileStream.Dispose();
                            Grille.Questions = wrapper.Questions;
                            SetDefaultAnswer(Grille.Questions, Grille.ParadigmPlusAppConfigTyped);
                        }
                        else {
                            // No injected data specified
                            Grille.InitDatabaseObjects(WID);
                        }
                        // Product groups are applied after either injected outcome, including when
                        // the grille fell back to initializing from the window ID.
                        LoadGrilleQuestionProductGroups(Grille.Questions, WID, WSID, Grille.GPI, false, bUseProductGroups, oProductGroupKey, DataAccess, FilteringTypes.NONE);
                    }
                    else {
                        // Any data method other than database-backed or injected throws.
                        throw new System.Exception("ERROR - no DB method? " + DataAccess.PKDataMethod);
                    }

                    // Last thing, put 'er in the cache
                    if (!DataAccess.CreatingPKCache && oPKCachedData != null && DataAccess.ParadigmPlusAppConfig != null && !oPKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.eGrillePattern) && !oPKCachedData.GrillePatternCacheClass.ContainsClass(Grille.GPI)) {
                        // A pattern limit of zero or less stores nothing, but the miss is still
                        // counted below.
                        if (oPKDataCache.GrillePatternLimit > 0) {
                            int iMRU = oPKDataCache.CurrentGrillePatternMRUNumber;
                            // The stored clone is kept separate from the returned pattern and
                            // stamped with the current pattern MRU number.
                            oPKCachedData.GrillePatternCacheClass.Add(Grille.GPI, new GrillePatternCacheInfo((AGrillePattern)Grille.Clone(), Assembly.GetAssembly(Grille.GetType()), iMRU, Grille.GPI, DataAccess.CurrentBrandID));
                            LogPKCacheClassAdd(PKDLLTypes.eGrillePattern, Grille.GPI.ToString(), Grille, DataAccess.ParadigmPlusAppConfig, DataAccess.CurrentBrandID, iMRU);
                            oPKDataCache.AllCachedGrillePatterns.Add(oPKCachedData.GrillePatternCacheClass[Grille.GPI]);
                        }
                        // Misses are counted only for patterns that passed the cache conditions
                        // above.
                        oPKDataCache.GrillePatternMisses++;


                    }
                }
            }

            // Pattern eviction runs only when a brand cache exists and the cache is not being
            // created.
            if (!DataAccess.CreatingPKCache && oPKCachedData != null) {
                // Run effiency routine
                oPKDataCache.EvictLeastRecentlyUsedGrillePatterns();
            }
            // Patterns are returned in query order.
            return oReturn;
        }
        #endregion

    }
}
