using System;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Permissions;
using System.Text;
using System.Xml.Serialization;
using System.IO;

using System.Data.SqlServerCe;

using TormeVex;
using TormeVex.Preferences;
using WeltaRia;
using WeltaRia.Data;

namespace WeltaRia.Data
{
	public partial class LocalDataAccess : IAppDataAccess
	{
		#region ReferenceBrand Support
		/// <summary>
		/// Gets the <see cref="LocalDataAccess" /> instance used to access the objects that have been inherited from a refenence brand.
		/// </summary>
		/// <param name="brandID">ID of the brand whose <see cref="LocalDataAccess" /> instance should be retreived. Normally, this is the ID of the Reference Brand.</param>
		/// <returns></returns>
		private IAppDataAccess GetReferenceBrandDA(int brandID)
		{
			// Created on first use, sized to the number of brand init entries so that each
			// reference brand can hold one entry without the dictionary growing.
			if (m_dicBrandToDA == null) m_dicBrandToDA = new Dictionary<int, IAppDataAccess>(m_oBrandInitList != null ? m_oBrandInitList.Count : 0);
			IAppDataAccess retVal;
			// Each reference brand gets exactly one data access instance for the life of this
			// object, and later calls reuse the instance stored here.
			if (!m_dicBrandToDA.TryGetValue(brandID, out retVal))
			{
				BrandDataAccessInitialization init = null;
				if (m_oBrandInitList != null) init = m_oBrandInitList.Find(oItem => oItem.BrandID == brandID);
				bool valid = init != null;
				// A brand must have an init entry and must also be listed in BrandDependencies for
				// the current brand. Either check failing raises the exception below, so callers
				// never get null back.
				if (valid) valid = GetReferencedBrandIDs().Contains(brandID);
				if (!valid) throw new ApplicationException("The requested brand ID " + brandID.ToString() + " is not a valid reference brand. Ensure the reference brand is active, has been released, and is listed as a dependency of the current brand ID " + CurrentBrandID.ToString() + ".");

				//make a copy of the key hashvalue to adjust anything that needs to be changed for the new Data Access
				Hashtable KeyTable = new Hashtable();
				// Only these three keys are carried over to the reference brand's property bag.
				// Any other entry in the current property bag is not passed on.
				if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("DesignPoint")) KeyTable.Add("DesignPoint", m_ahPropertyBag["DesignPoint"]);
				if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("TabletBrabeRen")) KeyTable.Add("TabletBrabeRen", m_ahPropertyBag["TabletBrabeRen"]);
				if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("WebAPI")) KeyTable.Add("WebAPI", m_ahPropertyBag["WebAPI"]);

