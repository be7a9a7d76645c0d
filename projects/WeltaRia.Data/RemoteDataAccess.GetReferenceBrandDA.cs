using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Runtime.Caching;

using TormeVex;
using TormeVex.Security;
using TormeVex.Brands;
using TormeVex.Preferences;
using ZALDETIA.User;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;

namespace WeltaRia.Data
{
    /// <summary>
    /// This class provides all the data access needed for the Paradigm+ application.
    /// All interaction with the Paradigm+ database will be performed within this class.
    /// This class was created to replace the need for stored procedures since they have become too
    /// restrictive with the ever-changing database structure.
    /// </summary>
    public partial class RemoteDataAccess : IAppDataAccess, ICloneable, IDisposable
    {
        /* BRAND METHODS (START) - These methods are only used for demo environments */

        /// <summary>
        /// Gets a RemoteDataAccess that is configured for accessing reference brand database
        /// specified in the database's brand table. Note that calling this method ensures that
        /// the configuration file will be loaded for the reference brand only if it is active
        /// for the current site.
        /// </summary>
        /// <param name="brandID">Database brand ID</param>
        /// <returns>Data access for the reference brand</returns>
        private RemoteDataAccess GetReferenceBrandDA(int brandID)
        {
            // The dictionary is created on first use, with its capacity set to the number of init
            // items (0 when there is no list).
            if (m_dicBrandToDA == null)
                m_dicBrandToDA = new Dictionary<int, RemoteDataAccess>(m_oBrandInitList == null ? 0 : m_oBrandInitList.Count);
                
            RemoteDataAccess brandDA;

            // Each reference brand's data access is built once per instance and reused after that.
            if (!m_dicBrandToDA.TryGetValue(brandID, out brandDA))
            {
                BrandDataAccessInitialization oInitItem = null;
                if (m_oBrandInitList != null)
                    oInitItem = m_oBrandInitList.Find(oItem => oItem.BrandID == brandID);
                // A brand is accepted only if it is in the initialization list and is also
                // returned by the database as a referenced brand of the current brand.
                bool bBrandInitValid = oInitItem != null;
                if (bBrandInitValid)
                    bBrandInitValid = GetReferencedBrandIDs().Contains(brandID);
                if (!bBrandInitValid)
                    throw new ApplicationException("The requested brand ID " + brandID.ToString() +
                        " is not a valid reference brand. Ensure the reference brand is active, has been released, and is listed as a dependency of the current brand ID " + CurrentBrandID.ToString() + ".");
                // BRAND-AGNOSTIC DATA CODE
                Hashtable ahPropertyBag = new Hashtable();
                // Only these three property bag entries are carried over to the reference brand's
                // data access.
                if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("DesignPoint"))
                    ahPropertyBag.Add("DesignPoint", m_ahPropertyBag["DesignPoint"]);
                if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("TabletBrabeRen"))
                    ahPropertyBag.Add("TabletBrabeRen", m_ahPropertyBag["TabletBrabeRen"]);
                if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("WebAPI"))
                    ahPropertyBag.Add("WebAPI", m_ahPropertyBag["WebAPI"]);
                // BRAND-AGNOSTIC DATA CODE
                // We need to create one AppConfig object per brand, but uses shared locks across all of them, so
                // create a copy bound to the new brand ID.
                ParadigmPlusAppConfig appConfig = new ParadigmPlusAppConfig(m_oAppConfig, brandID);
                // The new data access takes connection strings, paths, preferences and pricing
                // items from the brand's init item, and takes user, dates, flags and version data
                // from this instance.
                brandDA = new RemoteDataAccess();
                brandDA.WorkingPath = oInitItem.WorkingPath;
                brandDA.Initialize(oInitItem.PPDatabaseString, oInitItem.Preferences,
                    oInitItem.CPDatabaseString, sSecurityXML, moClassFactory, oUser, oInitItem.Client,
                    ppl, oInitItem.PKDataMethod, appConfig, oInitItem.PKVersion, ahPropertyBag, dtEffectiveDate,
                    m_dtMarkupDate, m_bEnableTranslator, oInitItem.Quote, m_lBrands, oInitItem.BrandID, m_eUserType,
                    m_eBackendType, m_oAppConfig.PKCustomSetupChargeName, null, null, oInitItem.Discounts,
                    oInitItem.Promotions, oInitItem.AppliedPromotions, oInitItem.Warranties,
                    m_oProductGroupHelper.CompareDate, m_oBrandInitList, CentralizedProductFilterRules, m_eWebContext);
                brandDA.DebugMode = DebugMode;
                brandDA.OperatingPath = OperatingPath;
                brandDA.AppDomainPrivatePath = AppDomainPrivatePath;
                // The reference brand shares this instance's PK data cache object rather than
                // building its own.
                brandDA.PKDataCache = m_oPKDataCache;
                brandDA.PricingVersion = PricingVersion;
                brandDA.AppPath = AppPath;
                brandDA.AppMDBPath = AppMDBPath;
                brandDA.AppImagesPath = AppImagesPath;
                brandDA.ConfiguratorPath = ConfiguratorPath;
                brandDA.PKPath = oInitItem.PKPath;
                brandDA.PKMDBPath = oInitItem.PKMDBPath;
                brandDA.InSunRoomConfigurator = InSunRoomConfigurator;
                brandDA.DLLList = DLLList;
                brandDA.UseRaptorDB = UseRaptorDB;
                brandDA.ConfiguratorImagesPath = oInitItem.ConfiguratorImagesPath;
                // The object is stored only after Initialize and the property copies succeed, so a
                // failure leaves nothing cached and a later call tries again.
                m_dicBrandToDA.Add(brandID, brandDA);
            }
            return brandDA;
        }

        private void LoadOverrideSettingsForReferenceBrands()
        {
            if (m_dicBrandToDA != null)
            {
                foreach (RemoteDataAccess brandDA in m_dicBrandToDA.Values)
                {
                    // Reference brands whose config is already bound to this brand ID are skipped.
                    // The others receive a copy of this config and then pass it on to their own
                    // reference brands.
                    if (brandDA.m_oAppConfig.LoadedBrandID != m_oAppConfig.LoadedBrandID)
                    {
                        brandDA.m_oAppConfig.CopyAndAddReferenceBrand(m_oAppConfig, brandDA.CurrentBrandID);
                        brandDA.LoadOverrideSettingsForReferenceBrands();
                    }
                }
            }
        }

        // FRAMEWORK CODE
        /// <summary>
        /// Loads a brand-specific configuration file.
        /// </summary>
        public void LoadBrandConfigurationFile()
        {
            // ensure the configuration file corresponds to the brand the data access is bound to
            lock (m_sLocker)
                if (m_oAppConfig.LoadedBrandID != CurrentBrandID)
                {
                    // This brand's file must be loaded before the overrides are pushed, because
                    // the reference brands copy from m_oAppConfig.
                    m_oAppConfig.LoadConfigurationFile(CurrentBrandID);
                    LoadOverrideSettingsForReferenceBrands();
                }
        }

        /// <summary>
        /// Gets list of reference brand IDs for the current data access. If the database schema version is not high enough,
        /// this method defaults to returning an empty list.
        /// </summary>
        /// <returns>List of referenced brand IDs</returns>
        public List<int> GetReferencedBrandIDs()
        {
            // Once the list is loaded, it is returned without querying again, and an empty result
            // is cached the same way.
            if (m_oReferencedBrandIDs == null)
            {
                // Below schema 43.00, no query runs and the result is an empty list.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.DBVersion_43_00)
                {
                    using (SqlConnection oConn = GetSQLConnection())
                    {
                        SqlCommand mCommand = new SqlCommand("GetReferencedBrandIDs", oConn);
                        mCommand.CommandType = CommandType.StoredProcedure;
                        using (SqlDataReader mDR = mCommand.ExecuteReader())
                        {
                            // When there are no rows, the field stays null here and becomes an
                            // empty list below. Only the first column is read, as an int.
                            if (mDR.HasRows)
                            {
                                m_oReferencedBrandIDs = new List<int>();
                                while (mDR.Read())
                                    m_oReferencedBrandIDs.Add(mDR.GetInt32(0));
                            }
                        }
                    }
                }
                if (m_oReferencedBrandIDs == null)
                    m_oReferencedBrandIDs = new List<int>(0);
            }
            return m_oReferencedBrandIDs;
        }

        /// <summary>
        /// Generates the PK cache for the current brand and then for each referenced brand not yet cached.
        /// </summary>
        /// <param name="cache">The cache to fill</param>
        /// <param name="exclusions">PK DLL types that are not cached</param>
        /// <param name="dllList">List of PK DLLs by version</param>
        /// <param name="alreadyCached">Brand IDs that have already been cached</param>
        public void GeneratePKCache(PKDataCache cache, List<PKDLLTypes> exclusions, PKDLLInfoByVersionList dllList,
            List<int> alreadyCached)
        {
            // The cache is attached and CreatingPKCache is set only while this brand's DLLs load.
            // Both are cleared before reference brands run on their own data access objects.
            this.PKDataCache = cache;
            this.CreatingPKCache = true;
            IEnumerable<PKDLLInfoByVersion> oDLLList = dllList.GetBrandSpecificPKDLLInfo(CurrentBrandID);
            foreach (PKDLLInfoByVersion info in oDLLList)
            {
                if (!exclusions.Contains(info.PKDLLType))
                    switch (info.PKDLLType)
                    {
                        // GRILLE A
                        case PKDLLTypes.GrilleApp:

                            try
                            {
                                // A limit of 0 caches every DLL of this type. Any other limit only
                                // reloads IDs already present in this brand's cache.
                                if (cache.GrilleAppLimit == 0 || cache.BrandCache[info.BrandID].GrilleAppCacheClass.ContainsKey(info.ID))
                                {
                                    AGrilleApp oApp = (AGrilleApp)this.GetGrilleApp(info.ID, -1, -1);

                                    // clone and add the object to the cache, considering whether or not an MRU number was given
                                    int iMRU = (!cache.BrandCache[info.BrandID].GrilleAppCacheClass.ContainsKey(info.ID)) ? m_oPKDataCache.CurrentGrilleAppMRUNumber : -1;

                                    cache.BrandCache.AddGrilleAppClass(info.BrandID, info.ID, iMRU, oApp);

                                    // The logged MRU number is the one stored in the cache after
                                    // the add.
                                    DataAccessStatic.LogPKCacheClassAdd(info.PKDLLType, info.ID.ToString(), oApp, m_oAppConfig, m_iCurrentBrandID, cache.BrandCache[info.BrandID].GrilleAppCacheClass[info.ID].MRUNumber);
                                }
                            }
                            catch (Exception ex)
                            {
                                // A failure is logged per DLL and swallowed, so the remaining DLLs
                                // are still cached.
                                DataAccessStatic.WritePKCacheError(info, ex, m_oAppConfig);
                            }

                            break;

                        // GRILLE P
                        case PKDLLTypes.GrillePattern:
                            try
                            {
                                if (cache.GrillePatternLimit == 0 || cache.BrandCache[info.BrandID].GrillePatternCacheClass.ContainsKey(info.ID))
                                {
                                    AGrillePattern oPattern = (AGrillePattern)this.GetGrillePattern(info.ID, -1, -1);

                                    // clone and add the object to the cache, considering whether or not an MRU number was given
                                    int iMRU = (!cache.BrandCache[info.BrandID].GrillePatternCacheClass.ContainsKey(info.ID)) ? m_oPKDataCache.CurrentGrillePatternMRUNumber : -1;

                                    cache.BrandCache.AddGrillePatternClass(info.BrandID, info.ID, iMRU, oPattern);

                                    DataAccessStatic.LogPKCacheClassAdd(info.PKDLLType, info.ID.ToString(), oPattern, m_oAppConfig, m_iCurrentBrandID, cache.BrandCache[info.BrandID].GrillePatternCacheClass[info.ID].MRUNumber);
                                }
                            }
                            catch (Exception ex)
                            {
                                DataAccessStatic.WritePKCacheError(info, ex, m_oAppConfig);
                            }
                            break;

                        // WINDOW
                        case PKDLLTypes.Window:
                            try
                            {
                                if (cache.WindowLimit == 0 || cache.BrandCache[info.BrandID].WindowCacheClass.ContainsKey(info.ID))
                                {
                                    if (cache.BrandCache[info.BrandID].WindowCacheClass.ContainsKey(info.ID))
                                    {
                                        // duplicates get a MRU number of -1 which means they will finish loading, but not cause an infinite loop
                                        cache.BrandCache.AddWindowClass(info.BrandID, info.ID, -1, (AWindow)((AWindow)this.GetWindow(info.ID)).Clone());
                                    }
                                    else
                                    {
                                        cache.BrandCache.AddWindowClass(info.BrandID, info.ID, m_oPKDataCache.CurrentWindowMRUNumber, (AWindow)((AWindow)this.GetWindow(info.ID)).Clone());
                                    }

                                    DataAccessStatic.LogPKCacheClassAdd(info.PKDLLType, info.ID.ToString(), cache.BrandCache[info.BrandID].WindowCacheClass[info.ID].Window, m_oAppConfig, m_iCurrentBrandID, cache.BrandCache[info.BrandID].WindowCacheClass[info.ID].MRUNumber);
                                }
                            }
                            catch (Exception ex)
                            {
                                DataAccessStatic.WritePKCacheError(info, ex, m_oAppConfig);
                            }
                            break;

                        // WINDOW SETS
                        case PKDLLTypes.WindowSet:
                            try
                            {
                                // Windowsets and wrappings have no limit check. They are always
                                // added and are logged with an MRU number of -1.
                                cache.BrandCache.AddWindowsetClass(info.BrandID, info.ID, (AWindowset)this.GetWindowSet(info.ID, false));

                                DataAccessStatic.LogPKCacheClassAdd(info.PKDLLType, info.ID.ToString(), cache.BrandCache[info.BrandID].WindowSetCacheClass[info.ID], m_oAppConfig, m_iCurrentBrandID, -1);
                            }
                            catch (Exception ex)
                            {
                                DataAccessStatic.WritePKCacheError(info, ex, m_oAppConfig);
                            }
                            break;

                        // WRAPPING
                        case PKDLLTypes.Wrap:
                            try
                            {
                                // Only the WrappingDLL of the loaded mull window group is cached,
                                // not the group itself.
                                cache.BrandCache.AddWrappingClass(info.BrandID, info.ID, ((AMullWindowGroup)this.GetMullWindowGroup(info.ID, -1, -1)).WrappingDLL);

                                DataAccessStatic.LogPKCacheClassAdd(info.PKDLLType, info.ID.ToString(), cache.BrandCache[info.BrandID].WrappingCacheClass[info.ID], m_oAppConfig, m_iCurrentBrandID, -1);
                            }
                            catch (Exception ex)
                            {
                                DataAccessStatic.WritePKCacheError(info, ex, m_oAppConfig);
                            }
                            break;

                        // PK LIBRARY
                        case PKDLLTypes.PKLibrary:
                            try
                            {
                                // As in the grille and window cases, an ID already in the cache
                                // is passed MRU -1, and a new one gets the current MRU number.
                                if (cache.PKLibraryLimit == 0 || cache.BrandCache[info.BrandID].PKLibraryCacheClass.ContainsKey(info.ID))
                                {
                                    int iMRU = m_oPKDataCache.CurrentPKLibraryMRUNumber;

                                    if (cache.BrandCache[info.BrandID].PKLibraryCacheClass.ContainsKey(info.ID))
                                        iMRU = -1;

                                    // One library object is loaded for each class name already
                                    // recorded under this ID, and each is reloaded by that class
                                    // name.
                                    foreach (string sKey in cache.BrandCache[info.BrandID].PKLibraryCacheClass[info.ID].Keys)
                                    {
                                        AVSAPKLibrary oPKLibrary = (AVSAPKLibrary)this.GetPKLibrary(info.ID, cache.BrandCache[info.BrandID].PKLibraryCacheClass[info.ID][sKey].ClassName);

                                        cache.BrandCache.AddPKLibraryClass(info.BrandID, info.ID, cache.BrandCache[info.BrandID].PKLibraryCacheClass[info.ID][sKey].ClassName, iMRU, oPKLibrary);

                                        DataAccessStatic.LogPKCacheClassAdd(info.PKDLLType, info.ID.ToString(), oPKLibrary, m_oAppConfig, m_iCurrentBrandID, cache.BrandCache[info.BrandID].PKLibraryCacheClass[info.ID][sKey].MRUNumber);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                DataAccessStatic.WritePKCacheError(info, ex, m_oAppConfig);
                            }
                            break;
                    }
            }
            this.CreatingPKCache = false;
            this.PKDataCache = null;
            // The current brand is recorded before recursing, and the same list is passed down the
            // whole chain, so two brands that reference each other are each cached only once and
            // the recursion ends.
            alreadyCached.Add(CurrentBrandID);
            foreach (int iRefBrandID in GetReferencedBrandIDs())
            {
                if (!alreadyCached.Contains(iRefBrandID))
                {
                    RemoteDataAccess oDBAccess = GetReferenceBrandDA(iRefBrandID);
                    if (oDBAccess != null)
                        oDBAccess.GeneratePKCache(cache, exclusions, dllList, alreadyCached);
                }
            }
        }

        /// <summary>
        /// Gets the grille question group order
        /// </summary>
        public int GetGrilleQuestionGroupOrder()
        {
            // A new connection and query run on every call, and each preference apply call below
            // makes one.
            using (SqlConnection oConn = GetSQLConnection())
                return DataAccessStaticPublic.GetGrilleQuestionGroupOrder(oConn, true, m_eCurrentSchemaVersion);
        }

        /// <summary>
        /// This overload takes either a window or a window group as an object and leaves the type
        /// handling to DataAccessStatic.
        /// </summary>
        public void ApplyWindowAndGrillePreference(object windowOrWindowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, bool setPreferenceForStacking)
        {
            // The grille group order is fetched inside the lock, so a database round trip happens
            // while m_sLocker is held.
            lock (m_sLocker)
                DataAccessStatic.ApplyWindowAndGrillePreference(preferences, windowOrWindowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GetGrilleQuestionGroupOrder(), true, setPreferenceForStacking);
        }

        /// <summary>
        /// Applies the window and grille preferences to a window.
        /// </summary>
        /// <param name="oWindow">The window to apply preferences to</param>
        public void ApplyWindowAndGrillePreference(AWindow oWindow, ref int WindowPrefsUsed, ref int GrillePrefsUsed, bool setPreferenceForStacking)
        {
            lock (m_sLocker)
                DataAccessStatic.ApplyWindowAndGrillePreference(preferences, oWindow, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GetGrilleQuestionGroupOrder(), true, setPreferenceForStacking);
        }

        /// <summary>
        ///  Applies preferences to a windowGroup
        /// </summary>
        public void ApplyWindowAndGrillePreference(AWindowGroup windowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, bool setPreferenceForStacking)
        {
            lock (m_sLocker)
                DataAccessStatic.ApplyWindowAndGrillePreference(preferences, windowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GetGrilleQuestionGroupOrder(), true, setPreferenceForStacking);
        }

        /// <summary>
        /// Applies preferences to a single window or a windowGroup
        /// </summary>
        public void ApplyPreferences(object windowOrWindowGroup)
        {
            // The count of preferences used is discarded.
            int pRefsUsed = 0;
            lock (m_sLocker)
                DataAccessStatic.ApplyPreferencesHelper(preferences, windowOrWindowGroup, ref pRefsUsed, int.MinValue, int.MaxValue, false);
        }

        /// <summary>
        /// Applies preferences to a single window or a windowGroup and counts the preferences used
        /// </summary>
        public void ApplyPreferences(object windowOrWindowGroup, ref int WindowPrefsUsed)
        {
            lock (m_sLocker)
                DataAccessStatic.ApplyPreferencesHelper(preferences, windowOrWindowGroup, ref WindowPrefsUsed, int.MinValue, int.MaxValue, false);
        }

        /// <summary>
        /// Applies preferences to the given Wrap
        /// </summary>
        public void ApplyWrapPreferences(object Wrap)
        {
            // The count of preferences used is discarded.
            int prefsUsed = 0;
            ApplyWrapPreferences(Wrap, ref prefsUsed);
        }

        /// <summary>
        ///  Applies preferences to the given Wrap and counts the preferences used
        /// </summary>
        public void ApplyWrapPreferences(object Wrap, ref int WrapPrefsUsed)
        {
            // The cast throws unless Wrap is an AMullWindowGroup or null.
            lock (m_sLocker)
                DataAccessStatic.ApplyWrapPreferences(preferences, (AMullWindowGroup)Wrap, ref WrapPrefsUsed);
        }

        /// <summary>
        /// return the list of preferences for given Brands
        /// </summary>
        public clsPreferencesList GetPreferences(List<int> Brands)
        {
            // Unlike the apply methods, this runs without taking m_sLocker.
            return preferences.GetByBrandID(Brands, true);
        }

        /// <summary>
        /// Updates the specified preference for a given backend question group name,
        /// backend question name, backend answer name, and answer value.
        /// </summary>
        public void UpdatePreference(int BrandID, string GroupBackendName, string GroupName, string HeaderName, string QuestionName, string AnswerName, string AnswerValue)
        {
            DataAccessStatic.UpdatePreference(preferences, BrandID, GroupBackendName, GroupName, HeaderName, QuestionName, AnswerName, AnswerValue);
        }

        /// <summary>
        /// Gets a dictionary that uses the same memory space as the source preferences system so that
        /// the preference values can be modified in performance-sensitive code without recreating the preference system.
        /// </summary>
        /// <param name="DimensionPreferences">The output dimension preference lookup dictionary</param>
        /// <param name="NonDimensionPreferences">The output dictionary for non-dimension preferences</param>
        public void GetPreferenceLookupDictionary(out IDictionary<string, clsPreferences> DimensionPreferences,
            out IDictionary<string, clsPreferences> NonDimensionPreferences)
        {
            AttributeDisplayData.GetPreferenceLookupDictionary(preferences, out DimensionPreferences,
                out NonDimensionPreferences);
        }

        /// <summary>
        /// Sets the list of preferences for the data access object to use.
        /// </summary>
        /// <param name="NewPreferences">The list of preferences to use</param>
        public void SetPreferences(clsPreferencesList NewPreferences)
        {
            // Only the reference is replaced. Reference brand data access objects that are already
            // built keep the preferences from their init items.
            preferences = NewPreferences;
        }

        /// <summary>
        /// Returns the questions and answers regards of type needed for the PK tester to add QA to attributes from PK spec files.
        /// the set of questions returne here are directly tied to the preferences being applied, including their answers.
        /// no translation occurs.
        /// </summary>
        public PreferenceGroup GetAttributesForPKTesting()
        {
            // The group carries only the brand ID, with empty backend and group names.
            PreferenceGroup oNewPreferenceGroup = new PreferenceGroup() { BrandID = CurrentBrandID, BackendName = string.Empty, GroupName = string.Empty };
            using (SqlConnection oConn = GetSQLConnection())
            {
                SqlCommand mCommand = new SqlCommand("GetQAForAttributeList", oConn);
                mCommand.CommandType = CommandType.StoredProcedure;
                mCommand.Parameters.AddWithValue("@AttributeListType", QuestionAttributeTypes.PKAttribute);
                // The LCID parameter is sent only when the translator is enabled.
                if (m_bEnableTranslator)
                    mCommand.Parameters.AddWithValue("@TranslateLCID", System.Globalization.CultureInfo.CurrentCulture.LCID);
                using (SqlDataReader mDR = mCommand.ExecuteReader())
                {
                    clsPrefHeader oHeader = null;
                    clsPrefQuestion oQuestion = null;
                    // Headers and questions are grouped only by comparing each row with the row
                    // before it, so the procedure's rows must arrive sorted by header and then
                    // question. A header name that reappears after a different one becomes a
                    // second header object.
                    while (mDR.Read())
                    {
                        string sHeader, sQuestion;
                        QuestionTypes eType;
                        string sAnswer = null;
                        // double.MinValue marks a null A_Value, so the answer is then left without
                        // a Value.
                        double dValue = double.MinValue;

                        sHeader = (string)mDR["QG_DisplayName"];
                        sQuestion = (string)mDR["Q_DisplayName"];

                        // Q_Type is read as an int and cast to QuestionTypes.
                        eType = (QuestionTypes)(int)mDR["Q_Type"];
                        if (mDR["A_DisplayName"] != DBNull.Value)
                            sAnswer = (string)mDR["A_DisplayName"];

                        if (mDR["A_Value"] != DBNull.Value)
                            dValue = (double)mDR["A_Value"];

                        if (oHeader == null || oHeader.Name != sHeader)
                        {
                            oQuestion = null; //force a new question to be created.
                            oHeader = new clsPrefHeader();
                            oHeader.Name = sHeader;
                            oNewPreferenceGroup.Headers.Add(oHeader);
                        }

                        // Within a header, a change of either the question name or the question
                        // type starts a new question.
                        if (oQuestion == null || oQuestion.Name != sQuestion ||
                            oQuestion.QuestionType != eType)
                        {
                            oQuestion = new clsPrefQuestion();
                            oQuestion.Name = sQuestion;
                            oQuestion.QuestionType = eType;
                            oHeader.AddQuestion(oQuestion);
                        }

                        // A row with a null or empty answer still creates its header and question,
                        // but adds no answer to it.
                        if (sAnswer != null && sAnswer.Length != 0)
                        {
                            clsPrefAnswer oAnswer = new clsPrefAnswer();
                            oAnswer.Name = sAnswer;
                            if (dValue != double.MinValue)
                                oAnswer.Value = Convert.ToSingle(dValue).ToString("R");
                            oAnswer.Visible = true;
                            oQuestion.AddAnswer(oAnswer);
                        }
                    }
                }
            }

            return oNewPreferenceGroup;
        }

        /// <summary>
        /// Gets the Standard Window set group name from the groupID
        /// </summary>
        public string GetWindowsetStandardGroupName(Guid GroupID)
        {
            // An empty string is returned when no group matches.
            String sGroupName = "";
            SqlCommand mCommand;
            SqlConnection oConnection = GetSQLConnection();

            try
            {
                // Schema 44.00 and later use the stored procedure. Older schemas query the table
                // directly and pass GroupID as a string.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.DBVersion_44_00)
                {
                    mCommand = new SqlCommand("GetWindowsetStandardGroupName", oConnection);
                    mCommand.CommandType = CommandType.StoredProcedure;
                    SqlParameter mParameter = new SqlParameter("@GroupID", SqlDbType.UniqueIdentifier);
                    mParameter.Value = GroupID;
                    mCommand.Parameters.Add(mParameter);
                }
                else
                {
                    mCommand = new SqlCommand("select groupname from WindowSetStandardGroup with (NOLOCK) where GroupID = @GroupID", oConnection);
                    mCommand.CommandType = CommandType.Text;
                    mCommand.Parameters.AddWithValue("@GroupID", GroupID.ToString());
                }

                object depthAttributeID = mCommand.ExecuteScalar();
                if (depthAttributeID != null)
                    sGroupName = (String)depthAttributeID;
            }
            finally
            {
                // The connection is disposed whether or not the query throws, and any exception
                // reaches the caller.
                if (oConnection != null) 
                    oConnection.Dispose();
            }

            return sGroupName;
        }

        /// <summary>
        /// Gets the PKlibrary ID from the Name
        /// </summary>
        public int GetPKLibraryID(string Name)
        {
            SqlCommand mCommand;
            // 0 is returned when no library matches the name.
            int iRet = 0;
            SqlConnection oConnection = GetSQLConnection();

            try
            {
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.DBVersion_44_00)
                {
                    mCommand = new SqlCommand("GetPKLibraryID", oConnection);
                    mCommand.CommandType = CommandType.StoredProcedure;
                    // Names longer than 64 characters are truncated by SqlClient to fit the
                    // parameter size.
                    SqlParameter mParameter = new SqlParameter("@GroupName", SqlDbType.NVarChar, 64);
                    mParameter.Value = Name;
                    mCommand.Parameters.Add(mParameter);
                }
                else
                {
                    mCommand = new SqlCommand("select ID from PKlibrary with (NOLOCK) where name = @Name", oConnection);
                    mCommand.CommandType = CommandType.Text;
                    // Only this branch replaces a null Name with an empty string.
                    mCommand.Parameters.AddWithValue("@Name", Name ?? string.Empty);
                }

                Object pkLibraryID = mCommand.ExecuteScalar();
                if (pkLibraryID != null)
                    iRet = (int)pkLibraryID;
            }
            finally
            {
                if (oConnection != null)
                    oConnection.Dispose();
            }

            return iRet;
        }

        /// <summary>
        /// Gets the Standard Grouping attributes from the groupID
        /// </summary>
        public object GetWindowSetStandardGroup(Guid gGroupID)
        {
            // Unlike the name and ID lookups, this one runs under m_sLocker.
            lock (m_sLocker)
            {
                SqlCommand mCommand;
                SqlDataReader mDataReader;

                StandardGroupQuestions sgq = new StandardGroupQuestions();
                sgq.GroupID = gGroupID;
                SqlConnection oConnection = GetSQLConnection();
                // Any error is passed on to the caller, so no partial group is returned.
                try
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.DBVersion_44_00)
                    {
                        mCommand = new SqlCommand("GetWindowSetStandardGroup", oConnection);
                        mCommand.CommandType = CommandType.StoredProcedure;
                        SqlParameter mParameter = new SqlParameter("@GroupID", SqlDbType.UniqueIdentifier);
                        mParameter.Value = gGroupID;
                        mCommand.Parameters.Add(mParameter);
                    }
                    else
                    {
                        mCommand = new SqlCommand("select DimensionID from WindowSetStandardGroupToDimension  with (NOLOCK) where groupid = @GroupID", oConnection);
                        mCommand.CommandType = CommandType.Text;
                        mCommand.Parameters.AddWithValue("@GroupID", gGroupID.ToString());
                    }

                    // CloseConnection closes the connection when the reader is disposed. The
                    // finally block disposes it again, which has no further effect.
                    using (mDataReader = mCommand.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (mDataReader.Read())
                        {
                            // Both branches must return a DimensionID column. Its values are added
                            // unconverted, as object.
                            sgq.Dimensions.Add(mDataReader["DimensionID"]);
                        }
                    }
                }
                finally
                {
                    if (oConnection != null) oConnection.Dispose();
                }

                return sgq;
            }
        }
    }
}
