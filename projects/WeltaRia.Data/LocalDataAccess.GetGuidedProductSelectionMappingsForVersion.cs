using System;
using System.Collections.Generic;
using System.Collections;
using System.Text;
using System.Xml.Serialization;
using System.IO;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Linq;
using System.Runtime.Caching;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.LocalDataAccess;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data
{
    /// <summary>
    /// Local data access layer for the configurator database.
    /// </summary>
    public partial class LocalDataAccess : IAppDataAccess, IDataAccess, System.ICloneable, System.IDisposable
    {
        /// <summary>
        /// Gets Guided Product Selection mappings from nomenclature version.
        /// </summary>
        /// <param name="nomenclatureVersion">The Nomenclature Version.</param>
        /// <returns>GPSWindowSetMapping list.</returns>
        public List<GpsWindowSetMapping> GetGuidedProductSelectionMappingsForVersion(NomenclatureVersion nomenclatureVersion)
        {
            // This cache is created lazily without taking m_oLocker, unlike the settings and
            // client grouping caches.
            if (m_oGpsBackendNameToMappingCache == null)
                m_oGpsBackendNameToMappingCache = new Dictionary<string, List<GpsWindowSetMapping>>();
            
            List<GpsWindowSetMapping> lGPSWindowSetMappings;

            //only get the windowset mappings if they aren't cached already
            if (!m_oGpsBackendNameToMappingCache.TryGetValue(nomenclatureVersion.VersionBackendName, out lGPSWindowSetMappings))
            {
                // Results are cached by VersionBackendName, so two versions with the same backend
                // name share one entry. The list is cached after filtering, and callers get that
                // same cached list instance.
                lGPSWindowSetMappings = DataAccessStatic.GetGuidedProductSelectionMappingsForVersion(nomenclatureVersion, pplusConn, m_ProviderType, m_eCurrentSchemaVersion);
                if (lGPSWindowSetMappings.Count > 0)
                {
                    // Remove the mappings of windowsets that are filtered out
                    HashSet<int> filteredWindowSets = GetFilteredWindowSetIDs();
                    // Mappings whose WindowSetID is in the filtered set are removed before
                    // caching, so they never come back from the cache.
                    if (filteredWindowSets.Count > 0)
                        lGPSWindowSetMappings.RemoveAll(x => filteredWindowSets.Contains(x.WindowSetID));
                }
                m_oGpsBackendNameToMappingCache.Add(nomenclatureVersion.VersionBackendName, lGPSWindowSetMappings);
            }
                
            return lGPSWindowSetMappings;
        }

        /// <summary>
        /// Loads the measurement type from the database.
        /// </summary>
        /// <param name="ReturnMeasurementType">The system of measurement loaded from the database.</param>
        public bool GetMeasurementType(out ManufacturerMeasurementTypes ReturnMeasurementType)
        {
            // Imperial is the default. It is returned unchanged when the setting row is missing.
            ReturnMeasurementType = ManufacturerMeasurementTypes.Imperial;

            return LoadMeasurementType(ref ReturnMeasurementType);
        }

        /// <summary>
        /// Loads the measurement type from the ConfiguratorSettings table.
        /// </summary>
        /// <param name="TargetMeasurementType">The system of measurement loaded from the database.</param>
        /// <returns>Whether the loading succeeded.</returns>
        public bool LoadMeasurementType(ref ManufacturerMeasurementTypes TargetMeasurementType)
        {
            var foundValue = false;

            // The connection is opened here if needed and left open afterwards.
            if (pplusConn.State != ConnectionState.Open) pplusConn.Open();

            if (pplusConn.State == ConnectionState.Open)
            {
                using (IDbCommand oSelect = pplusConn.CreateCommand())
                {
                    // SingleRow means at most one MeasurementType row is read, even if the name
                    // appears more than once.
                    oSelect.CommandText = "SELECT Name, Value FROM ConfiguratorSettings WHERE Name = 'MeasurementType'";

                    using (IDataReader oReader = oSelect.ExecuteReader( CommandBehavior.SingleRow))
                    {
                        while (oReader.Read())
                        {
                            int value = oReader.GetOrdinal("Value");
                           

                            if (value >= 0)
                            {
                                // The stored text must parse as an integer, or int.Parse throws.
                                // Any integer is cast to the enum without checking that it is a
                                // defined member.
                                TargetMeasurementType = (ManufacturerMeasurementTypes)(int.Parse(oReader.GetString(value)));
                                foundValue = true;
                            }                       
                        }
                    }
                }
            }

            return foundValue;
        }

        /// <summary>
        /// Checks whether the client (see oClientInfo) is part of the PK client group.
        /// NOTE: Caller should check DoesTableExist("PKClientIDs") before caling this function
        /// </summary>
        /// <param name="groupID">The PK client group ID.</param>
        /// <returns>True is the client is part of the PK client group.</returns>
        public bool IsClientInPKClientGrouping(int groupID)
        {
            // If clientInfo doesn't exist, then we can't compare, so return early
            if (oClientInfo == null)
                return false;

            lock (m_oLocker)
            {
                // Initialize the cache if it doesn't exist already
                if (m_oPKClientGroupingCache == null)
                    m_oPKClientGroupingCache = new Dictionary<int, bool>();

                bool bResult;
                // Determine if the result is in the cache yet, and add it if it's not present
                if (!m_oPKClientGroupingCache.TryGetValue(groupID, out bResult))
                {
                    bResult = DataAccessStatic.IsClientInPKClientGrouping(pplusConn, m_ProviderType, groupID, oClientInfo, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings);
                    m_oPKClientGroupingCache.Add(groupID, bResult);
                }

                return bResult;
            }
        }      

        /// <summary>
        /// Loads a ConfiguratorSettings value.
        /// This function requires that the ConfiguratorSettings.Name
        /// column equal the input key column to find the ConfiguratorSettings.Value
        /// column. This function calls into the DataAccessStatic class version of this function
        /// and caches the result.
        /// </summary>
        /// <param name="Key">Key associated with value.</param>
        /// <returns>Value for key.</returns>
        public string LoadConfiguratorSettingsValue(string Key)
        {
            lock (m_oLocker)
            {
                // Initialize the cache if it doesn't exist already
                if (m_oConfiguratorSettingsCache == null)
                    m_oConfiguratorSettingsCache = new Dictionary<string, string>();

                // Check if the key is in the cache already
                string foundValue;
                // A null result from the lookup is cached too, so a missing key is not queried
                // again.
                if (!m_oConfiguratorSettingsCache.TryGetValue(Key, out foundValue))
                {
                    // If it's not there, find it and add it to the cache
                    foundValue = DataAccessStatic.LoadConfiguratorSettingsValue(Key, pplusConn, m_eCurrentSchemaVersion, false, m_bEnableTranslator, m_oTranslator);
                    m_oConfiguratorSettingsCache.Add(Key, foundValue);
                }

                return foundValue;
            }
        }

        /// <summary>
        /// Returns the list of all WindowSetIDs matching given template attributes.
        /// </summary>
        /// <param name="ProductTypes"></param>
        /// <param name="Shapes"></param>
        /// <param name="ProductConfigurations"></param>
        /// <param name="BaseProductTypes"></param>
        /// <param name="Series"></param>
        /// <returns></returns>
        public List<int> GetWindowSetIDsForTemplateInfo(List<ProductTypes> ProductTypes, List<WindowTypes> Shapes, List<ProductConfigurations> ProductConfigurations, List<ProductTypes> BaseProductTypes, List<int> Series)
        {
            return DataAccessStatic.GetWindowSetIDsForTemplateInfo(pplusConn, false, m_eCurrentSchemaVersion, ProductTypes, Shapes, ProductConfigurations, BaseProductTypes, Series);
        }

        /// <summary>
        /// Takes in an enumerable collection of ZALRINEXProductTypeToPKAttributeRecord and
        /// returns a list of WindowSetIDs that match the searchable fields in the records.
        /// </summary>
        /// <param name="pkAttributes">Enumerable collection of ZALRINEXProductTypeToPKAttributeRecords.</param>
        /// <returns>List of WindowSetIDs that match searchable fields of given records.</returns>
        public List<int> GetWindowSetIDsForPKAttributeRecords(HashSet<ZALRINEXProductTypeToPKAttributeRecord> pkAttributes)
        {
            return DataAccessStatic.GetWindowSetIDsForPKAttributeRecords(pplusConn, false, m_eCurrentSchemaVersion, pkAttributes);
        }

        /// <summary>
        /// Returns the PKVendorBackendName associated with the brandID.
        /// </summary>
        /// <param name="brandID">The BrandID for the PKVendorBackendName.</param>
        /// <returns>The PKVendorBackendName associated with the brandID.</returns>
        public string GetPKVendorBackendName(int brandID)
        {
            string PKVendorBackendName = null;
            // Returns null when no brand matches brandID.
            Brand foundBrand = m_lBrands.Find(brandID);

            if (foundBrand != null)
                PKVendorBackendName = foundBrand.PKVendorBackendName;

            return PKVendorBackendName;
        }

        #region IAppDataAccess Members

        /// <summary>
        /// Gets the type of data connection created
        /// </summary>
        public SQLConnectionType DataAccessSQLConnectionType
        {
            get
            {
                SQLConnectionType retVal;
                if (m_ProviderType == DataProviderType.OLEDB)
                {
                    retVal = SQLConnectionType.OLEDB;
                }
                else if (m_ProviderType == DataProviderType.SQLite)
                {
                    retVal = SQLConnectionType.SQLite;
                }
                else
                {
                    // Any provider other than OLEDB or SQLite throws.
                    throw new System.NotImplementedException("Invalid connection type " + this.m_ProviderType.ToString() + ".");
                }
                return retVal;
            }
        }

        /// <summary>
        /// Creates a data connection object
        /// </summary>
        /// <returns></returns>
        public IDbConnection CreateConnectionObject()
        {
            IDbConnection connection = null;
            if (m_ProviderType == DataProviderType.OLEDB)
            {
                connection = new OleDbConnection();
            }
            else if (m_ProviderType == DataProviderType.SQLite)
            {
                // ParseViaFramework lets the connection string be parsed by the framework's
                // connection string builder rather than by the SQLite provider's own parser.
                connection = new System.Data.SQLite.SQLiteConnection() { ParseViaFramework = true };
            }
            else
            {
                throw new System.Exception("Invalid connection type");
            }
            return connection;

        }

        /// <summary>
        /// Create a data adapter object
        /// </summary>
        /// <returns></returns>
        public IDbDataAdapter CreateDataAdapterObject()
        {
            IDbDataAdapter adapter = null;
            if (m_ProviderType == DataProviderType.OLEDB)
            {
                adapter = new OleDbDataAdapter();
            }
            else if (m_ProviderType == DataProviderType.SQLite)
            {
                adapter = new System.Data.SQLite.SQLiteDataAdapter();
            }
            else
            {
                throw new System.Exception("Invalid connection type");
            }
            return adapter;
        }
        #endregion

        #region ICloneable Members

        /// <summary>
        /// Creates a clone of the current LocalDataAccess object.
        /// </summary>
        /// <returns>Clone of the current LocalDataAccess object.</returns>
        public object Clone()
        {
            return Clone(null);
        }
        #endregion
        
		/// <summary>
		/// Copies settings, caches and lookups from this instance into a new instance marked
		/// IsClone, so the copy can run in parallel. When appConfig is null the configuration of
		/// this instance is passed on instead.
		/// </summary>
		public IAppDataAccess Clone(ParadigmPlusAppConfig appConfig)
		{
			// Create the new object, with all of the items that it needs to perform its tasks
			// all pulled from the original
			//
            ZALDETIA.StockUnitDataAccess.IStockUnitDataAccess iSUDA = null;
            if (this.StockUnitDataAccess != null)
            {
                // The stock unit data access is cloned too, so the copy never shares that object
                // with this instance; a null list is passed to the stock unit Clone.
                iSUDA = this.StockUnitDataAccess.Clone((List<int>)null);
            }
            LocalDataAccess dataAccess = new LocalDataAccess();
            dataAccess.SQLiteBufferSize = SQLiteBufferSize;
            dataAccess.WorkingPath = WorkingPath;
            dataAccess.IsClone = true;

            #region Properties that may not be handled by Initialize()
            dataAccess.m_sBizSegmentCode = this.m_sBizSegmentCode;

            if (ProductGroups != null)
            {
                // A new Hashtable is built over the same entries, so adding or removing groups in
                // the clone does not change this instance. The clsProductGroup objects themselves
                // stay shared.
                dataAccess.m_ProductGroups = new Hashtable(ProductGroups);
            }
            if (ProductGroupsByName != null)
            {
                dataAccess.m_ProductGroupsByName = new Dictionary<string, TormeVex.ProductGroups.clsProductGroup>(ProductGroupsByName);
            }

            dataAccess.m_UsedProductGroupObjectFilterTypes = UsedProductGroupObjectFilterTypes;
            dataAccess.m_UsedProductGroupDatesForProductGroupLoading = m_UsedProductGroupDatesForProductGroupLoading;
            dataAccess.m_bNewDimPricingTable = m_bNewDimPricingTable;
            dataAccess.m_bEnableTranslator = m_bEnableTranslator;
            if (m_oTranslator != null)
                dataAccess.m_oTranslator = m_oTranslator.CreateCloneWithoutConnections();
            dataAccess.m_bIsNomenclatureBrand = m_bIsNomenclatureBrand;
            // The filter rules are rebuilt through serialization into a fresh rule set instead of
            // being shared. A non-null but empty rule set gives an empty rule set, not null, and
            // null stays null.
            TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet theRuleset = null;
            if (CentralizedProductFilterRules != null)
            {
                theRuleset = new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet();
                if (CentralizedProductFilterRules.Count > 0)
                {
                    theRuleset.LoadSerialization(CentralizedProductFilterRules.GetSerialization());
                    // The lookup table is rebuilt after loading because the serialization holds
                    // only the rules.
                    theRuleset.BuildFilterRulesHashTable();
                }
            }
            #endregion
            
            // Initialize runs before the paths and caches below are assigned. Whatever it sets for
            // those members is overwritten by the values copied from this instance.
            dataAccess.Initialize(DatabasePath, preferences, m_sBrabeRenDB, sSecurityXML,
                (IASIClassFactory)((ICloneable)moClassFactory).Clone(), oUser, oClientInfo, ppl, ePKDataMethod, appConfig ?? m_oAppConfig, m_iPKVersion,
                DataAccessStatic.GetPropertyBagForClone(this.m_ahPropertyBag), // This way we can avoid users of the clone messing with our data, and we don't have to worry about translations
                dtEffectiveDate, m_dtMarkupDate, m_bEnableTranslator, m_oQuote,
                m_lBrands, m_iCurrentBrandID, m_eUserType, BackendMeasurementType, m_sPKCustomSetupChargeName, iSUDA, m_eCurrentSchemaVersion,
                m_oAvailableDiscounts, m_oAvailablePromotions, m_oAppliedPromotions, m_oWarrantiesAvailable, m_oProductGroupHelper.CompareDate, m_oBrandInitList, m_sDBPassword, theRuleset,
                m_eWebContext);
            
            dataAccess.DLLList = DLLList;
			dataAccess.DebugMode = this.DebugMode;
			dataAccess.OperatingPath = OperatingPath;
			dataAccess.AppDomainPrivatePath = AppDomainPrivatePath;
			// PKDataCache is cleared rather than copied, so the clone builds its own.
			dataAccess.PKDataCache = null;
            dataAccess.PricingVersion = PricingVersion;
			// Default values
			dataAccess.AppPath = AppPath;
			dataAccess.AppMDBPath = AppMDBPath;
            dataAccess.AppImagesPath = AppImagesPath;
			dataAccess.ConfiguratorPath = ConfiguratorPath;
			dataAccess.ConfiguratorImagesPath = ConfiguratorImagesPath;
			dataAccess.PKPath = PKPath;
			dataAccess.PKMDBPath = PKMDBPath;
			dataAccess.ConfiguratorImagesRelativePath = ConfiguratorImagesRelativePath;
            dataAccess.InSunRoomConfigurator = InSunRoomConfigurator;
            dataAccess.UseRaptorDB = UseRaptorDB;

			dataAccess.m_iWSID = this.m_iWSID;

            #region Caches and Lookups

            #region Make copies where necessary (manual)
            // Make copies of the appropriate caches, if they are present.

            if (_NFRCGroupCache != null)
            {
                // NOTE: we don't want to create a clone of any of the NFRCGroup2s contained within.
                dataAccess._NFRCGroupCache = new Dictionary<NFRCWindow, List<NFRCGroup2>>(_NFRCGroupCache);
            }

            if (_NFRCValueLookupCache != null)
            {
                // NOTE: we don't want to create a clone of any of the NFRCValue2s contained within.
                dataAccess._NFRCValueLookupCache = new Dictionary<NFRCWindow, Dictionary<int, NFRCValue2>>(_NFRCValueLookupCache);
            }

            if (NFRC_Cache != null)
            {
                // NOTE : we don't want to create a clone of any of the contained NFRC data.
                dataAccess.NFRC_Cache = new ZALDETIACacheGeneric<NFRCQuestionSet, Tuple<NFRCCacheResults, List<NFRCAnswerValues>>>(NFRC_Cache);
            }

            if (m_CallSizeCache != null)
            {
                // NOTE: we don't want to create a clone of any of the CallSize Dimension Answer Target Values within.
                dataAccess.m_CallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>(m_CallSizeCache);
            }

            if (m_ExtraCallSizeCache != null)
            {
                // NOTE: we don't want to create a clone of any of the Extra CallSize Dimension Answer Target Value Lists within.
                dataAccess.m_ExtraCallSizeCache = new ZALDETIACacheGeneric<string, DimensionAnswerTargetValueList>(m_ExtraCallSizeCache);
            }

            if (m_FilteredWindowSetsCache != null)
            {
                // NOTE: we don't want to create a clone of any of the automatic filtering WindowSetID data.
                dataAccess.m_FilteredWindowSetsCache = new HashSet<int>(m_FilteredWindowSetsCache);
            }

            if (m_HMullCache != null)
            {
                // NOTE: we don't want to create a clone of any of the HMullCache data.
                dataAccess.m_HMullCache = new ZALDETIACacheGeneric<int, Mull>(m_HMullCache);
            }

            if (m_VMullCache != null)
            {
                // NOTE: we don't want to create a clone of any of the VMullCache data.
                dataAccess.m_VMullCache = new ZALDETIACacheGeneric<int, Mull>(m_VMullCache);
            }

            // in-memory only list - no cloning required.
            dataAccess.m_lDeferredConversionData = m_lDeferredConversionData;

            if (m_LimValCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_LimValCache data.
                dataAccess.m_LimValCache = new ZALDETIACacheGeneric<string, LimitationValueList>(m_LimValCache);
            }

            if (m_oConfiguratorSettingsCache != null)
            {
                // NOTE: we don't want to create a clone of any of the Config Setting data.
                dataAccess.m_oConfiguratorSettingsCache = new Dictionary<string, string>(m_oConfiguratorSettingsCache);
            }

            if (m_oDimAttrBestFitCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_oDimAttrBestFitCache data.
                dataAccess.m_oDimAttrBestFitCache = new Dictionary<string, string>(m_oDimAttrBestFitCache);
            }

            if (m_oDimAttrSingleCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_oDimAttrSingleCache data.
                dataAccess.m_oDimAttrSingleCache = new Dictionary<string, string>(m_oDimAttrSingleCache);
            }

            if (m_oDimAttrSingleIDCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_oDimAttrSingleIDCache data.
                dataAccess.m_oDimAttrSingleIDCache = new Dictionary<string, Guid>(m_oDimAttrSingleIDCache);
            }

            if (m_OffsetCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_OffsetCache data.
                dataAccess.m_OffsetCache = new ZALDETIACacheGeneric<string, DrawingOffsetList>(m_OffsetCache);
            }

            if (m_oPKClientGroupingCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_oPKClientGroupingCache data.
                dataAccess.m_oPKClientGroupingCache = new Dictionary<int, bool>(m_oPKClientGroupingCache);
            }

            if (m_oRetailProductCategoryCache != null)
            {
                // NOTE: we don't want to create a clone of the RetailProductCategoryMappings themselves, just the dictionary.
                dataAccess.m_oRetailProductCategoryCache = new Dictionary<int, List<RetailProductCategoryMapping>>(m_oRetailProductCategoryCache);
            }

            if (m_TemplatedWindowCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_TemplatedWindowCache data.
                dataAccess.m_TemplatedWindowCache = new ZALDETIACacheGeneric<string, AWindow>(m_TemplatedWindowCache);
            }

            if (m_WindowsetCallSizeCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_WindowsetCallSizeCache data.
                dataAccess.m_WindowsetCallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>(m_WindowsetCallSizeCache);
            }

            if (m_WrapQACache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_WrapQACache data.
                dataAccess.m_WrapQACache = new ZALDETIACacheGeneric<int, QuestionGroupList>(m_WrapQACache);
            }

            if (oCache != null)
            {
                // NOTE: we don't want to create a clone of any of the oCache data.
                dataAccess.oCache = new ZALDETIACache(oCache);
            }

            if (oParametricCache != null)
            {
                // NOTE: we don't want to create a clone of any of the oParametricCache data.
                dataAccess.oParametricCache = new ZALDETIACache(oParametricCache);
            }

            if (m_WindowSetCache != null)
            {
                // NOTE: we don't want to create a clone of any of the m_WindowSetCache data.
                dataAccess.m_WindowSetCache = new ZALDETIACacheGeneric<int, AWindowset>(m_WindowSetCache);
            }
            dataAccess.m_oCachedWindowDimensionGroup = m_oCachedWindowDimensionGroup;    // This is a shallow copy...should be ok
            dataAccess.m_oCachedWrappingQAGroup = m_oCachedWrappingQAGroup;    // This is a shallow copy...should be ok
            dataAccess.m_oCachedGrilleGroup = m_oCachedGrilleGroup;    // This is a shallow copy...should be ok
            if (m_dicEntryDoorGlassDefinitions != null)
            {
                // NOTE: we don't want to create a clone of any of the EntryDoorGlassDefinitions within.
                dataAccess.m_dicEntryDoorGlassDefinitions = new Dictionary<string, EntryDoorGlassDefinition>(m_dicEntryDoorGlassDefinitions);
            }

            if (m_QuestionFilteringLookupTable != null)
            {
                // Only the outer dictionary is rebuilt. The inner List<List<string>> values are
                // the same objects as in this instance.
                var tmpQFLT = new Dictionary<int, List<List<string>>>();
                foreach (KeyValuePair<int, List<List<string>>> outerList in m_QuestionFilteringLookupTable)
                {
                    tmpQFLT.Add(outerList.Key, outerList.Value);
                }
                dataAccess.m_QuestionFilteringLookupTable = tmpQFLT;
            }
            #endregion

            #region Those that can be copied via the '=' operator
            dataAccess.m_iCachedMappingRuleVersionID = this.m_iCachedMappingRuleVersionID;
            // These mapping rule and nomenclature caches are shared by reference. A change to
            // their contents shows in both instances, but a reassignment in either one does not.
            dataAccess.m_oCachedMappingRules = this.m_oCachedMappingRules;
            dataAccess.m_oCachedMappingRulesPerAnswer = this.m_oCachedMappingRulesPerAnswer;
            dataAccess.m_oCachedNomenclatureVersionID = this.m_oCachedNomenclatureVersionID;
            dataAccess.m_oEffectiveNomenclatureVersions = this.m_oEffectiveNomenclatureVersions;

            // NOTE: we don't want to clone the cached question sets from it
            if (m_oSeriesFamilyCache != null)
            {
                // The series family cache is shared, not copied, so a cache built lazily by either
                // instance after cloning stays with that instance. GetSeriesFamily and
                // GetAllSeriesFamilies fill it only when it is null.
                dataAccess.m_oSeriesFamilyCache = this.m_oSeriesFamilyCache;
            }

            if (m_oCacheSettings != null)
                dataAccess.m_oCacheSettings = m_oCacheSettings;
            #endregion

            // m_oCache and m_oCacheSettings are shared by both instances. They are also passed to
            // IsClientInPKClientGrouping.
            if (m_oCache != null)                         { dataAccess.m_oCache = m_oCache; }
            #endregion

			return dataAccess;
		}

        #region GetAllGrilleAppAndGrillePatternQuestionDisplayNames

        /// <summary>
        /// Retrieves the ZALDETIA_Translation messages that represent the names of the Special Application (grille) 
        /// and Grille Pattern questions from each available question set.  Uses the current database
        /// connection for the local data access instance.  Please note that this method may take some time
        /// to execute, given that all question sets will be loaded, and the names of each Special Application
        /// Grille and Grille Pattern Question and Answer will be retrieved.
        /// </summary>
        /// <param name="AllGrilleAppQuestions">
        /// List in which Special Application Grille Question names will be saved.  
        /// Translated when translator is valid.
        /// </param>
        /// <param name="AllGrillePatternQuestions">
        /// List in which Grille Pattern Question Names will be saved.  
        /// Translated when translator is valid.
        /// </param>
        public void GetAllGrilleAppAndGrillePatternQuestionDisplayNames(List<string> AllGrilleAppQuestions, List<string> AllGrillePatternQuestions)
        {
            DataAccessStatic.GetAllGrilleAppAndGrillePatternQuestionDisplayNames(AllGrilleAppQuestions, AllGrillePatternQuestions, pplusConn, m_bEnableTranslator, m_oTranslator, false, ePKDataMethod);
        }
        #endregion

        #region GetTransformationMappings
        /// <summary>
        /// Retrieves the transformation mapping records for the given source WSIDs.
        /// </summary>
        /// <param name="SourceWSIDs">Source WSIDs.</param>
        /// <returns>
        /// List of Transformation Mapping objects for the given source WSIDs.
        /// </returns>
        public List<TransformationMapping> GetTransformationMappings(List<int> SourceWSIDs)
        {
            return DataAccessStatic.GetTransformationMappings(SourceWSIDs, pplusConn);
        }
        #endregion

        #region ClearPropertyBag
        /// <summary>
        /// Clears all locally cached data from the PropertyBag.
        /// </summary>
        public void ClearPropertyBag()
        {
            m_ahPropertyBag.Clear();
        }
        #endregion

		#region GetTransformationPKInfo
		public TransformationPKInfoList GetTransformationPKInfo(string localCPDatabaseLocation)
		{
			if (!string.IsNullOrWhiteSpace(localCPDatabaseLocation) && File.Exists(localCPDatabaseLocation))
			{
				return BrabeRenLocalDataAccess.GetTransformationPKInfoStatic(localCPDatabaseLocation);
			}
			else
			{
				// No database could be loaded
				return new TransformationPKInfoList();
			}
		}
		#endregion
		#region GetAvalailableDiscounts
		public TormeVex.DiscountInfoList GetAvailableDiscounts()
		{
			return m_oAvailableDiscounts;
		}
		#endregion

        #region GetAssociatedProductBackendName
        /// <summary>
        /// Gets the associated backend name of the product (i.e. the product line or subline names) that are associate with a product tree
        /// </summary>
        /// <param name="wsid">Windowset ID.  Associated Product Group IDs for the Windowset are queried for first.</param>
        /// <param name="treeIDs">Product line ID, or Subline ID in the case.</param>
        /// <returns>The backend name of the product group</returns>
        public List<string> GetAssociatedProductGroups(int wsid, int[] treeIDs)
        {
            List<string> productTreeIDs = new List<string>();
            List<string> retval = new List<string>();
            Dictionary<int, List<string>> allAssociatedProductGroupsFromWSIDOrProductTreeIDs = new Dictionary<int,List<string>>();
            
            // First, try the WSID
            if (treeIDs.Length > 0)
            {
                foreach (int i in treeIDs)
                {
                    productTreeIDs.Add(i.ToString());
                }

                StringBuilder sb = new StringBuilder();
                // The IDs are integers formatted into the SQL text. Rows linked to the windowset
                // and rows linked to any tree ID come back in a single query.
                sb.AppendLine("SELECT PGL.ObjectIDInt, PG.Name FROM ProductGroupLinks PGL");
                sb.AppendLine("INNER JOIN ProductGroups PG ON PG.ID = PGL.ProductGroupID");
                sb.AppendLine("WHERE ( PGL.LinkType =");
                sb.Append((int)TormeVex.ProductGroups.ProductGroupLinkTypes.WindowSet);
                sb.Append(" AND PGL.ObjectIDInt = ");
                sb.Append(wsid);
                sb.Append(")");
                sb.AppendLine("OR (PGL.LinkType = ");
                sb.Append((int)TormeVex.ProductGroups.ProductGroupLinkTypes.TreeNode);
                sb.Append(" AND PGL.ObjectIDInt IN ( ");
                sb.Append(String.Join(",", productTreeIDs.ToArray()));
                sb.Append("));");

                using (DbCommand selectCommand = DBFactory.GetCommand(m_ProviderType, sb.ToString(), pplusConn))
                {
                    using (DbDataReader reader = selectCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Rows are grouped by ObjectIDInt without regard to LinkType. A
                            // product tree ID that equals wsid is merged into the windowset entry.
                            int wsidOrProductTreeIDInt = Convert.ToInt32(reader[0]);
                            if (!allAssociatedProductGroupsFromWSIDOrProductTreeIDs.ContainsKey(wsidOrProductTreeIDInt))
                            {
                                allAssociatedProductGroupsFromWSIDOrProductTreeIDs.Add(wsidOrProductTreeIDInt, new List<string>());
                            }

                            allAssociatedProductGroupsFromWSIDOrProductTreeIDs[wsidOrProductTreeIDInt].Add(reader[1].ToString());
                        }
                    }
                }

                // Groups linked directly to the windowset take priority. Otherwise the first tree
                // ID in array order that has any groups is used.
                if (allAssociatedProductGroupsFromWSIDOrProductTreeIDs.ContainsKey(wsid))
                {
                    // The list from the lookup dictionary is returned directly. That dictionary is
                    // local, so the caller owns the list.
                    retval = allAssociatedProductGroupsFromWSIDOrProductTreeIDs[wsid];
                }
                else
                {
                    // else, try the productTreeIDs
                    foreach (int productLineID in treeIDs)
                    {
                        if (allAssociatedProductGroupsFromWSIDOrProductTreeIDs.ContainsKey(productLineID))
                        {
                            retval = allAssociatedProductGroupsFromWSIDOrProductTreeIDs[productLineID];
                            break;
                        }
                    }
                }
            }

            return retval;
        }
        #endregion

		#region LoadTranslationsData
		/// <summary>
		/// Method which loads all of the Translation Data from ZALDETIA_Translations.
		/// </summary>
		public void LoadTranslationsData()
		{
            DataAccessStaticPublic.LoadPriceModsTranslations(pplusConn, false);
		}
		#endregion

        #region DetermineCPRFForWindowsetOrSeries
        /// <summary>
        /// Determines the CPRF for a particular windowset or series ID.
        /// </summary>
        /// <param name="iWindowSet">
        /// The windowset ID.
        /// </param>
        /// <param name="iSeriesID">
        /// The series ID.
        /// </param>
        /// <returns>
        /// True if the product is CP-restricted; false otherwise.
        /// </returns>
        public bool DetermineCPRFForWindowsetOrSeries(int? iWindowSet, int? iSeriesID)
        {
            return (DataAccessStatic.DetermineCPRFForWindowsetOrSeries(iWindowSet, iSeriesID, this.CentralizedProductFilterRules).Equals(CommonLibrary.ProductGroups.FilteringTypes.OnlyVendorApproved));
        }
        #endregion
        #region Miscellaneous Methods
        /// <summary>
        /// Get the publish version number of the current database
        /// </summary>
		/// <returns>
		/// Int representing the version
		/// </returns>
        public int GetPublishVersion() { return DataAccessStatic.GetPublishVersion(m_eCurrentSchemaVersion, pplusConn); }

		/// <summary>
		/// Get the Table Header and Footer values for the Heights
		/// </summary>
		/// <returns>
		/// A dictionary.  The keys of this dictionary will be one of the SizeHeight* values belonging to the TipToTipTypes enum.
		/// The values of this dictionary will be the associated values located in the ColumnHeaders table of the configurator database.
		/// </returns>
        public Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders() { return DataAccessStatic.GetCallSizeGridHeaders(m_eCurrentSchemaVersion, pplusConn, m_bEnableTranslator, m_oTranslator); }

        public bool UsesCallSizeGridForWindow(string shortDescription)
        {
            return DataAccessStatic.UsesCallSizeGridForWindow(m_ProviderType, m_eCurrentSchemaVersion, pplusConn, shortDescription);
        }

        public bool UsesCallSizeGridForWindowset(string shortDescription)
        {
            return DataAccessStatic.UsesCallSizeGridForWindowset(m_ProviderType, m_eCurrentSchemaVersion, pplusConn, shortDescription);
        }

		public ALook<ABaseLook, IStandardSizeRecommendation, IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection> LoadLook(Guid layoutAnswerID)
		{
			// Looks are loaded only from schema Forth onward and only when AllowLooks is set.
			// Otherwise the result is null.
			if (m_eCurrentSchemaVersion >= DBSchemaVersions.Forth && m_oAppConfig.AllowLooks)
			{
				return DataAccessStatic.LoadLook(layoutAnswerID, pplusConn, GetLibraryClass());
			}

			return null;
		}
		public List<IStandardSizeRecommendationAward> LoadAwards()
		{
			// Awards need schema Eighth or later and AllowLooks. Otherwise the result is null.
			if(m_eCurrentSchemaVersion >= DBSchemaVersions.Eighth && m_oAppConfig.AllowLooks)
				return DataAccessStatic.LoadAwards(pplusConn, ConfiguratorImagesPath, m_bEnableTranslator, m_oTranslator);

			return null;
		}

		public int? GetDefaultStepSetID()
		{
			int? stepSetID = default(int?);

            // Step sets exist only from schema Thirty_Second onward. Older schemas give null.
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Thirty_Second)
			{
				stepSetID = DataAccessStatic.GetDefaultStepSetID(pplusConn);
			}
			return stepSetID;
		}

		public CommonLibrary.NameValue.NameIDList GetStepSetNames()
		{
			return DataAccessStatic.GetStepSetNames(pplusConn, m_eCurrentSchemaVersion);
		}

		public AvailableStepSetInformation GetStepSetInformation(int stepSetID)
		{
			AvailableStepSetInformation stepSet = null;
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Thirty_Second)
			{
				stepSet = DataAccessStatic.GetStepSetInformation(stepSetID, pplusConn, CurrentBrandID, m_bEnableTranslator, m_oTranslator);
			}

			return stepSet; 
		}

        /// <summary>
        /// Gets the product categories.
        /// </summary>
        /// <param name="catalogLevelProductCategoryID">The catalog level product category ID.</param>
        /// <returns></returns>
        /// <remarks> Not supported for local data access. Use remote mode.</remarks>
        /// <exception cref="System.NotImplementedException">GetProductCategories is not supported for local data access. Use remote mode.</exception>
        public CommonLibrary.InTreeList GetProductCategories(int catalogLevelProductCategoryID)
        {
            throw new NotImplementedException("GetProductCategories is not supported for local data access. Use remote mode.");
        }

        #region NFRC cached values lookup stuff
        /// <summary>
        /// Returns a collection of NFRC Values based on a collection of
        /// answer name to answer value pairs
        /// </summary>
        /// <param name="dFields">Name value pair list of NFRC fields and corresponding values.</param>
        /// <param name="UFactor">
        /// UFactor value (returned as out parameter).
        /// If the number of matches for this search is not 1, this can return 
        /// an invalid value.
        /// </param>
        /// <param name="CR">
        /// ControlRatio value (returned as out parameter).  
        /// If the number of matches for this search is not 1, this can return 
        /// an invalid value.
        /// </param>	
        /// <param name="SHGC">
        /// SHGC (Solar Heat Gain Coefficient) value (returned as out parameter).  
        /// If the number of matches for this search is not 1, this can return 
        /// an invalid value.
        /// </param>
        /// <param name="VT">
        /// VT (Visible Transmittance) value (returned as out parameter).  
        /// If the number of matches for this search is not 1, this can return 
        /// an invalid value.
        /// </param>
        /// <param name="extraFields">
        /// Any fields not in the passed NFRCFields parameter (returned as out parameter).
        /// If the number of matches for this search is not 1, this can return 
        /// an invalid value.
        /// </param>
        /// <returns>value result</returns>
        public bool GetNFRCValues(Dictionary<NFRCFields, string> dFields, out float UFactor, out float CR, out float SHGC, out float VT, out string extraFields, out string CPD)
        {
            // OnDemandConnection wraps the shared connection for the length of this call.
            using (OnDemandConnection oDbConn = new OnDemandConnection(this.pplusConn))
            {
                // The column list is passed by ref, so the lookup can fill it once and keep it on
                // this instance for later calls.
                return DataAccessStatic.GetNFRCRatingsValuesUsingCacheFirstImplementation(oDbConn, dFields, NFRC_Cache, ref m_oNFRCRatingsDynamicTableColumnList, false, out UFactor, out CR, out SHGC, out VT, out extraFields, out CPD, m_iPKVersion);
            }
        }

        /// <summary>
        /// Find all NFRC values or some for an arbitrary amount of fields
        /// </summary>
        /// <param name="dFields">NFRC fields.</param>
        /// <param name="ReturnAmbiguousEntriesLimit">returnAmbiguousEntriesLimit</param>
        /// <param name="Ambiguous">True if no fields used for search (Every window then matched)
        ///  or if ambiguous search goes over ReturnAmbiguousEntriesLimit.</param>
        /// <returns>The found NFRC values.</returns>
        public List<NFRCAnswerValues> GetNFRCValues(Dictionary<NFRCFields, NFRCFieldInfo> dFields, int ReturnAmbiguousEntriesLimit, out bool Ambiguous)
        {
            using (OnDemandConnection oDbConn = new OnDemandConnection(this.pplusConn))
            {
                return DataAccessStatic.GetNFRCRatingsValuesUsingCacheCurrentImplementation(oDbConn, dFields, NFRC_Cache, ref m_oNFRCRatingsDynamicTableColumnList, false, ReturnAmbiguousEntriesLimit, out Ambiguous, m_iPKVersion);
            }
        }
        #endregion

        #region Translator implementation
        // Note: When updating these summaries, use the descriptions and details found 
        // in the DataAccessInterface.IDataAccess interface.
		/// <summary>
		/// Method that translates the given key value into the equivalent local language description in ZALDETIA_Translations.
		/// </summary>
		/// <param name="keyColumnValue">The value of the key column in the given table.  Uses "InterfaceStandardMessages" for the messages table</param>
		/// <param name="translationTable">The table containg the key and the corresponding description to translate</param>
		/// <returns>If any data found in ZALDETIA_Translations, returns the local description correpsponding to the specified key.
		/// Else returns the key id.</returns>
        [Obsolete("You should use the overloaded method which requires to pass in key column and translate column parameters")]
		public string TranslateMessage(string keyColumnValue, TranslationTables translationTable)
		{
			if (m_oTranslator != null)
			{
				// Only tables that map to exactly one translation column can be translated here.
				// Other tables return the key unchanged.
				List<string> lColumnNames = Translator.GetTranslationColumnsForTable(translationTable);
				// if there is only one column in this translation map, we can still try to translate using the old method.
				if (lColumnNames != null && lColumnNames.Count == 1)
				{
					string toTranslateColumnName = lColumnNames[0];
					return DataAccessStatic.Translate(keyColumnValue, translationTable, keyColumnValue, toTranslateColumnName, m_bEnableTranslator, m_oTranslator);
				}
			}

		//NOTE: DID NOT FIND, RETURNED DEFAULT (i.e. id, in this case)		
		    return keyColumnValue;

		}

        /// <summary>
        /// Translates message
        /// </summary>
        /// <param name="defaultValue">The default value to return if cannot translate or cannot find a translation.</param>
        /// <param name="keyColumnValue">The value of the key column in the given table</param>
        /// <param name="translationTable">The table containg the key and the corresponding description to translate. 
        /// These can be found in the enumeration <see cref="T:WeltaRia.TranslationTables"/></param>
        /// <param name="toTranslateColumnName">The column name in the  translation table which contains the text that corresponds with the key value.</param>
        /// <returns>If any data found in ZALDETIA_Translations, returns the local description correpsponding to the specified key.
        /// Else returns the default value.</returns>
        public string TranslateMessage(string defaultValue, string keyColumnValue, TranslationTables translationTable, string toTranslateColumnName)        
        {
            if (m_oTranslator != null)
            {
                // m_bEnableTranslator is passed to Translate. A non-null translator with
                // translation turned off is handled there, not here.
                return DataAccessStatic.Translate(defaultValue, translationTable, keyColumnValue, toTranslateColumnName, m_bEnableTranslator, m_oTranslator);
            }
            
            return defaultValue;
        }

		/// <summary>
		/// Get a translated PK message from ZALDETIA_Translations given the message ID in the StandardPKMessages table of the configurator
		/// </summary>
		/// <param name="messageId">The identifier of the record in the StandardPKMessages table of the configurator database.</param>
		/// <param name="defaultValue">What to return if the translation was not found or did not succeed.</param>
		/// <returns>The translated text or the given default value</returns>
		public string GetStandardPKMessageTranslation(int messageId, string defaultValue)
		{
            // The message ID becomes the key. The text is taken from the DisplayMessage column of
            // the PKStandardMessages translation table.
            return TranslateMessage(defaultValue, messageId.ToString(), TranslationTables.PKStandardMessages, "DisplayMessage");
		}
        #endregion
        /// <summary>
        /// Get a Layer ID by using the Name of the Layer
        /// </summary>
        /// <param name="displayName"></param>
        /// <returns>LayerID if exists, empty if doesn't exist</returns>
        public string GetLayerIDByName(string displayName)
        {
            string layerID = string.Empty;
			// Older schemas always return an empty string.
			if (m_eCurrentSchemaVersion >= DBSchemaVersions.Twenty_Ninth)
			{
                string layerIDSql = "SELECT ID FROM StandardPKMessages WHERE DisplayMessage = @DisplayMsssage";
				using (DbCommand getLayerID =
				    DBFactory.GetCommand(this.m_ProviderType, layerIDSql, this.pplusConn))
				{
                    getLayerID.Parameters.Add(DBFactory.GetParameter(this.m_ProviderType, "@DisplayMsssage", displayName));
					
					using (DbDataReader reader = getLayerID.ExecuteReader())
					{
						while (reader.Read())
						{
                            // The first non-null ID returns at once. When no row matches, the
                            // result is an empty string, not null.
                            if (reader["ID"] != System.DBNull.Value)
							{
								return reader["ID"].ToString();
							}
						}
				    }
				}
			}

            return layerID;
        }

        #region GetSeriesImage
        /// <summary>
        /// Returns the series image for a particular WSID.
        /// </summary>
        /// <param name="iWindowsetID">WSID to look up series image for.</param>
        /// <param name="iSeriesID">Upon successful completion of this call, set to the series that the WSID belongs to..</param>
        /// <returns>The Series Image associated to the passed in WSID.</returns>
		public string GetSeriesImage(int iWindowsetID, out int iSeriesID)
		{
            return DataAccessStatic.GetSeriesImage(pplusConn, iWindowsetID, out iSeriesID, m_eCurrentSchemaVersion);
        }
        #endregion
    
        #region FetchSeriesFamiliesFromCache

        /// <summary>
        /// Gets the Series Family with the given ID from the Series Family cache.
        /// </summary>
        /// <param name="seriesFamilyID">The ID of the selected series family</param>
        /// <returns>The Series Family, or null if not found.</returns>
        public Template GetSeriesFamily(int seriesFamilyID)
        {
            Template seriesFamily = null;

            if (m_oSeriesFamilyCache == null)
            {
                // Initialize the list of Series Families.
                m_oSeriesFamilyCache = DataAccessStatic.GetSeriesFamilyCache(pplusConn, 
                    m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);
            }

            // Check the dictionary for the key to see if the Series Family object exists.
            m_oSeriesFamilyCache.TryGetValue(seriesFamilyID, out seriesFamily);

            return seriesFamily;
        }

        /// <summary>
        /// Gets all Series Family in the database
        /// </summary>
        /// <returns>The Series Families</returns>
        public IEnumerable<Template> GetAllSeriesFamilies()
        {
            if (m_oSeriesFamilyCache == null)
            {
                // Initialize the list of Series Families.
                m_oSeriesFamilyCache = DataAccessStatic.GetSeriesFamilyCache(pplusConn, 
                    m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);
            }

            // Returns the live value collection of the cache, not a copy.
            return m_oSeriesFamilyCache.Values;
        }
        #endregion

        /// <summary>
        /// Returns the seriesfamilyID for the given windowset.
        /// </summary>
        /// <param name="windowsetID">Windowset ID</param>
        /// <returns>ID for the Series Family</returns>
        public int GetSeriesFamilyIDForWindowSet(int windowsetID)
        {
            return DataAccessStatic.GetSeriesFamilyIDForWindowSet(
                pplusConn, m_eCurrentSchemaVersion, windowsetID);
        }

        /// <summary>
        /// Returns the full path to the Access Database.
        /// </summary>
        /// <param name="sqlToAccessDbRelativePath">Access Database relative path.</param>
        /// <returns>Full path to Access Database.</returns>
        public string GetLocalSqlToAccessDBFullPath(string sqlToAccessDbRelativePath)
        {
            return DataAccessStatic.GetLocalSqlToAccessDBFullPath(sqlToAccessDbRelativePath, m_oAppConfig, m_sAppMDBPath);

        }

        /// <summary>
        /// Creates a connection to the Access Database.
        /// </summary>
        /// <param name="sqlToAccessDbRelativePath">Access Database relative path.</param>
        /// <param name="sqlToAccessPasswordAccessKey">Access Database password access key.</param>
        /// <returns>The connection to the Access Database.</returns>
        public IDbConnection GetLocalSQLToAccessDBConnection(string sqlToAccessDbRelativePath, string sqlToAccessPasswordAccessKey)
        {
            return DataAccessStatic.GetLocalSQLToAccessDBConnection(sqlToAccessDbRelativePath, sqlToAccessPasswordAccessKey, m_oAppConfig, m_sAppMDBPath);
        }

    #region Fetching AB Test Active State


        private object ABTestingEvalutatorState { get; set; }
        private IsTestCodeActiveHandler ABTestingTestCodeHandler { get; set; }
        private IsActionCodeActiveHandler ABTestingActionCodeHandler { get; set; }

        /// <summary>
        /// The state object is stored along with the handlers, so it can be passed back to them as
        /// evalutatorState.
        /// </summary>
        public void SetABTestCodeEvaluator(object evalutatorState, IsTestCodeActiveHandler testCodeHandler, IsActionCodeActiveHandler actionCodeHandler)
        {
            ABTestingEvalutatorState = evalutatorState;
            ABTestingTestCodeHandler = testCodeHandler;
            ABTestingActionCodeHandler = actionCodeHandler;
        }

        #endregion  
        #endregion
    }
}
