using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Globalization;
using PKError;
using WeltaRia.Data.DataAccessInterface;
using TormeVex;
using TormeVex.ManufacturerAttributes;
using TormeVex.ProductGroups;
using TormeVex.Cache;
using TormeVex.DataAccess;
using WeltaRia.Data.ParadigmSql;
using TormeVex.ProjectMaterials;
using TormeVex.Preferences;
using TormeVex.Brands;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Integrations;
using Assurance = TormeVex.Project.utlLib;
using TormeVex.Plus;

namespace WeltaRia.Data
{
	public partial class RemoteDataAccess : IInternalDataAccess, IAppDataAccess, IDataAccess, ICloneable, IDisposable
	{
		#region Public Methods

		/// <summary>
		/// Computed once per instance and kept in m_IsPKVendorDB, so a change to the database flag
		/// is not seen until a new instance is created.
		/// </summary>
		public bool IsPKVendorDatabase
		{
			get
			{
				if (m_IsPKVendorDB == null)
				{
					// Schemas older than Version_37 are always treated as non-vendor databases and
					// never queried.
					if (m_eCurrentSchemaVersion < DBSchemaVersions.Version_37)
					{
						m_IsPKVendorDB = false;
						return m_IsPKVendorDB.Value;
					}

					using (SqlConnection conn = GetSQLConnection())
					{
						// From Version_44 on, the flag comes from a stored procedure's output bit.
						// Older schemas read the TemplateSettings row directly.
						if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_44)
						{
							//try the stored proc
							SqlCommand command = new SqlCommand();

							command = new SqlCommand("IsPKVendorDatabase", conn);
							command.CommandType = CommandType.StoredProcedure;

							SqlParameter nameParam = new SqlParameter("@NAME", SqlDbType.NVarChar, 255);
							nameParam.Direction = ParameterDirection.Input;
							// The procedure is asked about the "Published" setting, the same row
							// the older query reads.
							nameParam.Value = "Published";

							SqlParameter sqlParameter = new SqlParameter("@RESULT", SqlDbType.Bit);
							sqlParameter.Direction = ParameterDirection.Output;
							command.Parameters.Add(nameParam);
							command.Parameters.Add(sqlParameter);

							command.ExecuteNonQuery();
							// This cast assumes the procedure always sets @RESULT. A DBNull output
							// would throw here.
							m_IsPKVendorDB = (bool)sqlParameter.Value;
						}
						else
						{
							SqlCommand command = new SqlCommand("select [Value] from TemplateSettings with (NOLOCK) where [Name] = 'Published'", conn);
							object oPublishedFlag = command.ExecuteScalar();
							// A missing row, or any value other than the text "1", counts as not a
							// vendor database.
							if ((oPublishedFlag != null) && oPublishedFlag.ToString() == "1")
							{
								m_IsPKVendorDB = true;
							}
							else
							{
								m_IsPKVendorDB = false;
							}
						}
					}
				}

				return m_IsPKVendorDB.Value;
			}
		}

		public bool IsNomenclatureBrand
		{
			get
			{
				// Cached after the first lookup, like IsPKVendorDatabase.
				if (!m_bIsNomenclatureBrand.HasValue)
				{
					m_bIsNomenclatureBrand = DataAccessStatic.IsNomenclatureBrand(this.ParadigmPlusAppConfig, CurrentBrandID);
				}

				return m_bIsNomenclatureBrand.Value;
			}
		}

		public bool UseRaptorDB
		{
			get { return m_bUseRaptorDB; }
			set { m_bUseRaptorDB = value; }
		}

		public IASIClassFactory ClassFactory
		{
			get { return moClassFactory; }
		}

