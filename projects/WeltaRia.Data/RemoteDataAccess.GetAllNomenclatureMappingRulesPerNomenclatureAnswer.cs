/*
 * Serves nomenclature, measurement, configurator-setting, product-group and transformation data
 * for one brand, mostly by opening a pooled SQL connection per call and passing it, with the
 * instance's schema version, translator and cache objects, to the static data-access helpers. Many
 * lookups are memoised in instance fields: some hold one entry that is replaced when the key
 * changes, others are per-key dictionaries created on first use, and a few are loaded once per
 * instance and never refreshed. Clone builds a second instance through Initialize and then carries
 * these memoised results across, copying most containers and sharing the rest. Because the memo
 * fields are read and filled without locking, one instance is meant to be used from one thread at
 * a time.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.Caching;
using System.Text;
using System.Text.RegularExpressions;

using TormeVex;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.NameValue;
using TormeVex.ProductGroups;
using WeltaRia;
using ZALDETIA.StockUnitDataAccess;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Groups the version's mapping rules by the answer each rule maps. Example: rules
        /// r1(answer A), r2(B), r3(A) become {A: [r1, r3], B: [r2]}, with each list keeping the
        /// order in which GetAllNomenclatureMappingRules returned the rules.
        /// </summary>
        public Dictionary<QAPair, NomenclatureMappingRuleList> GetAllNomenclatureMappingRulesPerNomenclatureAnswer(int versionID)
        {
            // Reuses the grouped dictionary only when the requested version equals the cached
            // mapping-rule version ID and a grouping already exists; otherwise it is rebuilt from
            // the full rule list.
            if (versionID == m_iCachedMappingRuleVersionID &&
                m_oCachedMappingRulesPerAnswer != null)
            {
                //just return what we have
            }
            else
            {
                //otherwise, go get it
                NomenclatureMappingRuleList lrules = GetAllNomenclatureMappingRules(versionID);

                // Keys are QAPair instances, so rules land in the same bucket only when QAPair
                // equality and hashing treat their answers as equal.
                Dictionary<QAPair, NomenclatureMappingRuleList> lrulesPerAnswer = new Dictionary<QAPair, NomenclatureMappingRuleList>();

                foreach (NomenclatureMappingRule lthisRule in lrules)
                {
                    NomenclatureMappingRuleList lAnswerRules;
                    // A missing answer gets a new empty list, which is assigned to lAnswerRules
                    // inside the Add call so the rule below goes into the list just stored.
                    if (!lrulesPerAnswer.TryGetValue(lthisRule.NomenclatureAnswer, out lAnswerRules))
                    {
                        lrulesPerAnswer.Add(lthisRule.NomenclatureAnswer, lAnswerRules = new NomenclatureMappingRuleList());
                    }

                    lAnswerRules.Add(lthisRule);
                }

                // Replaces any earlier grouping, so only the most recently built version is held.
                m_oCachedMappingRulesPerAnswer = lrulesPerAnswer;
            }
            return m_oCachedMappingRulesPerAnswer;
        }

        /// <summary>
        /// Runs the full search and discards the total; the count-only variant below differs only
        /// in passing true for the boolean that follows questionCriteria.
        /// </summary>
        public NomenclatureSearchResultList RunNomenclatureSearch(int versionID, QAPairList questionCriteria)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                int total;

                // The filtered window-set cache is passed by ref, so the helper can replace the
                // instance's set as a side effect of searching.
                NomenclatureSearchResultList rlst = DataAccessStatic.RunNomenclatureSearch(conn, true, null, versionID, questionCriteria, false, out total, oClientInfo,
                                                                                                    oUser, m_eWebContext, CurrentSchemaVersion, ref m_FilteredWindowSetsCache, this.CentralizedProductFilterRules, m_bEnableTranslator, m_oTranslator, m_oCache, this.m_oCacheSettings);

                foreach (NomenclatureSearchResult res in rlst)
                {
                    // Each result is stamped with this instance's current brand, overwriting
                    // whatever brand the helper set.
                    res.BrandID = CurrentBrandID;
                }

                return rlst;
            }
        }

        /// <summary>
        /// Passes true for the count-only flag and returns only the total written through the out
        /// parameter; the returned list is ignored.
        /// </summary>
        public int RunNomenclatureSearchCount(int versionID, QAPairList questionCriteria)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                int total;
                DataAccessStatic.RunNomenclatureSearch(conn, true, null, versionID, questionCriteria, true, out total, oClientInfo,
                                                        oUser, m_eWebContext, CurrentSchemaVersion, ref m_FilteredWindowSetsCache, this.CentralizedProductFilterRules, m_bEnableTranslator, m_oTranslator, m_oCache, this.m_oCacheSettings);
                return total;
            }
        }

        /// <summary>
        /// Returns 0 for a null version; otherwise looks the ID up by the version's backend name,
        /// keeping a single cached name/ID pair.
        /// </summary>
        public int GetNomenclatureVersionID(NomenclatureVersion nomenclatureVersion)
        {
            if (nomenclatureVersion == null)
            {
                return 0;
            }

            // The cache holds one entry, so alternating names re-query: calls with "A", "A", "B",
            // "A" query the database three times.
            if (m_oCachedNomenclatureVersionID == null ||
                m_oCachedNomenclatureVersionID.Name != nomenclatureVersion.NomenclatureBackendName)
            {
                // The name is stored before the query runs, and the ID is filled in from the
                // database result inside the using block.
                m_oCachedNomenclatureVersionID = new NameID()
                {
                    Name = nomenclatureVersion.NomenclatureBackendName
                };
                using (SqlConnection conn = GetSQLConnection())
                {
                    m_oCachedNomenclatureVersionID.ID = DataAccessStatic.GetNomenclatureVersionID(conn, true,
                                                                                                  m_eCurrentSchemaVersion, nomenclatureVersion);
                }
            }

            return m_oCachedNomenclatureVersionID.ID;
        }

        /// <summary>
        /// No caching: every call opens a connection and asks whether the version is linked to the
        /// window set.
        /// </summary>
        public bool DoesNomenclatureVersionsToWindowSetsContainWSID(int versionID, int wsid)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.DoesNomenclatureVersionsToWindowSetsContainWSID(conn, true, versionID, wsid);
            }
        }

        /// <summary>
        /// Memoises backend names per window set in a dictionary created on first use.
        /// </summary>
        public List<string> GetNomenclatureBackendNamesForWindowSet(int wsid)
        {
            if (m_oWindowSetToNomenclatures == null)
            {
                m_oWindowSetToNomenclatures = new Dictionary<int, List<string>>();
            }

            List<string> vals;
            // A window set is queried once per instance; the stored list itself is returned, so a
            // caller that modifies it changes what later calls receive.
            if (!m_oWindowSetToNomenclatures.TryGetValue(wsid, out vals))
            {
                using (SqlConnection conn = GetSQLConnection())
                {
                    vals = DataAccessStatic.GetNomenclatureBackendNamesForWindowSet(conn, true, wsid);
                    m_oWindowSetToNomenclatures.Add(wsid, vals);
                }
            }

            return vals;
        }

        /// <summary>
        /// Loaded once per instance using the effective-or-current date at the time of the first
        /// call; later calls return the same list even if that date changes.
        /// </summary>
        public NomenclatureVersionList GetEffectiveNomenclatureVersions()
        {
            if (m_oEffectiveNomenclatureVersions == null)
            {
                using (SqlConnection conn = GetSQLConnection())
                {
                    m_oEffectiveNomenclatureVersions = DataAccessStatic.GetEffectiveNomenclatureVersions(conn, true,
                                                                                                         m_eCurrentSchemaVersion, EffectiveOrCurrentDate, false);
                }
            }

            return m_oEffectiveNomenclatureVersions;
        }

        /// <summary>
        /// Searches the cached effective versions and returns the first one whose WindowSetID
        /// matches; it triggers the one-time load if needed.
        /// </summary>
        public NomenclatureVersion GetEffectiveNomenclatureVersion(int nomenclatureWSID)
        {
            return GetEffectiveNomenclatureVersions().Find((oItem) => { return oItem.WindowSetID == nomenclatureWSID; });
        }
    
        /// <summary>
        /// Uncached pass-through that opens a connection for the helper.
        /// </summary>
        public Dictionary<int, NomenclatureTreeNodeAnswerGroups> GetTreeNodesToAnswerIDsForVersion(string backendName)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetTreeNodesToAnswerIDsForVersion(backendName, conn);
            }
        }

        /// <summary>
        /// Uncached pass-through that asks whether the current brand has a mapping to the given
        /// version.
        /// </summary>
        public bool BrandContainsMappingToNomenclatureVersion(NomenclatureVersion nomenclatureVersion)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.BrandContainsMappingToNomenclatureVersion(nomenclatureVersion, conn, m_eCurrentSchemaVersion, true);
            }
        }

        /// <summary>
        /// Memoises GPS mappings per version backend name; a null nomenclatureVersion throws when
        /// its backend name is read.
        /// </summary>
        public List<GpsWindowSetMapping> GetGuidedProductSelectionMappingsForVersion(NomenclatureVersion nomenclatureVersion)
        {
            if (m_oGpsBackendNameToMappingCache == null)
            {
                m_oGpsBackendNameToMappingCache = new Dictionary<string, List<GpsWindowSetMapping>>();
            }

            List<GpsWindowSetMapping> mappings;

            // The filtering below runs only on a cache miss, so the stored list is already
            // filtered and the filtered window-set IDs in effect at that first call decide the
            // result for this instance.
            if (!m_oGpsBackendNameToMappingCache.TryGetValue(nomenclatureVersion.VersionBackendName, out mappings))
            {
                using (SqlConnection conn = GetSQLConnection())
                {
                    mappings = DataAccessStatic.GetGuidedProductSelectionMappingsForVersion(nomenclatureVersion, conn, null,
                        m_eCurrentSchemaVersion);
                }

                // Filter our results
                if (mappings.Count != 0)
                {
                    // Mappings whose window set appears in the filtered set are removed; an empty
                    // set or empty result skips the filter. Example: mappings for window sets 3,
                    // 7, 9 with filtered set {7} leave 3 and 9.
                    HashSet<int> oFilteredWindowsets = GetFilteredWindowSetIDs();

                    if (oFilteredWindowsets.Count != 0)
                    {
                        mappings.RemoveAll(x => oFilteredWindowsets.Contains(x.WindowSetID));
                    }
                }

                // The filtered list is stored and returned as the same instance, so callers share
                // it with the cache.
                m_oGpsBackendNameToMappingCache.Add(nomenclatureVersion.VersionBackendName, mappings);
            }

            return mappings;
        }

        // LoadMeasurementType is the preferred call; GetMeasurementType is maintained for
        // backwards compatibility.
        public bool GetMeasurementType(out ManufacturerMeasurementTypes ReturnMeasurementType)
        {
            // Starts from the imperial type, so the out value stays imperial when no setting row
            // exists; the return value tells whether a stored setting was found.
            ReturnMeasurementType = ManufacturerMeasurementTypes.ImperialVeronaType;

            return LoadMeasurementType(ref ReturnMeasurementType);
        }

        /// <summary>
        /// Opens a connection, then reuses the private overload; when no setting is found the
        /// caller's value is left as passed in.
        /// </summary>
        public bool LoadMeasurementType(ref ManufacturerMeasurementTypes TargetMeasurementType)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return LoadMeasurementType(ref TargetMeasurementType, conn);
            }
        }

        /// <summary>
        /// Reads the MeasurementType row from ConfiguratorSettings and, when found, writes the
        /// parsed enum into the target and returns true.
        /// </summary>
        private bool LoadMeasurementType(ref ManufacturerMeasurementTypes targetMeasurementType, SqlConnection pplusConn)
        {
            bool bRetVal = false;

            using (SqlCommand oSQLCmd = pplusConn.CreateCommand())
            {
                oSQLCmd.CommandText = @"SELECT Name, Value FROM ConfiguratorSettings WHERE Name = N'MeasurementType'";

                // SingleRow limits the reader to the first matching row, so the loop body runs at
                // most once.
                using (SqlDataReader oReader = oSQLCmd.ExecuteReader(CommandBehavior.SingleRow))
                {
                    while (oReader.Read())
                    {
                        int valueOrdinal = oReader.GetOrdinal("Value");

                        if (valueOrdinal >= 0)
                        {
                            // The stored text must be an integer: "2" becomes
                            // (ManufacturerMeasurementTypes)2, a non-numeric value makes int.Parse
                            // throw, and a NULL value makes GetString throw.
                            targetMeasurementType = (ManufacturerMeasurementTypes)int.Parse(oReader.GetString(valueOrdinal));
                            bRetVal = true;
                        }
                    }
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// Without client info the answer is false and nothing is cached; otherwise each group's
        /// answer is memoised per instance after one query.
        /// </summary>
        public bool IsClientInPKClientGrouping(int groupID)
        {
            if (oClientInfo == null)
            {
                return false;
            }

            if (m_oPKClientGroupingCache == null)
            {
                m_oPKClientGroupingCache = new Dictionary<int, bool>();
            }
            
            bool isClientInGroup;

            if (!m_oPKClientGroupingCache.TryGetValue(groupID, out isClientInGroup))
            {
                using (SqlConnection conn = GetSQLConnection())
                {
                    // The helper receives the shared cache and cache settings as well, so it may
                    // answer from those before reaching the database.
                    isClientInGroup = DataAccessStatic.IsClientInPKClientGrouping(conn, null, groupID, oClientInfo, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);

                    m_oPKClientGroupingCache.Add(groupID, isClientInGroup);
                }
            }

            return isClientInGroup;
        }

        /// <summary>
        /// Memoises each setting value by key, including null results, so a missing setting is not
        /// re-queried; a null key throws from the dictionary lookup.
        /// </summary>
        public string LoadConfiguratorSettingsValue(string Key)
        {
            if (m_oConfiguratorSettingsCache == null)
            {
                m_oConfiguratorSettingsCache = new Dictionary<string, string>();
            }

            string vals;
            
            if (!m_oConfiguratorSettingsCache.TryGetValue(Key, out vals))
            {
                using (SqlConnection conn = GetSQLConnection())
                {
                    // The value is fetched through the translator when translation is enabled, and
                    // the stored value is what later calls get, even if translation settings
                    // change afterwards.
                    vals = DataAccessStatic.LoadConfiguratorSettingsValue(Key, conn, m_eCurrentSchemaVersion, 
                        true, m_bEnableTranslator, m_oTranslator);

                    m_oConfiguratorSettingsCache.Add(Key, vals);
                }
            }

            return vals;
        }

        /// <summary>
        /// Uncached: each call opens a connection and returns the window-set IDs matching the given
        /// template filters.
        /// </summary>
        public List<int> GetWindowSetIDsForTemplateInfo(List<ProductTypes> ProductTypes, List<WindowTypes> Shapes,
                                               List<ProductConfigurations> ProductConfigurations,
                                               List<ProductTypes> BaseProductTypes, List<int> Series)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetWindowSetIDsForTemplateInfo(conn, true, m_eCurrentSchemaVersion,
                    ProductTypes, Shapes, ProductConfigurations, BaseProductTypes, Series);
            }
        }

        /// <summary>
        /// Uncached: returns the window-set IDs that match the given attribute records under the
        /// current schema version.
        /// </summary>
        public List<int> GetWindowSetIDsForPKAttributeRecords(HashSet<ZALRINEXProductTypeToPKAttributeRecord> pkAttributes)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetWindowSetIDsForPKAttributeRecords(conn, true, m_eCurrentSchemaVersion, pkAttributes);
            }
        }

        /// <summary>
        /// Looks the brand up in the instance's brand list and returns its vendor backend name, or
        /// null when no brand is found for the ID.
        /// </summary>
        public string GetPKVendorBackendName(int brandID)
        {
            string PKVendorName = null;
            
            Brand oBrand = m_lBrands.Find(brandID);
            if (oBrand != null)
            {
                PKVendorName = oBrand.PKVendorBackendName;
            }
            return PKVendorName;
        }

        #region IAppDataAccess Members

        /// <summary>
        /// ICloneable entry point; passing null makes the clone reuse this instance's app config.
        /// </summary>
        public object Clone()
        {
            return Clone(null);
        }
        /// <summary>
        /// Builds an independent instance: the SUDA object, filter rules, translator and property
        /// bag get their own copies, and Initialize receives the same settings this instance holds,
        /// with appConfig overriding the current config when given.
        /// </summary>
        public IAppDataAccess Clone(ParadigmPlusAppConfig appConfig)
        {
            // A null SUDA stays null in the clone rather than being cloned.
            IStockUnitDataAccess oSUDAClone = null;
            // guard the cloning of the SUDA object so we don't try to clone null

            if (StockUnitDataAccess != null)
                oSUDAClone = StockUnitDataAccess.Clone((List<int>)null);

            CentralizedProductFilterRuleSet oCPRFClone = null;
            // guard the cloning of the CPRF object so we don't try to clone null.                       

            if (CentralizedProductFilterRules != null)
            {
                // Filter rules are copied through a serialize/load round trip so the clone's rule
                // set is separate; an empty rule set yields a new empty set without building the
                // hash table.
                oCPRFClone = new CentralizedProductFilterRuleSet();
                    
                if ((CentralizedProductFilterRules.Count) > 0)
                {
                    oCPRFClone.LoadSerialization(CentralizedProductFilterRules.GetSerialization());
                    // The hash table is rebuilt after loading because the loaded rules alone do
                    // not populate it.
                    oCPRFClone.BuildFilterRulesHashTable();
                }
            }


            RemoteDataAccess newInstance = new RemoteDataAccess();
            newInstance.WorkingPath = this.WorkingPath;
            newInstance.IsClone = true;
            newInstance.m_sBizSegmentCode = m_sBizSegmentCode;
            // Product group maps are copied into new containers that hold the same group objects.
            newInstance.m_ProductGroups = new Hashtable(this.ProductGroups);
            newInstance.m_ProductGroupsByName = new Dictionary<string, clsProductGroup>(this.ProductGroupsByName);
            newInstance.m_UsedProductGroupObjectFilterTypes = this.UsedProductGroupObjectFilterTypes;
            newInstance.m_UsedProductGroupDatesForProductGroupLoading = this.m_UsedProductGroupDatesForProductGroupLoading;
            newInstance.m_bNewDimPricingTable = this.m_bNewDimPricingTable;
            newInstance.m_bEnableTranslator = this.m_bEnableTranslator;
            if (this.m_oTranslator != null)
            {
                // The translator is copied without its connections, so the clone does not reuse
                // this instance's open connections.
                newInstance.m_oTranslator = this.m_oTranslator.CreateCloneWithoutConnections();
            }

            newInstance.m_bIsNomenclatureBrand = this.m_bIsNomenclatureBrand;
            // The class factory is cloned through ICloneable, and the property bag is prepared by
            // GetPropertyBagForClone before being handed over.
            newInstance.Initialize(DatabasePath, preferences, m_sBrabeRenDB, sSecurityXML, (IASIClassFactory)((ICloneable)moClassFactory).Clone(), oUser, oClientInfo,
                                   ppl, ePKDataMethod, appConfig ?? m_oAppConfig, m_iPKVersion,
                                   DataAccessStatic.GetPropertyBagForClone(m_ahPropertyBag), dtEffectiveDate, this.m_dtMarkupDate,
                                   m_bEnableTranslator, this.m_oQuote, m_lBrands, m_iCurrentBrandID,
                                   m_eUserType, this.BackendMeasurementType, this.m_sPKCustomSetupChargeName, oSUDAClone, this.m_eCurrentSchemaVersion,
                                   this.m_oAvailableDiscounts, this.m_oAvailablePromotions, this.m_oAppliedPromotions, this.m_oWarrantiesAvailable,
                                   this.m_oProductGroupHelper.CompareDate,
                                   this.m_oBrandInitList, 
                                   oCPRFClone, // we have to clone the CPRF info so that the filtering rules are involved on the second config page
                                   this.m_eWebContext
                                   );
            newInstance.DLLList = this.DLLList;
            newInstance.DebugMode = this.DebugMode;
            newInstance.OperatingPath = this.OperatingPath;
            newInstance.AppDomainPrivatePath = this.AppDomainPrivatePath;
            // The clone starts without PK data, even if this instance has some loaded.
            newInstance.PKDataCache = null;
            newInstance.PricingVersion = this.PricingVersion;
            newInstance.AppPath = this.AppPath;
            newInstance.AppMDBPath = this.AppMDBPath;
            newInstance.AppImagesPath = this.AppImagesPath;
            newInstance.ConfiguratorPath = this.ConfiguratorPath;
            newInstance.ConfiguratorImagesPath = this.ConfiguratorImagesPath;
            newInstance.PKPath = this.PKPath;
            newInstance.PKMDBPath = this.PKMDBPath;
            newInstance.ConfiguratorImagesRelativePath = this.ConfiguratorImagesRelativePath;
            newInstance.InSunRoomConfigurator = this.InSunRoomConfigurator;
            newInstance.UseRaptorDB = this.UseRaptorDB;
            newInstance.m_iWSID = this.m_iWSID;

            // Cache containers below are copied into new instances when present, so entries added
            // later by either object are not seen by the other; the cached values themselves are
            // the same objects.
            if (_NFRCGroupCache != null)
                newInstance._NFRCGroupCache = new Dictionary<NFRCWindow, List<NFRCGroup2>>(_NFRCGroupCache);

            if (_NFRCValueLookupCache != null)
                newInstance._NFRCValueLookupCache = new Dictionary<NFRCWindow, Dictionary<int, NFRCValue2>>(_NFRCValueLookupCache);

            if (NFRC_Cache != null)
            {
                newInstance.NFRC_Cache = new ZALDETIACacheGeneric<NFRCQuestionSet, System.Tuple<NFRCCacheResults, List<NFRCAnswerValues>>>(NFRC_Cache);
            }

            if (m_CallSizeCache != null)
            {
                newInstance.m_CallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>(m_CallSizeCache);
            }

            if (m_ExtraCallSizeCache != null)
            {
                newInstance.m_ExtraCallSizeCache = new ZALDETIACacheGeneric<string, DimensionAnswerTargetValueList>(m_ExtraCallSizeCache);
            }

            if (m_FilteredWindowSetsCache != null)
                newInstance.m_FilteredWindowSetsCache = new HashSet<int>(m_FilteredWindowSetsCache);

            if (m_HMullCache != null)
            {
                newInstance.m_HMullCache = new ZALDETIACacheGeneric<int, WeltaRia.Mull>(m_HMullCache);
            }

            if (m_VMullCache != null)
            {
                newInstance.m_VMullCache = new ZALDETIACacheGeneric<int, WeltaRia.Mull>(m_VMullCache);
            }

            // Deferred conversion data is shared by reference, not copied.
            newInstance.m_lDeferredConversionData = m_lDeferredConversionData;

            if (m_LimValCache != null)
            {
                newInstance.m_LimValCache = new ZALDETIACacheGeneric<string, WeltaRia.LimitationValueList>(m_LimValCache);
            }

            if (m_oConfiguratorSettingsCache != null)
                newInstance.m_oConfiguratorSettingsCache = new Dictionary<string, string>(m_oConfiguratorSettingsCache);

            if (m_oDimAttrBestFitCache != null)
                newInstance.m_oDimAttrBestFitCache = new Dictionary<string, string>(m_oDimAttrBestFitCache);

            if (m_oDimAttrSingleCache != null)
                newInstance.m_oDimAttrSingleCache = new Dictionary<string, string>(m_oDimAttrSingleCache);

            if (m_oDimAttrSingleIDCache != null)
                newInstance.m_oDimAttrSingleIDCache = new Dictionary<string, Guid>(m_oDimAttrSingleIDCache);

            if (m_OffsetCache != null)
                newInstance.m_OffsetCache = new ZALDETIACacheGeneric<string, DrawingOffsetList>(m_OffsetCache);

            if (m_oGlobalAttributeCache != null)
                newInstance.m_oGlobalAttributeCache = new LRUCache<float>(m_oGlobalAttributeCache);

            if (m_oPKClientGroupingCache != null)
                newInstance.m_oPKClientGroupingCache = new Dictionary<int, bool>(m_oPKClientGroupingCache);

            if (m_oRetailProductCategoryCache != null)
                newInstance.m_oRetailProductCategoryCache = new Dictionary<int, List<RetailProductCategoryMapping>>(m_oRetailProductCategoryCache);

            if (m_TemplatedWindowCache != null)
            {
                newInstance.m_TemplatedWindowCache = new ZALDETIACacheGeneric<string, WeltaRia.AWindow>(m_TemplatedWindowCache);
            }

            if (m_WindowsetCallSizeCache != null)
            {
                newInstance.m_WindowsetCallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>(m_WindowsetCallSizeCache);
            }

            if (m_WrapQACache != null)
            {
                newInstance.m_WrapQACache = new ZALDETIACacheGeneric<int, WeltaRia.QuestionGroupList>(m_WrapQACache);
            }

            if (oCache != null)
            {
                newInstance.oCache = new ZALDETIACache(oCache);
            }

            if (oParametricCache != null)
            {
                newInstance.oParametricCache = new ZALDETIACache(oParametricCache);
            }

            if (m_WindowSetCache != null)
            {
                newInstance.m_WindowSetCache = new ZALDETIACacheGeneric<int, WeltaRia.AWindowset>(m_WindowSetCache);
            }

            // The cached dimension, wrapping and grille groups are shared objects, not copies.
            newInstance.m_oCachedWindowDimensionGroup = this.m_oCachedWindowDimensionGroup;
            newInstance.m_oCachedWrappingQAGroup = this.m_oCachedWrappingQAGroup;
            newInstance.m_oCachedGrilleGroup = this.m_oCachedGrilleGroup;

            if (m_dicEntryDoorGlassDefinitions != null)
                newInstance.m_dicEntryDoorGlassDefinitions = new Dictionary<string, EntryDoorGlassDefinition>(m_dicEntryDoorGlassDefinitions);

            if (m_QuestionFilteringLookupTable != null)
            {
                newInstance.m_QuestionFilteringLookupTable = new Dictionary<int, List<List<string>>>(this.m_QuestionFilteringLookupTable);
            }

            // Nomenclature caches are shared by reference, so the clone starts with this
            // instance's mapping rules, version ID pair and effective versions without
            // re-querying.
            newInstance.m_iCachedMappingRuleVersionID = m_iCachedMappingRuleVersionID;
            newInstance.m_oCachedMappingRules = m_oCachedMappingRules;
            newInstance.m_oCachedMappingRulesPerAnswer = m_oCachedMappingRulesPerAnswer;
            newInstance.m_oCachedNomenclatureVersionID = m_oCachedNomenclatureVersionID;
            newInstance.m_oEffectiveNomenclatureVersions = m_oEffectiveNomenclatureVersions;
            #region m_oSeriesFamilyCache

            // The series-family cache, cache settings and shared cache are assigned by reference,
            // so both instances read and write the same objects.
            if (m_oSeriesFamilyCache != null)
            {
                newInstance.m_oSeriesFamilyCache = this.m_oSeriesFamilyCache;
            }
            #endregion

            if (this.m_oCacheSettings != null)
            {
                newInstance.m_oCacheSettings = this.m_oCacheSettings;
            }

            if (this.m_oCache != null)
            {
                newInstance.m_oCache = this.m_oCache;
            }

            return newInstance;
        }

        /// <summary>
        /// Fills the two caller-supplied lists rather than returning new ones.
        /// </summary>
        public void GetAllGrilleAppAndGrillePatternQuestionDisplayNames(List<string> AllGrilleAppQuestions,
                                                                        List<string> AllGrillePatternQuestions)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                DataAccessStatic.GetAllGrilleAppAndGrillePatternQuestionDisplayNames(AllGrilleAppQuestions,
                                                                                     AllGrillePatternQuestions,
                                                                                     conn, m_bEnableTranslator, m_oTranslator, true, this.ePKDataMethod);
            }
        }

        /// <summary>
        /// Always reports SQL Server, matching the SqlConnection and SqlDataAdapter objects the
        /// factories below return.
        /// </summary>
        public SQLConnectionType DataAccessSQLConnectionType
        {
            get
            {
                return SQLConnectionType.SQLServer;
            }
        }

        /// <summary>
        /// Returns a new, unopened connection with no connection string set.
        /// </summary>
        public IDbConnection CreateConnectionObject()
        {
            return new SqlConnection();
        }

        public IDbDataAdapter CreateDataAdapterObject()
        {
            return new SqlDataAdapter();
        }

        /// <summary>
        /// Uncached pass-through that returns the transformation mappings for the given source
        /// window sets.
        /// </summary>
        public List<TransformationMapping> GetTransformationMappings(List<int> SourceWSIDs)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetTransformationMappings(SourceWSIDs, conn);
            }
        }

        /// <summary>
        /// Empties the property bag in place, so anything else holding the same bag sees it emptied
        /// too.
        /// </summary>
        public void ClearPropertyBag()
        {
            m_ahPropertyBag.Clear();
        }

        /// <summary>
        /// Reads release records from the Braberen database; returns an empty list when that
        /// connection is missing or has no connection string.
        /// </summary>
        public TransformationPKInfoList GetTransformationPKInfo(string remoteCPConnectionString)
        {
            TransformationPKInfoList oPKInfo = new TransformationPKInfoList();

            using (SqlConnection oSQLConn = GetSQLConnection(RemoteDataAccess.SQLConnectionTypes.Braberen))
            {
                if (oSQLConn != null && !String.IsNullOrEmpty(oSQLConn.ConnectionString))
                {
                    // Only transformation releases for configurator type 0 are read.
                    string strSQLStatement = @"SELECT * FROM SynchronizedPKBrandVersionInfo WHERE ConfiguratorType = 0 AND IsTransformationRelease = 1";
                    using (IDbCommand oCommand = oSQLConn.CreateCommand())
                    {
                        oCommand.CommandType = System.Data.CommandType.Text;
                        oCommand.CommandText = strSQLStatement;
                        IDataReader oReader = oCommand.ExecuteReader();
                        while (oReader.Read())
                        {
                            TransformationPKInfo newRecord = new TransformationPKInfo();
                            newRecord.PKVersion = Convert.ToInt32(oReader["PKVersion"]);
                            newRecord.BrandID = Convert.ToInt32(oReader["BrandID"]);
                            newRecord.IsTransformationRelease = Convert.ToBoolean(oReader["IsTransformationRelease"]);
                            // DateReleased is cast directly, so each row needs a non-null date.
                            newRecord.DateReleased = (DateTime)oReader["DateReleased"];
                            oPKInfo.Add(newRecord);
                        }
                        oReader.Close();
                    }
                }
            }
            return oPKInfo;
        }

        /// <summary>
        /// Returns the stored discount list itself, not a copy.
        /// </summary>
        public DiscountInfoList GetAvailableDiscounts()
        {
            return m_oAvailableDiscounts;
        }

        /// <summary>
        /// Finds product group names linked to a window set or, failing that, to the first linked
        /// node in the given tree path; an empty treeIDs array returns an empty list without
        /// querying.
        /// </summary>
        public List<string> GetAssociatedProductGroups(int wsid, int[] treeIDs)
        {
            List<string> treeIDs2 = new List<string>();

            List<string> pgNames = new List<string> { };

            Dictionary<int, List<string>> dictPGs = new Dictionary<int, List<string>>();

            if (treeIDs.Length > 0)
            {
                for (int treeIndex = 0; treeIndex < treeIDs.Length; treeIndex++)
                {
                    // Each tree ID gets its own parameter name: treeIDs [5, 9] yield @treeID0 and
                    // @treeID1, placed in the IN list and bound below in the same order.
                    treeIDs2.Add("@treeID" + treeIndex.ToString());
                }

                StringBuilder query = new StringBuilder();
                query.AppendLine("SELECT PGL.ObjectIDInt, PG.Name FROM ProductGroupLinks PGL");
                query.AppendLine("INNER JOIN ProductGroups PG with (nolock) ON PG.ID = PGL.ProductGroupID");
                query.AppendLine("WHERE (PGL.LinkType = @WindowSetLink AND PGL.ObjectIDInt = @wsid)");
                query.AppendLine("OR (PGL.LinkType = @TreeNodeLink AND PGL.ObjectIDInt IN (");
                query.Append(string.Join(",", treeIDs2.ToArray()));
                query.AppendLine("))");

                using (SqlConnection conn = this.GetSQLConnection())
                {
                    using (SqlCommand cmd = new SqlCommand(query.ToString(), conn))
                    {
                        cmd.Parameters.AddWithValue("@WindowSetLink", (Int32)TormeVex.ProductGroups.ProductGroupLinkTypes.WindowSet);
                        cmd.Parameters.AddWithValue("@TreeNodeLink", (Int32)TormeVex.ProductGroups.ProductGroupLinkTypes.TreeNode);
                        cmd.Parameters.AddWithValue("@wsid", wsid);
                        for (int treeIndex = 0; treeIndex < treeIDs.Length; treeIndex++)
                        {
                            cmd.Parameters.AddWithValue(treeIDs2[treeIndex], treeIDs[treeIndex]);
                        }
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            while (rdr.Read())
                            {
                                // Rows from both link types share one dictionary keyed by
                                // ObjectIDInt, grouping every name under the window-set or
                                // tree-node ID it was linked through.
                                int foundWSID = Convert.ToInt32(rdr[0]);
                                if (!dictPGs.ContainsKey(foundWSID))
                                    dictPGs.Add(foundWSID, new List<string>());

                                dictPGs[foundWSID].Add(rdr[1].ToString());
                            }
                        }
                    }
                }

                // Windowset takes precedence over treenodes
                if (dictPGs.ContainsKey(wsid))
                    pgNames = dictPGs[wsid];
                else // Otherwise, find the first PGS for the tree nodes in order of the tree.
                {
                    foreach( int treeNodeid in treeIDs)
                    {
                        if (dictPGs.ContainsKey(treeNodeid))
                        {
                            // Tree nodes are tried in the caller's order and the first one with
                            // groups wins. Example: wsid 12 has no links, treeIDs [5, 9] and both
                            // nodes linked, so node 5's names are returned.
                            pgNames = dictPGs[treeNodeid];
                            break;
                        }
                    }
                }
            }

            return pgNames;
        }

        /// <summary>
        /// Loads price-mod translations through the static helper using a fresh connection.
        /// </summary>
        public void LoadTranslationsData()
        {
            using (IDbConnection conn = this.GetSQLConnection())
            {
                DataAccessStaticPublic.LoadPriceModsTranslations(conn, true);
            }
        }

        /// <summary>
        /// True only when the rules resolve to Exclude for the given window set or series; any
        /// other filtering type gives false.
        /// </summary>
        public bool DetermineCPRFForWindowsetOrSeries(int? iWindowSet, int? iSeriesID)
        {
            return DataAccessStatic.DetermineCPRFForWindowsetOrSeries(iWindowSet, iSeriesID, CentralizedProductFilterRules).Equals(FilteringTypes.Exclude);
        }

        /// <summary>
        /// Uncached: every call reads the publish version under the current schema version.
        /// </summary>
        public int GetPublishVersion()
        {
            using (var conn = GetSQLConnection())
            {
                return DataAccessStatic.GetPublishVersion(m_eCurrentSchemaVersion, conn);
            }
        }

        #region Product Group Managment
        
        /// <summary>
        /// Gets a list of all retail product categories.  Even if the categories could theoretically
        /// be assigned to a window set by business rule, if the category is not assigned to a window
        /// set, then we will not bring it back.
        /// </summary>
        public InTreeList GetProductCategories(int catalogLevelProductCategoryID)
        {
            // A negative ID returns every category linked to at least one window set; a zero or
            // positive ID returns just that category, whether or not any window set uses it.
            InTreeList productCategories = new InTreeList();

            using (SqlConnection conn = this.GetSQLConnection())
            {
                string queryText;

                if (catalogLevelProductCategoryID < 0)
                {
                    // DISTINCT removes duplicates caused by a category linked to several window
                    // sets.
                    queryText = @"SELECT DISTINCT RPC.CategoryID, RPC.DisplayName
                                        FROM RetailProductCategories RPC
                                        INNER JOIN WindowSetsToRetailProductCategories WSTRPC ON RPC.CategoryID = WSTRPC.CategoryID
                                        INNER JOIN WindowSets WS ON WS.WindowSetID = WSTRPC.WindowSetID";
                }
                else
                {
                    queryText = @"SELECT RPC.CategoryID, RPC.DisplayName
                                         FROM RetailProductCategories RPC
                                         WHERE RPC.CategoryID = @CategoryID";
                }

                using (SqlCommand cmd = new SqlCommand(queryText, conn))
                {
                    if (catalogLevelProductCategoryID >= 0)
                    {
                        cmd.Parameters.AddWithValue("@CategoryID", catalogLevelProductCategoryID);
                    }

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // Each row becomes a root node tagged as a retail category; a NULL
                            // display name makes GetString throw.
                            ImageOverlayTreeNode rootNode = new ImageOverlayTreeNode();
                            rootNode.ID = rdr.GetInt32(0);
                            rootNode.Name = rdr.GetString(1);

                            rootNode.SetTreeType(InTreeTypes.RetailCategories);

                            productCategories.Add(rootNode);
                        }
                    }
                }
            }

            return productCategories;
        }

        /// <summary>
        /// Uncached pass-through; a null result means the helper returned no default step set.
        /// </summary>
        public int? GetDefaultStepSetID()
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetDefaultStepSetID(conn);
            }
        }

        /// <summary>
        /// Returns all of the step set names in the database so that the user can see which workspaces
        /// have which step sets, or decide which step set to use.
        /// </summary>
        public NameIDList GetStepSetNames()
        {
            // Uncached pass-through returning every step set name with its ID under the current
            // schema version.
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetStepSetNames(conn, m_eCurrentSchemaVersion);
            }
        }
    
        #endregion


        #endregion
    }
}