				//The settings we pass here are those that that make sense for the reference brand.
				ParadigmPlusAppConfig config = new ParadigmPlusAppConfig(m_oAppConfig, brandID);
				// Paths, preferences, quote, discounts and databases come from the brand's init
				// entry. User, date, translator and backend settings are shared with the current
				// instance.
				LocalDataAccess newDA = new LocalDataAccess();
				retVal = newDA;
				retVal.WorkingPath = init.WorkingPath;
				newDA.Initialize(init.PPDatabaseString,
					init.Preferences, init.CPDatabaseString, sSecurityXML, moClassFactory, oUser, init.Client,
					ppl, init.PKDataMethod, config, init.PKVersion, KeyTable, dtEffectiveDate, 
					m_dtMarkupDate, m_bEnableTranslator, init.Quote, m_lBrands, init.BrandID, m_eUserType, m_eBackendType,
					m_oAppConfig.PKCustomSetupChargeName, null, null, init.Discounts, init.Promotions, init.AppliedPromotions,
					init.Warranties, m_oProductGroupHelper.CompareDate, m_oBrandInitList,
					GetLocalDBPassword(retVal.WorkingPath), CentralizedProductFilterRules, m_eWebContext);
				retVal.DebugMode = DebugMode;
				retVal.OperatingPath = OperatingPath;
				retVal.AppDomainPrivatePath = AppDomainPrivatePath;
				// The reference brand shares this instance's PK data cache object, so items it
				// caches go into the same cache.
				retVal.PKDataCache = m_oPKDataCache;
				retVal.PricingVersion = PricingVersion;
				retVal.AppPath = AppPath;
				retVal.AppMDBPath = AppMDBPath;
				retVal.AppImagesPath = AppImagesPath;
				retVal.ConfiguratorPath = ConfiguratorPath;
				retVal.PKPath = init.PKPath;
				retVal.PKMDBPath = init.PKMDBPath;
				retVal.InSunRoomConfigurator = InSunRoomConfigurator;
				newDA.DLLList = DLLList;
				newDA.UseRaptorDB = UseRaptorDB;
				retVal.ConfiguratorImagesPath = init.ConfiguratorImagesPath;
				//do not allow anything besides this class to access the brands because you only want one LDA and to use dictionary entries
				m_dicBrandToDA.Add(brandID, retVal);
			}

			return retVal;
		}

		/// <summary>
		/// Walks the reference brand instances and pushes this brand's config onto every one whose
		/// loaded brand differs. It recurses, so reference brands of reference brands get the same
		/// treatment.
		/// </summary>
		private void LoadOverrideSettingsForReferenceBrands()
		{
			if (m_dicBrandToDA == null) return;
			foreach (LocalDataAccess obj in m_dicBrandToDA.Values)
			{
				// Instances already loaded with the same brand ID are skipped, which also stops
				// the recursion when it comes back to the current brand.
				if (obj.m_oAppConfig.LoadedBrandID != this.m_oAppConfig.LoadedBrandID)
				{
					obj.m_oAppConfig.CopyAndAddReferenceBrand(m_oAppConfig, obj.CurrentBrandID);
					obj.LoadOverrideSettingsForReferenceBrands();
				}
			}
		}

		/// <summary>
		/// This method makes sure that the branded configuration file matching the <see cref="LocalDataAccess.CurrentBrandID" />
		/// is loaded. This method should normally be called at the beginning of most methods that rely on the branded configuration
		/// file such as GetGrilleApp.
		/// </summary>
		public void LoadBrandConfigurationFile()
		{
			lock (m_oLocker)
			{
				// The configuration file is reloaded only when another brand's file is loaded. The
				// override copy runs after the load, so reference brands get the newly loaded
				// settings.
				if (m_oAppConfig.LoadedBrandID != CurrentBrandID)
				{
					m_oAppConfig.LoadConfigurationFile(CurrentBrandID);
					LoadOverrideSettingsForReferenceBrands();
				}
			}
		}

		/// <summary>
		/// Gets a list of brand IDs that the current brand is dependent on.
		/// </summary>
		/// <returns>List of brand IDs that the current brand is dependent on.</returns>
		public System.Collections.Generic.List<int> GetReferencedBrandIDs()
		{
			// The result is computed once and then cached. Later changes to BrandDependencies are
			// not seen by this instance.
			if (m_oReferencedBrandIDs == null)
			{
				// Schemas older than Version043 have no BrandDependencies table, and for them the
				// list stays empty.
				if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version043)
				{
					string sSQL = "select ReferencedBrandID from BrandDependencies";
					using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
					{
						using (DbDataReader r = q.ExecuteReader())
						{
							m_oReferencedBrandIDs = new System.Collections.Generic.List<int>();
							while (r.Read())
							{
								m_oReferencedBrandIDs.Add(r.GetInt32(0));
							}
						}
					}
				}
				// A non-null list is always returned, so callers can call Contains or iterate
				// without checking for null.
				if (m_oReferencedBrandIDs == null) m_oReferencedBrandIDs = new List<int>(0);
			}
			return m_oReferencedBrandIDs;
		}

		#endregion

		/// <summary>
		/// Fills the shared cache for the current brand, then recurses into each referenced brand.
		/// alreadyCached collects the brand IDs already done, which prevents double work and
		/// infinite loops when dependencies are cyclic.
		/// </summary>
		public void GeneratePKCache(PKDataCache cache, System.Collections.Generic.List<PKDLLTypes> exclusions, PKDLLInfoByVersionList dllList, 
			System.Collections.Generic.List<int> alreadyCached)
		{
			PKDataCache = cache;
			//added to hook up the caching events so we can watch what exactly is gettting cached per request
			CreatingPKCache = true;

			// Only DLLs belonging to the current brand are handled here. Referenced brands handle
			// their own DLLs in the recursive call further down.
			foreach (PKDLLInfoByVersion item in dllList.GetBrandSpecificPKDLLInfo(CurrentBrandID))
			{
				if (!exclusions.Contains(item.PKDLLType))
				{
					switch (item.PKDLLType)
					{
						case PKDLLTypes.GrilleApp:
							try
							{
								// A limit of zero means the cache has no limit, so every item is
								// loaded. With a limit, only items already present are refreshed,
								// and no new ones are added.
								if (cache.GrilleAppLimit == 0 || cache.BrandCache[item.BrandID].GrilleAppCacheClass.ContainsKey(item.ID))
								{
									AGrilleApp rApp = (AGrilleApp)GetGrilleApp(item.ID);
									int MRU;
									// An item already in the cache is passed MRU -1. A new item
									// takes the current MRU counter.
									if (cache.BrandCache[item.BrandID].GrilleAppCacheClass.ContainsKey(item.ID)) MRU = -1;
									else MRU = m_oPKDataCache.CurrentGrilleAppMRUNumber;
									cache.BrandCache.AddGrilleAppClass(item.BrandID, item.ID, MRU, rApp);
									DataAccessStatic.LogPKCacheClassAdd(item.PKDLLType, item.ID.ToString(), rApp, m_oAppConfig, m_iCurrentBrandID,
										cache.BrandCache[item.BrandID].GrilleAppCacheClass[item.ID].MRUNumber);
								}
							}
							catch (Exception ex)
							{
								DataAccessStatic.WritePKCacheError(item, ex, m_oAppConfig);
							}
							break;

						case PKDLLTypes.GrillePattern:
							try
							{
								if (cache.GrillePatternLimit == 0 || cache.BrandCache[item.BrandID].GrillePatternCacheClass.ContainsKey(item.ID))
								{
									AGrillePattern rPat = (AGrillePattern)GetGrillePattern(item.ID);
									int MRU;
									if (cache.BrandCache[item.BrandID].GrillePatternCacheClass.ContainsKey(item.ID)) MRU = -1;
									else MRU = m_oPKDataCache.CurrentGrillePatternMRUNumber;
									cache.BrandCache.AddGrillePatternClass(item.BrandID, item.ID, MRU, rPat);
									DataAccessStatic.LogPKCacheClassAdd(item.PKDLLType, item.ID.ToString(), rPat, m_oAppConfig, m_iCurrentBrandID,
										cache.BrandCache[item.BrandID].GrillePatternCacheClass[item.ID].MRUNumber);
								}
							}
							catch (Exception ex)
							{
								DataAccessStatic.WritePKCacheError(item, ex, m_oAppConfig);
							}
							break;

						case PKDLLTypes.Window:
							try
							{
								if (cache.WindowLimit == 0 || cache.BrandCache[item.BrandID].WindowCacheClass.ContainsKey(item.ID))
								{
									if (cache.BrandCache[item.BrandID].WindowCacheClass.ContainsKey(item.ID))
									{
										// A clone is stored, so later changes to the window
										// returned by GetWindow do not reach the cached copy.
										cache.BrandCache.AddWindowClass(item.BrandID, item.ID, -1, (AWindow)((AWindow)GetWindow(item.ID)).Clone());
									}
									else
									{
										cache.BrandCache.AddWindowClass(item.BrandID, item.ID, m_oPKDataCache.CurrentWindowMRUNumber, (AWindow)((AWindow)GetWindow(item.ID)).Clone());
									}
									DataAccessStatic.LogPKCacheClassAdd(item.PKDLLType, item.ID.ToString(), cache.BrandCache[item.BrandID].WindowCacheClass[item.ID].Window, 
										m_oAppConfig, m_iCurrentBrandID, cache.BrandCache[item.BrandID].WindowCacheClass[item.ID].MRUNumber);
								}
							}
							catch (Exception ex)
							{
								DataAccessStatic.WritePKCacheError(item, ex, m_oAppConfig);
							}
							break;
						case PKDLLTypes.WindowSet:
							try
							{
									//Load the Windowset
                                cache.BrandCache.AddWindowsetClass(item.BrandID, item.ID, (AWindowset)GetWindowSet(item.ID, false));

									//Log the instance of the class just added to the cache
									DataAccessStatic.LogPKCacheClassAdd(item.PKDLLType, item.ID.ToString(), cache.BrandCache[item.BrandID].WindowSetCacheClass[item.ID], m_oAppConfig, m_iCurrentBrandID, -1);
							}
							catch (Exception ex)
							{
								DataAccessStatic.WritePKCacheError(item, ex, m_oAppConfig);
							}
							break;
						case PKDLLTypes.Wrap:
							try
							{
									// The wrapping cached here is the WrappingDLL of the mull
									// window group, not the group itself.
									cache.BrandCache.AddWrappingClass(item.BrandID, item.ID, ((AMullWindowGroup)GetMullWindowGroup(item.ID)).WrappingDLL);
									DataAccessStatic.LogPKCacheClassAdd(item.PKDLLType, item.ID.ToString(), cache.BrandCache[item.BrandID].WrappingCacheClass[item.ID], m_oAppConfig, m_iCurrentBrandID, -1);
							}
							catch (Exception ex)
							{
								DataAccessStatic.WritePKCacheError(item, ex, m_oAppConfig);
							}
							break;
						case PKDLLTypes.PKLibrary:
							try
							{
								// PK library entries are refreshed only for class names already
								// cached under this ID. When the ID has no entry yet, the indexer
								// below throws, and the catch logs it.
								if (cache.PKLibraryLimit == 0 || cache.BrandCache[item.BrandID].PKLibraryCacheClass.ContainsKey(item.ID))
								{
									int iMRU = m_oPKDataCache.CurrentPKLibraryMRUNumber;
									// As in the other cases, an item already cached is passed
									// MRU -1, and otherwise the current MRU counter is used.
									if (cache.BrandCache[item.BrandID].PKLibraryCacheClass.ContainsKey(item.ID)) iMRU = -1;
									foreach (string cacheKey in cache.BrandCache[item.BrandID].PKLibraryCacheClass[item.ID].Keys)
									{
										AVSAPKLibrary theLib = (AVSAPKLibrary)GetPKLibrary(item.ID, 
											cache.BrandCache[item.BrandID].PKLibraryCacheClass[item.ID][cacheKey].ClassName);
										
										cache.BrandCache.AddPKLibraryClass(item.BrandID, item.ID, 
											cache.BrandCache[item.BrandID].PKLibraryCacheClass[item.ID][cacheKey].ClassName, iMRU, theLib);
										DataAccessStatic.LogPKCacheClassAdd(item.PKDLLType, item.ID.ToString(), theLib, m_oAppConfig, m_iCurrentBrandID, 
											cache.BrandCache[item.BrandID].PKLibraryCacheClass[item.ID][cacheKey].MRUNumber);
									}
								}
							}
							catch (Exception ex)
							{
								DataAccessStatic.WritePKCacheError(item, ex, m_oAppConfig);
							}
							break;
					}
				}
			}

			// The flag is cleared and the cache reference released before recursing. Each
			// referenced brand sets its own cache and flag in its own call.
			CreatingPKCache = false;

			PKDataCache = null;
			// The current brand is marked done before recursion, so a cycle that leads back here
			// stops.
			alreadyCached.Add(CurrentBrandID);
			foreach (int iRefBrandID in GetReferencedBrandIDs())
			{
				if (!alreadyCached.Contains(iRefBrandID))
				{
					IAppDataAccess refDA = GetReferenceBrandDA(iRefBrandID);
					if (refDA != null) refDA.GeneratePKCache(cache, exclusions, dllList, alreadyCached);
				}
			}
		}

		#region Work Station Constructor Methods

		/// <summary>
		/// No longer used. Always returns an empty branch ID.
		/// </summary>
		/// <param name="WorkStationID">The work station id</param>
		/// <returns></returns>
        [Obsolete]
		public Guid GetWorkStationBranch(int WorkStationID)
		{
			return new Guid();		
		}

		/// <summary>
		/// A constant 0 is always returned, whatever the argument.
		/// </summary>
		public object GetWorkStationBranchV2(int WorkStationID)
		{
			return 0;
		}
		#endregion

		#region Borrowed from the CentralPoint DataAccess
		public bool UseRaptorDB
		{
			get { return m_bUseRaptorDB; }
			set { m_bUseRaptorDB = value; }
		}

		#endregion
	
		#region IDataAccess Methods - Preferences
		/// <summary>
		/// Property that allows outside callers to access our class factory.
		/// </summary>
		public IASIClassFactory ClassFactory
		{
			get { return moClassFactory;}
		}
		#endregion

		#region IAppDataAccess Methods - Preferences
		/// <summary>
		/// Gets the grille question group order used when applying questions/answers to a window/grille
		/// </summary>
		/// <returns>The grille question group order</returns>
		public int GetGrilleQuestionGroupOrder()
		{
			return DataAccessStaticPublic.GetGrilleQuestionGroupOrder(pplusConn, false, m_eCurrentSchemaVersion);
		}
		/// <summary>
		/// Applies Window and Grille Preferences to 
		/// window or window group.
		/// </summary>
		/// <param name="windowOrWindowGroup">A Window or WindowGroup object</param>
		/// <param name="WindowPrefsUsed">An integer where the number of window set window preferences used will be stored</param>
		/// <param name="GrillePrefsUsed">An integer where the number of window set grille preferences used will be stored</param>
		/// <param name="setPreferenceForStacking">Determines whether to apply attributes to _PreferenceForStacking or _Preference.</param>
		public void ApplyWindowAndGrillePreference(object windowOrWindowGroup, ref Int32 WindowPrefsUsed, ref Int32 GrillePrefsUsed, bool setPreferenceForStacking)
		{
			lock (m_oLocker)
			{
				// The grille question group order is read from the database on every call, while
				// the lock is held.
				DataAccessStatic.ApplyWindowAndGrillePreference(preferences, windowOrWindowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, GetGrilleQuestionGroupOrder(), false, setPreferenceForStacking);    
			}
		}
		/// <summary>
		/// Applies preferences to a window or mull window group
		/// </summary>
		/// <param name="windowOrWindowGroup">A window or mull window group</param>
		public void ApplyPreferences(object windowOrWindowGroup)
		{
			Int32 WindowPrefsUsed = 0;
			lock (m_oLocker)
			{
				// The int.MinValue and int.MaxValue bounds pass the full range to the helper.
				DataAccessStatic.ApplyPreferencesHelper(preferences, windowOrWindowGroup, ref WindowPrefsUsed, int.MinValue, int.MaxValue, false);
			}
		}
		/// <summary>
		/// Applies preferences to a window or mull window group
		/// </summary>
		/// <param name="windowOrWindowGroup">A window or window group</param>
		/// <param name="WindowPrefsUsed">An integer where the number of window set preferences used will be stored</param>
		public void ApplyPreferences(object windowOrWindowGroup, ref int WindowPrefsUsed)
		{
			lock (m_oLocker)
			{
				DataAccessStatic.ApplyPreferencesHelper(preferences, windowOrWindowGroup, ref WindowPrefsUsed, int.MinValue, int.MaxValue, false);
			}
		}

		
		/// <summary>
		/// Applies preferences to a wrap and it's children
		/// </summary>
		/// <param name="Wrap">A wrap window group</param>
		public void ApplyWrapPreferences(Object Wrap)
		{
			Int32 WrapPrefsUsed = 0;
			ApplyWrapPreferences(Wrap, ref WrapPrefsUsed);
		}

		/// <summary>
		/// Applies preferences to a wrap and it's children
		/// </summary>
		/// <param name="Wrap">A wrap window group</param>
		/// <param name="WrapPrefsUsed">An integer where the number of wrap window preferences used will be stored</param>
		public void ApplyWrapPreferences(Object Wrap, ref int WrapPrefsUsed)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "ApplyWrapPreferences");
				DataAccessStatic.ApplyWrapPreferences(preferences, (AMullWindowGroup)Wrap, ref WrapPrefsUsed);
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
			}
		}
		/// <summary>
		/// Applies Grille preferences to a window and it's children
		/// </summary>
		/// <param name="oWindow">A window object</param>
		public void ApplyGrillePreferences(Object oWindow)
		{
			Int32 GrillePrefsUsed = 0;
			// The current UserType is passed in, so the assignment in the full overload leaves it
			// unchanged.
			ApplyGrillePreferences(oWindow, System.Convert.ToInt32(UserType), ref GrillePrefsUsed);
		}
		/// <summary>
		/// Applies Grille preferences to a window and it's children
		/// </summary>
		/// <param name="oWindow">A window object</param>
		/// <param name="GrillePrefsUsed">An integer where the number of window set grille preferences used will be stored</param>
		public void ApplyGrillePreferences(Object oWindow, ref int GrillePrefsUsed)
		{
			ApplyGrillePreferences(oWindow, System.Convert.ToInt32(UserType), ref GrillePrefsUsed);
		}
		/// <summary>
		/// Applies Grille preferences to a window and it's children
		/// </summary>
		/// <param name="oWindow">A window object</param>
		/// <param name="measurementType">The measurement type to apply.</param>
		public void ApplyGrillePreferences(Object oWindow, int measurementType)
		{
			Int32 GrillePrefsUsed = 0;
			ApplyGrillePreferences(oWindow, measurementType, ref GrillePrefsUsed);
		}
		
		/// <summary>
		/// Applies Grille preferences to a window and it's children
		/// </summary>
		/// <param name="oWindow">A window object</param>
		/// <param name="measurmentType">The measurement type to use</param>
		/// <param name="GrillePrefsUsed">An integer where the number of window set grille preferences used will be stored</param>
		public void ApplyGrillePreferences(Object oWindow, int measurmentType, ref int GrillePrefsUsed)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "ApplyGrillePreferences");
				// The measurement type passed in replaces the UserType of this instance, and stays
				// in effect after the call for later calls that read UserType.
				UserType = (ManufacturerMeasurementTypes)measurmentType;
				DataAccessStatic.ApplyGrillePreferences(preferences, (AWindow)oWindow, ref GrillePrefsUsed, false, UserType);
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
			}
		}
		/// <summary>
		/// Gets a list of window preferences by brand ID
		/// </summary>
		/// <param name="Brands">A list of brand IDs</param>
		/// <returns></returns>
		public clsPreferencesList GetPreferences(System.Collections.Generic.List<int> Brands)
		{
			return preferences.GetByBrandID(Brands, true);
		}

		/// <summary>
		/// Passes the new preference data to update
		/// </summary>
		/// <param name="BrandID">The brand ID having the changes</param>
		/// <param name="GroupBackendName">The QuestionGroup BackendName containing the answer</param>
		/// <param name="GroupName">The preference group BackendName</param>
		/// <param name="HeaderName">The Header that contains the answer</param>
		/// <param name="QuestionName">The Question containing the answer</param>
		/// <param name="AnswerName">The Answer BackendName</param>
		/// <param name="AnswerValue">The AnswerValue whuch is new</param>
		public void UpdatePreference(int BrandID, string GroupBackendName, string GroupName, string HeaderName, string QuestionName, string AnswerName, string AnswerValue)
		{
			DataAccessStatic.UpdatePreference(preferences, BrandID, GroupBackendName, GroupName, HeaderName, QuestionName, AnswerName, AnswerValue);
		}


        public void GetPreferenceLookupDictionary(out IDictionary<string, clsPreferences> DimensionPreferences,
            out IDictionary<string, clsPreferences> NonDimensionPreferences)
        {
           AttributeDisplayData.GetPreferenceLookupDictionary(preferences, out DimensionPreferences, out NonDimensionPreferences, null);
        }

		public void SetPreferences(TormeVex.Preferences.clsPreferencesList NewPreferences)
		{
			preferences = NewPreferences;
		}
		public PreferenceGroup GetAttributesForPKTesting()
		{
			throw new NotImplementedException("GetAttributesForPKTesting is not supported for local data access. Use remote mode.");
		}

		#endregion

		#region IAppDataAccess Methods - Misc
        /// <summary>
		/// Get the lead time selection options value (i.e. minimum fab time for the manufacturer
		/// as an integer).
		/// </summary>
		/// <param name="LeadTimeCode"></param>
		/// <returns>Minimum fab time for this lead time selection option</returns>
		public int GetLeadTimeCodeValue(string LeadTimeCode)
		{
			lock (m_oLocker)
			{
				int retval = 0;
				// When no BrabeRen database is set, when the code is blank, or when no lead
				// time row is found, 0 is returned.
				if (! String.IsNullOrWhiteSpace(this.m_sBrabeRenDB) && ! String.IsNullOrWhiteSpace(LeadTimeCode))
				{
					var lt = BrabeRenLocalDataAccess.GetLeadTimeCode(m_sBrabeRenDB, LeadTimeCode);
					if (lt != null) retval = lt.LeadTime;
				}
				return retval;
			}
		}


		/// <summary>
		/// Returns a list of GUIDS associated with a window.
		/// </summary>
		/// <param name="WID"></param>
		/// <returns></returns>
		public ArrayList GetWindowStandardGUIDS(int WID)
		{
			lock (m_oLocker)
			{
				throw new System.NotImplementedException("GetWindowStandardsGUIDs not implemented in LDA");
			}
		}

		public int GetWindowSetInclusionCount(int WSID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetInclusionCount");
				Int32 cRotations = 0;
				// COUNT returns a single row, so the loop reads one value. The result is 0 when no
				// inclusions match.
				String sSQL = "select count(windowsetid) from Inclusions where windowsetid = " + WSID.ToString();
				using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
				{
					q.CommandType = CommandType.Text;
					using (DbDataReader r = q.ExecuteReader())
					{
						while (r.Read())
						{
							cRotations = r.GetInt32(0);
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return cRotations;
			}
		}


        /// <summary>
        /// Audit records are not written by the local data access.
        /// </summary>
        /// <param name="Message">The Message to add to the table</param>
        public void AddAuditRecord(String Message)
        {
        }

		/// <summary>
		/// Gets the XML of the window set behind a quick code.
		/// </summary>
		/// <param name="code">The QuickCode which we are getting the XML for.</param>
		/// <returns>A string with the XML documentation of the window referred to by code.</returns>
		public String GetQuickCodeXML(QuickCode code)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetQuickCodeXML");
				string result = "";
				if (code.QuickCodeType == QuickCodeTypes.Assembly)
				{
					string sSQL = "";
					// The XMLComp column exists only from schema Version028 onward, so older
					// schemas select XML alone.
					if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version028) sSQL = "select XML, XMLComp from FullyConfiguredQuickCodes where ID = '" + code.ID.ToString() + "'";
					else sSQL = "select XML from FullyConfiguredQuickCodes where ID = '" + code.ID.ToString() + "'";

					using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
					{
						q.CommandType = CommandType.Text;
						using (DbDataReader r = q.ExecuteReader())
						{
							if (r.Read())
							{
								// Plain XML takes priority. The compressed column is unzipped only
								// when XML is null.
								if (r["XML"] != DBNull.Value)
								{
									result = (String)r["XML"];
								}
								else
								{
									if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version028 && r["XMLComp"] != DBNull.Value)
									{
										result = Zip.UnZipData((byte[])r["XMLComp"]);
									}
								}
							}
						}
					}
				}
				else
				{
					string sSQL = "select xml from WindowsetStandards where QuickCode = @QuickCode";
					using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
					{
						q.CommandType = CommandType.Text;
						DbParameter pQuickCode = q.CreateParameter();
						pQuickCode.ParameterName = "@QuickCode";
						// A null code is sent as an empty string rather than DBNull. When no row
						// matches, the result stays empty.
						pQuickCode.Value = code.Code ?? "";
						q.Parameters.Add(pQuickCode);
						using (DbDataReader r = q.ExecuteReader())
						{
							// The column is selected as "xml", but the reader indexer finds it as
							// "XML" because column names are matched without regard to case.
							if (r.Read()) result = (String)r["XML"];
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return result;
			}
		}


		/// <summary>Gets the power point drawing saved for a fully configured quick code.</summary>
		/// <param name="code">A QuickCode instance</param>
		public Stream GetQuickCodeDrawing(QuickCode code)
		{
			Stream stream = null;
			DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetQuickCodeDrawing");

			if (code != null)
			{
				// Drawings exist only from schema Version035 onward. For older schemas, a null
				// code, no row, or an empty blob, null is returned.
				if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version035)
				{
					// The lock is taken only around the query, so the trace calls outside it run
					// without holding the lock.
					lock (m_oLocker)
					{
						string sSQL = "SELECT Drawing FROM FullyConfiguredQuickCodes WHERE ID = '" + code.ID.ToString() + "'";

						using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
						{
							q.CommandType = CommandType.Text;
							using (DbDataReader r = q.ExecuteReader())
							{
								if (r.Read() && (r["Drawing"] != DBNull.Value))
								{
									byte[] buf = (byte[])r["Drawing"];
									// The blob is stored compressed, and the returned stream holds
									// the unzipped bytes.
									if (buf != null && buf.Length > 0)
										stream = new System.IO.MemoryStream(Zip.UnZipDataByte(buf));
								}
							}
						}
					}
				}
			}
			DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
			return stream;
		}

		/// <summary>
		/// Retrieves the allowed windows for a combo. This only applies to combined attachment configurations
		/// </summary>
		/// <param name="WID">The windowID for the configuration</param>
		/// <returns>A list of allowed windows and their GUIDs</returns>
		public ArrayList GetAllowedWIDs(int WID)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllowedWIDs");
				System.Collections.ArrayList WIDs = new System.Collections.ArrayList();
				WindowInfo wi;
				// Results are ordered by window ID, so the list order is stable between calls.
				string sSQL = "select CustomUnitInclusions.WindowIncluded, windows.name from CustomUnitInclusions inner join windows on windows.windowid = CustomUnitInclusions.WindowIncluded where CustomUnitInclusions.windowid = " + WID.ToString() + " order by windows.windowid";
				using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
				{
					q.CommandType = CommandType.Text;
					using (DbDataReader r = q.ExecuteReader())
					{
						while (r.Read())
						{
							wi = new WindowInfo();
							wi.WindowID = r.GetInt32(0);
							wi.WindowName = r.GetString(1);
							WIDs.Add(wi);
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return WIDs;
			}
		}

		/// <summary>
		/// Retrieves Custom Inclusions for the given WindowSet
		/// </summary>
		/// <param name="WindowSetID">The ID of the WindowSet to get Inclusions for</param>
		/// <param name="location"></param>
		/// <returns>A list of Included WindowSets for the WindowSetID passed in</returns>
		public ArrayList GetCustomInclusions(int WindowSetID, CustomLocation location)
		{
			lock (m_oLocker)
			{
				DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetCustomInclusions");
				System.Collections.ArrayList WSIDs = new System.Collections.ArrayList();
				WindowSetInfo wi;
				// Inclusions stored for the requested location are matched, and so are those
				// stored for Both.
				String sSQL = "select WindowSets.WindowSetID, NAME from WindowSets inner join CustomInclusions on CustomInclusions.WindowSetIncluded = WindowSets.WindowSetID where CustomInclusions.WindowSetID = " + WindowSetID.ToString() + " and (location = " + ((int)(location)).ToString() + " or location = " + ((int)(CustomLocation.Both)).ToString() + ")";
				using (DbCommand q = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
				{
					q.CommandType = CommandType.Text;
					using (DbDataReader r = q.ExecuteReader())
					{
						while (r.Read())
						{
							wi = new WindowSetInfo();
							wi.WindowSetID = r.GetInt32(0);
							// Names are passed through the translator keyed by window set ID, so
							// the returned name can differ from the stored one.
							wi.WindowSetName = DataAccessStatic.Translate(r.GetString(1), TranslationTables.WindowSets, wi.WindowSetID.ToString(), "Name", m_bEnableTranslator, m_oTranslator);
							WSIDs.Add(wi);
						}
					}
				}
				DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
				return WSIDs;
			}
		}

		#endregion

    }
}