		/// <summary>
		/// Returns one data access object per reference brand and reuses it on later calls. The
		/// brand must be in m_oBrandInitList and also in this brand's referenced IDs, otherwise an
		/// ApplicationException is thrown.
		/// </summary>
		private RemoteDataAccess GetReferenceBrandDA(int brandID)
		{
			if (m_dicBrandToDA == null)
			{
				// The dictionary is sized to the number of brand init entries, or 0 when there is
				// no list.
				m_dicBrandToDA = new Dictionary<int, RemoteDataAccess>(m_oBrandInitList == null ? 0 : m_oBrandInitList.Count);
			}
			RemoteDataAccess oReferenceBrandDA;
			if (!m_dicBrandToDA.TryGetValue(brandID, out oReferenceBrandDA))
			{
				BrandDataAccessInitialization brandInit = null;
				if (m_oBrandInitList != null)
				{
					brandInit = m_oBrandInitList.Find(oItem => (oItem.BrandID == brandID));
				}
				bool bIsReferenceBrand = brandInit != null;

				//If this is a valid brand definition, ensure it is a reference brand of the 
				//current brand.
				if (bIsReferenceBrand)
				{
					// Being in the init list is not enough; the brand must also be a dependency of
					// the current brand.
					bIsReferenceBrand = GetReferencedBrandIDs().Contains(brandID);
				}

				if (!bIsReferenceBrand)
				{
					throw new ApplicationException("The requested brand ID " +
						brandID +
						" is not a valid reference brand. Ensure the reference brand is active, has been released, and is listed as a dependency of the current brand ID " +
						CurrentBrandID +
						".");
				}

				// Only the DesignPoint, TabletBrabeRen and WebAPI entries are passed to the
				// child. Any other property bag entries stay with this brand.
				Hashtable ahPropertyBag = new Hashtable();
				if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("DesignPoint"))
				{
					ahPropertyBag.Add("DesignPoint",m_ahPropertyBag["DesignPoint"]);
				}
				if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("TabletBrabeRen"))
				{
					ahPropertyBag.Add("TabletBrabeRen", m_ahPropertyBag["TabletBrabeRen"]);
				}
				if (m_ahPropertyBag != null && m_ahPropertyBag.ContainsKey("WebAPI"))
				{
					ahPropertyBag.Add("WebAPI", m_ahPropertyBag["WebAPI"]);
				}

				// The child gets its own config for brandID, built from this instance's config.
				ParadigmPlusAppConfig oConfig = new ParadigmPlusAppConfig(this.m_oAppConfig, brandID);

				//Parameters are set from instance variables to allow child brands defined below the first level to get access
				//to the same instance variables established at the top.
				oReferenceBrandDA = new RemoteDataAccess();
				oReferenceBrandDA.WorkingPath = brandInit.WorkingPath;
				oReferenceBrandDA.Initialize(
					brandInit.PPDatabaseString,
					brandInit.Preferences,
					brandInit.CPDatabaseString,
					this.sSecurityXML,
					this.moClassFactory,
					this.oUser,
					brandInit.Client,
					this.ppl,
					brandInit.PKDataMethod,
					oConfig,
					brandInit.PKVersion,
					ahPropertyBag,
					this.dtEffectiveDate,
					this.m_dtMarkupDate,
					this.m_bEnableTranslator,
					brandInit.Quote,
					this.m_lBrands,
					brandInit.BrandID,
					this.m_eUserType,
					this.m_eBackendType,
					m_oAppConfig.PKCustomSetupChargeName,
					null,
					null,
					brandInit.Discounts,
					brandInit.Promotions,
					brandInit.AppliedPromotions,
					brandInit.Warranties,
					m_oProductGroupHelper.CompareDate,
					m_oBrandInitList,
					CentralizedProductFilterRules,
					m_eWebContext);

				oReferenceBrandDA.DebugMode = this.DebugMode;
				oReferenceBrandDA.OperatingPath = this.OperatingPath;
				oReferenceBrandDA.AppDomainPrivatePath = this.AppDomainPrivatePath;
				// The child shares this instance's PK cache, so classes it loads land in the same
				// cache.
				oReferenceBrandDA.PKDataCache = this.m_oPKDataCache;
				oReferenceBrandDA.PricingVersion= this.PricingVersion;

				//Parameters are set from instance variables to allow child brands defined 
				//below the first level to get access to the same instance variables established 
				//at the top.
				oReferenceBrandDA.AppPath = this.AppPath;
				oReferenceBrandDA.AppMDBPath = this.AppMDBPath;
				oReferenceBrandDA.AppImagesPath = this.AppImagesPath;

				oReferenceBrandDA.ConfiguratorPath = this.ConfiguratorPath;
				oReferenceBrandDA.PKPath = brandInit.PKPath;
				oReferenceBrandDA.PKMDBPath = brandInit.PKMDBPath;
				oReferenceBrandDA.InSunRoomConfigurator = this.InSunRoomConfigurator;
				
				oReferenceBrandDA.DLLList = this.DLLList;
				oReferenceBrandDA.UseRaptorDB = this.UseRaptorDB;
				oReferenceBrandDA.ConfiguratorImagesPath = brandInit.ConfiguratorImagesPath;

				// Added only after Initialize and the property copies succeed, so a failed
				// creation is not cached and will be retried on the next call.
				m_dicBrandToDA.Add(brandID, oReferenceBrandDA);
			}

			return oReferenceBrandDA;
		}

		/// <summary>
		/// Pushes this brand's loaded configuration into every child already created, then recurses
		/// into their children. Children whose config already has this brand loaded are skipped,
		/// which also stops the recursion.
		/// </summary>
		private void LoadOverrideSettingsForReferenceBrands()
		{
			if (m_dicBrandToDA == null)
			{
				return;
			}

			foreach (RemoteDataAccess oReferenceBrandDA in m_dicBrandToDA.Values)
			{
				if (oReferenceBrandDA.m_oAppConfig.LoadedBrandID != this.m_oAppConfig.LoadedBrandID)
				{
					oReferenceBrandDA.m_oAppConfig.CopyAndAddReferenceBrand(this.m_oAppConfig, oReferenceBrandDA.CurrentBrandID);

					//Find and load overrides for any child reference brands.
					oReferenceBrandDA.LoadOverrideSettingsForReferenceBrands();
				}
			}
		}

		public void LoadBrandConfigurationFile()
		{
			// Serialised with the other m_sLocker users so that a config reload does not
			// interleave with preference application.
			lock (m_sLocker)
			{
				// The file is reloaded only when the brand changes. Calling this again for the
				// same brand does nothing.
				if (m_oAppConfig.LoadedBrandID != this.CurrentBrandID)
				{
					m_oAppConfig.LoadConfigurationFile(CurrentBrandID);

					//Copy the configuration settings to any child reference brands previously created.
					LoadOverrideSettingsForReferenceBrands();
				}
			}
		}

		public List<int> GetReferencedBrandIDs()
		{
			// The result is cached, including an empty list, so the database is queried at most
			// once per instance.
			if (m_oReferencedBrandIDs == null)
			{
				//Move on to 6.9 compatible code for version 43 and greater.
				if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_43)
				{
					using (SqlConnection conn = GetSQLConnection())
					{
						SqlCommand cmd = new SqlCommand("GetReferencedBrandIDs", conn);
						cmd.CommandType = CommandType.StoredProcedure;
						using (SqlDataReader rdr = cmd.ExecuteReader())
						{
							if (rdr.HasRows)
							{
								m_oReferencedBrandIDs = new List<int>();
								while (rdr.Read())
								{
									m_oReferencedBrandIDs.Add(rdr.GetInt32(0));
								}
							}
						}
					}
				}

				// No rows, or an old schema, leaves an empty list rather than null, so callers can
				// always call Contains.
				if (m_oReferencedBrandIDs == null)
				{
					m_oReferencedBrandIDs = new List<int>(0);
				}
			}

			return m_oReferencedBrandIDs;
		}

		/// <summary>
		/// Loads every brand-specific class into the shared cache, then recurses into the
		/// referenced brands. alreadyCached collects brand IDs so that each brand is cached once,
		/// even when the references form a cycle.
		/// </summary>
		public void GeneratePKCache(PKDataCache cache, List<PKDLLTypes> exclusions, PKDLLInfoByVersionList dllList, List<int> alreadyCached)
		{
			this.PKDataCache = cache;
			// CreatingPKCache stays set for the whole pass and is cleared only after the loop.
			CreatingPKCache = true;

			foreach (PKDLLInfoByVersion oDLLInfo in dllList.GetBrandSpecificPKDLLInfo(CurrentBrandID))
			{
				// Excluded DLL types are skipped entirely for this brand and for every child
				// brand.
				if (exclusions.Contains(oDLLInfo.PKDLLType))
				{
					continue;
				}

				switch (oDLLInfo.PKDLLType)
				{
					case PKDLLTypes.GrilleApp:
						// Each DLL has its own try/catch. A failure is logged and the loop moves
						// on, so one bad class does not stop the rest of the cache build.
						try
						{
							// A limit of 0 means cache every grille app. With a limit set, only
							// entries already in the cache are reloaded here.
							if (cache.GrilleAppLimit == 0 || cache.BrandCache[oDLLInfo.BrandID].GrilleAppCacheClass.ContainsKey(oDLLInfo.ID))
							{
								AGrilleApp oGrilleApp = (AGrilleApp)GetGrilleApp(oDLLInfo.ID, -1, -1);
								// Entries that already exist are re-added with MRU -1. New entries
								// take the cache's current MRU number.
								int iMRUNumber = cache.BrandCache[oDLLInfo.BrandID].GrilleAppCacheClass.ContainsKey(oDLLInfo.ID) ? -1 : m_oPKDataCache.CurrentGrilleAppMRUNumber;
								cache.BrandCache.AddGrilleAppClass(oDLLInfo.BrandID, oDLLInfo.ID, iMRUNumber, oGrilleApp);
								DataAccessStatic.LogPKCacheClassAdd(oDLLInfo.PKDLLType, oDLLInfo.ID.ToString(), oGrilleApp, m_oAppConfig, m_iCurrentBrandID,
									cache.BrandCache[oDLLInfo.BrandID].GrilleAppCacheClass[oDLLInfo.ID].MRUNumber);
							}
						}
						catch (Exception err)
						{
							DataAccessStatic.WritePKCacheError(oDLLInfo, err, m_oAppConfig);
						}
						break;

					case PKDLLTypes.GrillePattern:
						try
						{
							if (cache.GrillePatternLimit == 0 || cache.BrandCache[oDLLInfo.BrandID].GrillePatternCacheClass.ContainsKey(oDLLInfo.ID))
							{
								AGrillePattern oGrillePattern = (AGrillePattern)GetGrillePattern(oDLLInfo.ID, -1, -1);
								int iMRUNumber = cache.BrandCache[oDLLInfo.BrandID].GrillePatternCacheClass.ContainsKey(oDLLInfo.ID) ? -1 : m_oPKDataCache.CurrentGrillePatternMRUNumber;
								cache.BrandCache.AddGrillePatternClass(oDLLInfo.BrandID, oDLLInfo.ID, iMRUNumber, oGrillePattern);
								DataAccessStatic.LogPKCacheClassAdd(oDLLInfo.PKDLLType, oDLLInfo.ID.ToString(), oGrillePattern, m_oAppConfig, m_iCurrentBrandID,
									cache.BrandCache[oDLLInfo.BrandID].GrillePatternCacheClass[oDLLInfo.ID].MRUNumber);
							}
						}
						catch (Exception err)
						{
							DataAccessStatic.WritePKCacheError(oDLLInfo, err, m_oAppConfig);
						}
						break;

					case PKDLLTypes.Window:
						try
						{
							// Same limit rule as grille apps. The window is cloned before it is
							// stored.
							if (cache.WindowLimit == 0 || cache.BrandCache[oDLLInfo.BrandID].WindowCacheClass.ContainsKey(oDLLInfo.ID))
							{
								if (cache.BrandCache[oDLLInfo.BrandID].WindowCacheClass.ContainsKey(oDLLInfo.ID))
								{
									cache.BrandCache.AddWindowClass(oDLLInfo.BrandID, oDLLInfo.ID, -1, (AWindow)((AWindow)GetWindow(oDLLInfo.ID)).Clone());
								}
								else
								{
									cache.BrandCache.AddWindowClass(oDLLInfo.BrandID, oDLLInfo.ID, m_oPKDataCache.CurrentWindowMRUNumber, (AWindow)((AWindow)GetWindow(oDLLInfo.ID)).Clone());
								}
								DataAccessStatic.LogPKCacheClassAdd(oDLLInfo.PKDLLType, oDLLInfo.ID.ToString(),
									cache.BrandCache[oDLLInfo.BrandID].WindowCacheClass[oDLLInfo.ID].Window, m_oAppConfig, m_iCurrentBrandID,
									cache.BrandCache[oDLLInfo.BrandID].WindowCacheClass[oDLLInfo.ID].MRUNumber);
							}
						}
						catch (Exception err)
						{
							DataAccessStatic.WritePKCacheError(oDLLInfo, err, m_oAppConfig);
						}
						break;

					case PKDLLTypes.Windowset:
						try
						{
							// Windowsets and wrappings have no limit or MRU check and are always
							// added. The log call passes -1 as the MRU number.
							cache.BrandCache.AddWindowsetClass(oDLLInfo.BrandID, oDLLInfo.ID, (AWindowset)GetWindowSet(oDLLInfo.ID, false));
							DataAccessStatic.LogPKCacheClassAdd(oDLLInfo.PKDLLType, oDLLInfo.ID.ToString(),
								cache.BrandCache[oDLLInfo.BrandID].WindowSetCacheClass[oDLLInfo.ID], m_oAppConfig, m_iCurrentBrandID, -1);
						}
						catch (Exception err)
						{
							DataAccessStatic.WritePKCacheError(oDLLInfo, err, m_oAppConfig);
						}
						break;

					case PKDLLTypes.Wrapping:
						try
						{
							// Only the WrappingDLL of the mull window group is cached, keyed by
							// the DLL ID.
							cache.BrandCache.AddWrappingClass(oDLLInfo.BrandID, oDLLInfo.ID, ((AMullWindowGroup)GetMullWindowGroup(oDLLInfo.ID, -1, -1)).WrappingDLL);
							DataAccessStatic.LogPKCacheClassAdd(oDLLInfo.PKDLLType, oDLLInfo.ID.ToString(),
								cache.BrandCache[oDLLInfo.BrandID].WrappingCacheClass[oDLLInfo.ID], m_oAppConfig, m_iCurrentBrandID, -1);
						}
						catch (Exception err)
						{
							DataAccessStatic.WritePKCacheError(oDLLInfo, err, m_oAppConfig);
						}
						break;

					case PKDLLTypes.PKLibrary:
						try
						{
							// Same limit rule. The cache holds one entry per library class name,
							// and each existing class name is reloaded.
							if (cache.PKLibraryLimit == 0 || cache.BrandCache[oDLLInfo.BrandID].PKLibraryCacheClass.ContainsKey(oDLLInfo.ID))
							{
								int iMRUNumber = -1;
								if (cache.BrandCache[oDLLInfo.BrandID].PKLibraryCacheClass.ContainsKey(oDLLInfo.ID))
								{
									iMRUNumber = m_oPKDataCache.CurrentPKLibraryMRUNumber;
								}
								foreach (string sKey in cache.BrandCache[oDLLInfo.BrandID].PKLibraryCacheClass[oDLLInfo.ID].Keys)
								{
									string sClassName = cache.BrandCache[oDLLInfo.BrandID].PKLibraryCacheClass[oDLLInfo.ID][sKey].ClassName;
									AVSAPKLibrary oLibrary = (AVSAPKLibrary)GetPKLibrary(oDLLInfo.ID, sClassName);
									cache.BrandCache.AddPKLibraryClass(oDLLInfo.BrandID, oDLLInfo.ID,
										cache.BrandCache[oDLLInfo.BrandID].PKLibraryCacheClass[oDLLInfo.ID][sKey].ClassName, iMRUNumber, oLibrary);
									DataAccessStatic.LogPKCacheClassAdd(oDLLInfo.PKDLLType, oDLLInfo.ID.ToString(), oLibrary, m_oAppConfig, m_iCurrentBrandID,
										cache.BrandCache[oDLLInfo.BrandID].PKLibraryCacheClass[oDLLInfo.ID][sKey].MRUNumber);
								}
							}
						}
						catch (Exception err)
						{
							DataAccessStatic.WritePKCacheError(oDLLInfo, err, m_oAppConfig);
						}
						break;
				}
			}

			// The cache reference is cleared before the recursion, because each child uses the
			// cache passed in as an argument.
			CreatingPKCache = false;
			this.PKDataCache = null;
			// This brand is marked as cached before the children run, so a child that references
			// it back does not cache it again.
			alreadyCached.Add(CurrentBrandID);

			//Now add in the data for any child brands
			foreach (int refBrand in GetReferencedBrandIDs())
			{
				if (!alreadyCached.Contains(refBrand))
				{
					// GetReferenceBrandDA throws for a brand that is not a valid reference, and
					// that exception is not caught here.
					RemoteDataAccess dataAccessRefBrand = GetReferenceBrandDA(refBrand);
					if (dataAccessRefBrand != null)
					{
						dataAccessRefBrand.GeneratePKCache(cache, exclusions, dllList, alreadyCached);
					}
				}
			}
		}

		public int GetGrilleQuestionGroupOrder()
		{
			using (SqlConnection conn = GetSQLConnection())
			{
				return DataAccessStatic.GetGrilleQuestionGroupOrder(conn, true, new Nullable<DBSchemaVersions>(m_eCurrentSchemaVersion));
			}
		}

		/// <summary>
        /// This method is used to set preferences for entire window groups.  Its 
        /// complicated because it has to check for window sizing type answers and 
        /// for grille attribute values that exceed windows when they are viewing 
        /// things largest to smallest versus smallest to largest.  This has to know 
        /// if we are viewing everything one window to compare, or if we are trying to 
        /// go through all the windows to get a statistical distribution of a given 
        /// minimum or maximum value (note the difference).  This matters when you are 
        /// trying to get a distribution in range between 10 and 25 versus trying to 
        /// set a window to 100% of some answer. 
        /// FOR STACKING ONLY we will set a preference for windows on the theory that we want to set a 
        /// preference for this window for the item to use later for when we want to 
        /// add that size as the higest value for stacking purposes.
        /// </summary>
        /// <param name="windowOrWindowGroup"></param>
        /// <param name="WindowPrefsUsed">Counter number of window prifts used</param>
        /// <param name="GrillePrefsUsed">Counter number of grille prifts used</param>
        /// <param name="setPreferenceForStacking">Sets a pref of one is staking is the sole reason set the pref.  Leaves it 0 otherwise and results are negated</param>

		public void ApplyWindowAndGrillePreference(object windowOrWindowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, bool setPreferenceForStacking)
		{
			lock (m_sLocker)
			{
				// The question group order is read from the database on every call, under the
				// lock.
				int QuestionGroupOrder = GetGrilleQuestionGroupOrder();
				DataAccessStatic.ApplyWindowAndGrillePreference(
					preferences, windowOrWindowGroup, 
					ref WindowPrefsUsed, ref GrillePrefsUsed, 
					UserType, QuestionGroupOrder, true, 
					setPreferenceForStacking
					);
			}
		}

		/// <summary>
		/// This method is used to set preferences for entire window groups.  Its 
		/// complicated because it has to check for window sizing type answers and 
		/// for grille attribute values that exceed windows when they are viewing 
		/// things largest to smallest versus smallest to largest.  This has to know 
		/// if we are viewing everything one window to compare, or if we are trying to 
		/// go through all the windows to get a statistical distribution of a given 
		/// minimum or maximum value (note the difference).  This matters when you are 
		/// trying to get a distribution in range between 10 and 25 versus trying to 
		/// set a window to 100% of some answer. 
		/// FOR STACKING ONLY we will set a preference for windows on the theory that we want to set a 
		/// preference for this window for the item to use later for when we want to 
		/// add that size as the higest value for stacking purposes.
		/// </summary>
		/// <param name="oWindow"></param>
		/// <param name="WindowPrefsUsed"></param>
		/// <param name="GrillePrefsUsed"></param>
		/// <param name="setPreferenceForStacking">Sets a pref of one is staking is the sole reason set the pref.  Leaves it 0 otherwise and results are negated</param>

		public void ApplyWindowAndGrillePreference(AWindow oWindow, ref int WindowPrefsUsed, ref int GrillePrefsUsed, bool setPreferenceForStacking)
		{
			lock (m_sLocker)
			{
				int QuestionGroupOrder = GetGrilleQuestionGroupOrder();
				DataAccessStatic.ApplyWindowAndGrillePreference(
					preferences, oWindow, ref WindowPrefsUsed, ref GrillePrefsUsed, 
					UserType, QuestionGroupOrder, true,
					setPreferenceForStacking
					);
			}
		}

		public void ApplyWindowAndGrillePreference(AWindowGroup windowGroup, ref int WindowPrefsUsed, ref int GrillePrefsUsed, bool setPreferenceForStacking)
		{
			lock (m_sLocker)
			{
				int QuestionGroupOrder = GetGrilleQuestionGroupOrder();
				DataAccessStatic.ApplyWindowAndGrillePreference(preferences, windowGroup, ref WindowPrefsUsed, ref GrillePrefsUsed, UserType, QuestionGroupOrder, true, setPreferenceForStacking);
			}
		}

		/// <summary>
		/// This is being used ANYTIME we apply preferences for actual sizing so it has to spit out
		/// every kind of pref that splys to sizing, including rough opening, sash/frame positioning, etc.
		/// 
		/// Note too that right now it only applies prefs to window groups it does not yet split out singles.  That
		/// is deliberate for now because changing that creates a bunch of problems that we don't don't yet know how
		/// to solve.
		/// </summary>
		/// <param name="windowOrWindowGroup"></param>
		public void ApplyPreferences(object windowOrWindowGroup)
		{
			// Uses a local counter that the caller cannot see; the overload below exposes it.
			int WindowPrefsUsed = 0;
			lock (m_sLocker)
			{
				// The full int range is passed as the bounds, with false for the final flag.
				DataAccessStatic.ApplyPreferencesHelper(preferences, windowOrWindowGroup, ref WindowPrefsUsed, int.MinValue, int.MaxValue, false);
			}
		}

		public void ApplyPreferences(object windowOrWindowGroup, ref int WindowPrefsUsed)
		{
			lock (m_sLocker)
			{
				DataAccessStatic.ApplyPreferencesHelper(preferences, windowOrWindowGroup, ref WindowPrefsUsed, int.MinValue, int.MaxValue, false);
			}
		}

		public void ApplyWrapPreferences(object Wrap)
		{
			int WrapPrefsUsed = 0;

			// The count of preferences used is discarded.
			ApplyWrapPreferences(Wrap, ref WrapPrefsUsed);
		}

		public void ApplyWrapPreferences(object Wrap, ref int WrapPrefsUsed)
		{
			lock (m_sLocker)
			{
				// Wrap must be an AMullWindowGroup; any other type throws InvalidCastException.
				DataAccessStatic.ApplyWrapPreferences(
					preferences, (AMullWindowGroup)Wrap, ref WrapPrefsUsed);
			}
		}

		/// <summary>
		/// Get the Window Preferences
		/// </summary>
		/// <param name="Brands"></param>
		/// <returns></returns>
		public clsPreferencesList GetPreferences(List<int> Brands)
		{
			// The second argument is passed as true.
			return preferences.GetByBrandID(Brands, true);
		}

		/// <summary>
        /// Inserts or Updates a Users Preference.
        /// </summary>
        /// <param name="BrandID"></param>
        /// <param name="GroupBackendName"></param>
        /// <param name="GroupName"></param>
        /// <param name="HeaderName"></param>
        /// <param name="QuestionName"></param>
        /// <param name="AnswerName"></param>
        /// <param name="AnswerValue"></param>
		public void UpdatePreference(
			int BrandID,
			string GroupBackendName,
			string GroupName,
			string HeaderName,
			string QuestionName,
			string AnswerName,
			string AnswerValue
		)
		{
			DataAccessStatic.UpdatePreference(preferences, BrandID, GroupBackendName, GroupName, 
				HeaderName, QuestionName, AnswerName, AnswerValue);
		}

		/// <summary>
		/// This method is used to examine the set preferences for the current brand ID and split them into
		/// those that apply to dimensions, and those that do not.
		/// </summary>
		/// <param name="DimensionPreferences">A dictionary containing the subset of preferences that define dimensions</param>
		/// <param name="NonDimensionPreferences">A dictionary containing the subset of preferences that do not define dimensions</param>
		public void GetPreferenceLookupDictionary(out IDictionary<string,clsPreferences> DimensionPreferences, out IDictionary<string,clsPreferences> NonDimensionPreferences)
		{
            AttributeDisplayData.GetPreferenceLookupDictionary(
                preferences, out DimensionPreferences, out NonDimensionPreferences, null);
		}

		public void SetPreferences(clsPreferencesList NewPreferences)
		{
			// The list is stored as given, not copied, so later changes by the caller are visible
			// here.
			preferences = NewPreferences;
		}


		/// <summary>
		/// This method is used to get a preference group containing all the 
		/// attributes we can sort by, read from the database.
		/// Note that we have to also remove the header and question names from 
		/// the group so that there isn't redundant information
		/// NOTE THIS CAN ONLY BE USED IN QUERIES THAT LOOP THROUGH ALL ANSWERS IN 
		/// THE TABLES OTHERWISE IT CANNOT BE COMPRESSED IN THE WAY WE ARE TRYING TO DO
		/// </summary>
		/// <returns></returns>
		public PreferenceGroup GetAttributesForPKTesting()
		{
			// CONTRACT CHANGE SYNCHED WITH 6.x (6.9)
			PreferenceGroup oGroup = new PreferenceGroup();
			oGroup.BrandID = this.CurrentBrandID;
			oGroup.BackendName = String.Empty;
			oGroup.GroupName = String.Empty;


			using (SqlConnection conn = this.GetSQLConnection())
			{
				SqlCommand cmd = new SqlCommand("GetQAForAttributeList", conn);
				cmd.CommandType = CommandType.StoredProcedure;
				// Attribute list type 0 is requested. The LCID is sent only when the translator is
				// enabled.
				cmd.Parameters.AddWithValue("@AttributeListType", 0);
				if (this.m_bEnableTranslator)
					cmd.Parameters.AddWithValue("@TranslateLCID", System.Globalization.CultureInfo.CurrentCulture.LCID);

				using (SqlDataReader reader = cmd.ExecuteReader())
				{
					clsPrefHeader oHeader = null;
					clsPrefQuestion oQuestion = null;
					while (reader.Read())
					{
						string sHeaderName = (string)reader["QG_DisplayName"];
						string sQuestionName = (string)reader["Q_DisplayName"];
						QuestionTypes eQuestionType = (QuestionTypes)(int)reader["Q_Type"];
						string sAnswerName = null;
						if (reader["A_DisplayName"] != DBNull.Value)
							sAnswerName = ((string)reader["A_DisplayName"]);
						// double.MinValue marks a NULL A_Value, so an answer with that real value
						// would also be treated as having no value.
						double dAnswerValue = double.MinValue;
						if (reader["A_Value"] != DBNull.Value)
							dAnswerValue = ((double)reader["A_Value"]);

						// create new header if necessary
						if (oHeader == null || oHeader.Name != sHeaderName)
						{
							// A new header resets the question, so questions never carry over
							// between headers.
							oQuestion = null;
							oHeader = new clsPrefHeader();
							oHeader.Name = sHeaderName;
							oGroup.Headers.Add(oHeader);
						}

						// create new question if necessary
						if (oQuestion == null || oQuestion.Name != sQuestionName || oQuestion.QuestionType != eQuestionType)
						{
							oQuestion = new clsPrefQuestion();
							oQuestion.Name = sQuestionName;
							oQuestion.QuestionType = eQuestionType;
							oHeader.AddQuestion(oQuestion);
						}

						// add answer
						if (!String.IsNullOrEmpty(sAnswerName))
						{
							clsPrefAnswer oAnswer = new clsPrefAnswer();
							oAnswer.Name = sAnswerName;
							if (dAnswerValue != double.MinValue)
								oAnswer.Value = Convert.ToSingle(dAnswerValue).ToString("R");
							oAnswer.Visible = true;

							oQuestion.AddAnswer(oAnswer);
						}
					}
				}
			}

			return oGroup;
		}





		//Get the name of a Windowset standard group
		public string GetWindowsetStandardGroupName(Guid GroupID)
		{
			// CONTRACT CHANGE SYNCHED WITH 6.x (6.9)
			string sGroupName = "";

			using (SqlConnection conn = this.GetSQLConnection())
			{

				SqlCommand cmd;

				//if its greater then or equal to schema version 44 then use stored procedures


				if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_44)
				{
					cmd = new SqlCommand("GetWindowsetStandardGroupName", conn);
					cmd.CommandType = CommandType.StoredProcedure;

					SqlParameter idParam = new SqlParameter("@GroupID", SqlDbType.UniqueIdentifier);
					idParam.Value = GroupID;

					cmd.Parameters.Add(idParam);
				}
				else
				{
					// Pre-Version_44 schemas use an inline parameterised query in place of the
					// stored procedure.
					cmd = new SqlCommand("select groupname from WindowSetStandardGroup with (NOLOCK) where GroupID = @GroupID", conn);
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@GroupID", GroupID);

				}


				object o = cmd.ExecuteScalar();
				if (o != null)
					sGroupName = (string)o;
			}

			return sGroupName;
		}


		//Get the ID of a PKLibrary
		public int GetPKLibraryID(string Name)
		{
			// Returns 0 when no library has that name.
			int sID = 0;
			SqlCommand cmd;
			using (SqlConnection conn = this.GetSQLConnection())
			{

				//if its greater then or equal to schema version 44 then use stored procedures
				if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_44)
				{
					cmd = new SqlCommand("GetPKLibraryID", conn);
					cmd.CommandType = CommandType.StoredProcedure;

					SqlParameter groupParam = new SqlParameter("@GroupName", SqlDbType.NVarChar, 64);
					groupParam.Value = Name;

					cmd.Parameters.Add(groupParam);
				}
				else
				{
					cmd = new SqlCommand("select ID from PKlibrary with (NOLOCK) where name = @Name", conn);
					cmd.CommandType = CommandType.Text;
					// On older schemas a null name is sent as an empty string. The stored
					// procedure path sends Name as given.
					cmd.Parameters.AddWithValue("@Name", Name ?? string.Empty);
				}

				object o = cmd.ExecuteScalar();
				if (o != null)
					sID = (int)(o);
			}

			return sID;
		}


		//Get the information from a windowset standard group
		public object GetWindowSetStandardGroup(Guid gGroupID)
		{
			lock (m_sLocker)
			{
				SqlCommand cmd;
				SqlDataReader reader;
				StandardGroupQuestions GroupItem = new StandardGroupQuestions();
				GroupItem.GroupID = gGroupID;

				using (SqlConnection conn = this.GetSQLConnection())
				{
					try
					{
						if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_44)
						{
							cmd = new SqlCommand("GetWindowSetStandardGroup", conn);
							cmd.CommandType = CommandType.StoredProcedure;

							SqlParameter groupParam = new SqlParameter("@GroupID", SqlDbType.UniqueIdentifier);
							groupParam.Value = gGroupID;

							cmd.Parameters.Add(groupParam);
						}
						else
						{
							cmd = new SqlCommand("select DimensionID from WindowSetStandardGroupToDimension  with (NOLOCK) where groupid = @GroupID", conn);
							cmd.CommandType = CommandType.Text;
							cmd.Parameters.AddWithValue("@GroupID", gGroupID);
						}

						// CloseConnection closes the connection as soon as the reader is disposed.
						using (reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (reader.Read())
							{
								//Get the dimensions table name by the id and realized the question using it.
								GroupItem.Dimensions.Add(reader["DimensionID"]);
							}
						}
					}
					catch
					{
					}
				}
				return GroupItem;
			}
		}

		#endregion

	}
}
