using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using WeltaRia;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;


namespace WeltaRia.Data
{
	/// <summary>
	/// This class contains functions that does DataAccess 
	/// related things that don't need a class instance
	/// </summary>
	internal partial class DataAccessStatic
	{
		/// <summary>
		/// Returns the list of grille app IDs for a given window.
		/// This function is pretty ugly but should be pretty fast.
		/// It essentially executes one single query to
		/// get everything it needs and constructs a GrilleApp
		/// object by using a DataReader on the query.
		/// Can you say, "one stop shopping"? :-)
		/// </summary>
		/// <param name="WID"></param>
		/// <param name="WSID"></param>
		/// <returns>GrilleAppList</returns>
		internal static GrilleAppList GetWindowGrilleApps(
			int WID
			, int WSID
			, bool bUseProductGroups
			, ProductGroupKey oProductGroupKey
			, ParadigmPlusAppConfig AppConfig
			, DBSchemaVersions SchemaVersion
			, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes
			, PKDataCache PKDataCache
            , IDataAccess DataAccess
			, IDbConnection Connection
			, bool EnableTranslator
			, Translator Translator
			, bool RemoteMode
			, ConfigNameValue ConfigNameValues
			, string UserSecurityXML
			, ClientInfo ClientInfo
			, ParadigmPerformanceList PerformanceData
			, Hashtable PropertyBag
			, clsProductGroupsHelper ProductGroupHelper
			, Guid ClientID
			, string BusinessSegmentCode
			, PKDataMethods PKDataMethod
			, DataProviderType? LocalDataProviderType
			, CentralizedProductFilterRuleSet cpfRuleSets
            , bool NoPkDlls)
		{
			GrilleAppList oReturn = new GrilleAppList();

			// Apps can be created with no PK DLLs, so NoPkDlls is checked before the app config setting.
			bool noPkDlls = NoPkDlls || AppConfig?.WindowGrilleAppsAndGrillePatternsContainGenericObjects == true;

			string sSQL = "SELECT GA.GAI,GA.DisplayName,GA.BarThickness,GA.ExteriorOffset,GA.InteriorOffset,GA.InternalOffset,GA.LightSpeedOffsetHead,GA.LightSpeedOffsetSide,GA.MinDistance,GA.TDL,GA.Moniker,GA.GrilleAppOrder";
			// Optional columns are added only for schema versions that have them, so older
			// databases still run the same query.
			if (SchemaVersion >= DBSchemaVersions.Version1_0_0_10)
			{
				sSQL += ",GA.helpimage,GA.HelpDescription";
			}
            if (SchemaVersion >= DBSchemaVersions.Version1_0_0_88)
            {
                sSQL += ",GAAH.Text AS HoverText ";
            }
            sSQL += " FROM ( GrilleApp GA ";
            // NOLOCK hints are added only in remote mode; they are SQL Server table hints, so
            // local providers get the plain query.
            if (RemoteMode)
            {
                sSQL += "WITH (NOLOCK) ";
            }
            sSQL += "INNER JOIN GrilleAppToWindow ";
            if (RemoteMode)
            {
                sSQL += "WITH (NOLOCK) ";
            }
            sSQL += "ON GA.GAI = GrilleAppToWindow.GAI)";

            // A LEFT JOIN keeps apps that have no hover text, which then read as null HoverText.
            if (SchemaVersion >= DBSchemaVersions.Version1_0_0_88)
            {
                sSQL += " LEFT JOIN GrilleAppTypeAnswerHoverData GAAH";

                if (RemoteMode)
                {
                    sSQL += " WITH (NOLOCK) ";
                }
                sSQL += " ON GA.GAI=GAAH.AnswerID ";
            }

            // Rows come in GrilleAppOrder, and the returned list keeps that order because cached
            // and fresh apps are both added in the same loop.
            sSQL += " WHERE GrilleAppToWindow.WindowID = @WindowID ORDER BY grilleapporder";


			bool bUseGrilleAppProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleApp, UsedProductGroupObjectFilterTypes);
			bool bUseWindowGrilleAppProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowGrilleApp, UsedProductGroupObjectFilterTypes);
			bool bUseCPFGrilleAppRules = cpfRuleSets is object && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFGrilleApp, cpfRuleSets.UsedFilterTypes);
			bool bUseCPFWindowGrilleAppRules = cpfRuleSets is object && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFWindowGrilleApp, cpfRuleSets.UsedFilterTypes);
			FilteringTypes oGrilleAppFilterType;

			//If either team is using product groups, we need to preconstruct some objects so we can check product group status
			if (bUseCPFGrilleAppRules || bUseCPFWindowGrilleAppRules)
			{
				BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);
			}

			PKCachedData oCachedData = null;
			if (noPkDlls == false)
			{
				oCachedData = GetPKDataCache(PKDataCache, DataAccess.CurrentBrandID);
			}

			List<AGrilleApp> panCachedGrilleApps = new List<AGrilleApp>();
			List<AGrilleApp> panInjectedGrilleApps = new List<AGrilleApp>();
			//The reason we're doing this is to break up the work into two breaks;
			//one to create all the GrilleApps from the datareader, and the other to load the GrilleQuestions for each grille app that
			//WASN'T in the PK Cache.
			//The problem with accomplishing the GrilleQuestion load in the first loop is that the datareader doesn't allow nested
			//queries
			using (IDbCommand oCommand = Connection.CreateCommand())
			{
				oCommand.CommandText = sSQL;
				oCommand.CommandType = CommandType.Text;
				IDbDataParameter iParam;

				iParam = oCommand.CreateParameter();
				iParam.ParameterName = "@WindowID";
				iParam.DbType = DbType.Int32;
				iParam.Value = WID;

				oCommand.Parameters.Add(iParam);
				int grilleAppID;
				AGrilleApp oGrilleApp;
				using (IDataReader Reader = oCommand.ExecuteReader())
				{
					while (Reader.Read())
					{
						grilleAppID = Convert.ToInt32(Reader["GAI"]);
						// An app is taken from the cache only when the cache is not being built, a
						// brand cache exists and holds this ID; while the cache is being built
						// every row is read fresh from the reader.
						bool bFromCache = DataAccess.CreatingPKCache == false && oCachedData != null && oCachedData.GrilleAppCacheClass.ContainsClass(grilleAppID);

						if (bFromCache)
						{
							// the cache has the grilleapp question
							oGrilleApp = oCachedData.GrilleAppCacheClass[grilleAppID].GrilleApp.Clone(DataAccess);
							PKDataCache.GrilleAppHits++;

							// Stamping the current MRU number on a hit marks the entry as recently
							// used, so the later eviction keeps it.
							oCachedData.GrilleAppCacheClass[grilleAppID].MRUNumber = PKDataCache.CurrentGrilleAppMRUNumber;
							LogPKCacheHitOrMiss(PKDLLTypes.GrilleApp, grilleAppID.ToString(), true, oGrilleApp, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions, oCachedData.GrilleAppCacheClass[grilleAppID].MRUNumber);
						}
						else
						{
							// read the grilleapp row
							//the datareader is created with full rows in this loop
							oGrilleApp = CreateGrilleAppFromDataReader(grilleAppID, Reader, noPkDlls, SchemaVersion, DataAccess, EnableTranslator, Translator, true);

							// A miss is logged only while a cache exists, which is never the case
							// when noPkDlls is set.
							if (oCachedData != null)
							{
								LogPKCacheHitOrMiss(PKDLLTypes.GrilleApp, Convert.ToString(grilleAppID), false, oGrilleApp, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions);
							}
						}

						FillGrilleAppProperties(oGrilleApp, (IAppDataAccess)DataAccess);

						oGrilleAppFilterType = FilteringTypes.NoFiltering;
						// The active group is cleared first because a cloned cached app may still
						// carry the group from an earlier window or client.
						oGrilleApp.ActiveProductGroup = null;
						// Filter order: a window-specific product group is checked first, and the
						// general grille-app group only when that left NoFiltering.
						if (bUseWindowGrilleAppProductGroups)
						{
							//Prepare a filtergroup for checking for both sets
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.WindowGrilleApp, WSID, WID, grilleAppID);

							//check for and load the window-grilleapp product group
							oGrilleAppFilterType = ProductGroupHelper.GetObjectFilterType(DataAccess.ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oGrilleApp);
						}

						if (bUseGrilleAppProductGroups && oGrilleAppFilterType == FilteringTypes.NoFiltering)
						{
							//check for and load the grilleapp product group
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrilleApp, grilleAppID);
							oGrilleAppFilterType = ProductGroupHelper.GetObjectFilterType(DataAccess.ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oGrilleApp);
						}

						//CPF check for Window Grille Apps
						if (bUseCPFWindowGrilleAppRules)
						{
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFWindowGrilleApp, null, null, null, null);
							oGrilleAppFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
						}

						//CPF check for Grille Apps
						if ((oGrilleAppFilterType == FilteringTypes.NoFiltering || oGrilleAppFilterType == FilteringTypes.SuppressInternalData) && bUseCPFGrilleAppRules)
						{
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFGrilleApp, null, null, null, oGrilleApp.GAI);
							oGrilleAppFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
						}

						oGrilleApp.FilterType = oGrilleAppFilterType;

						// Every app is returned visible; the filter type, not Visible, carries the
						// result of filtering.
						oGrilleApp.Visible = true;

						// Apps are split by source so that, after the reader closes, only apps not
						// found in the cache load their questions from the database or resource.
						if (bFromCache)
						{
							panCachedGrilleApps.Add(oGrilleApp);
						}
						else
						{
							panInjectedGrilleApps.Add(oGrilleApp);
						}

						//since both are BaseCollections, both use the ICollection.AddRange method, and are nearly interchangeable, I think
						//it'll be more efficient to lump them together.
						oReturn.Add(oGrilleApp);
					}
				}
			}

			if (noPkDlls == false)
			{
				// Cached apps already carry their questions, so only their product-group state is
				// loaded again, since filtering depends on the current client, segment and window
				// rather than on the cached copy.
				foreach (AGrilleApp oGrilleApp in panCachedGrilleApps)
				{
					//this loads any grille questions that are set to group specific.
					LoadGrilleQuestionProductGroups(oGrilleApp.Questions, WID, WSID, oGrilleApp.GAI, true, bUseProductGroups, oProductGroupKey, ProductGroupHelper, UsedProductGroupObjectFilterTypes, DataAccess.ProductGroups, ClientID, BusinessSegmentCode, cpfRuleSets, oGrilleApp.FilterType);
				}
				//if we're using the PK Cache and we couldn't find some of the GrilleApps, we need to
				//load the GrilleQuestion data from the database here, and then add those GrilleApps to the PK
				//cache
				//iterate over all grilleApp without a matching cachedDataObjectCached
				foreach (AGrilleApp injectedGrilleApp in panInjectedGrilleApps)
				{
					// Questions are loaded here, after the reader is disposed, because the open
					// reader blocks a second query on the same connection.
					if (PKDataMethod == PKDataMethods.Database)
					{
						injectedGrilleApp.Questions = GetGrilleAppQuestions(injectedGrilleApp.GAI, WID, WSID, bUseProductGroups, oProductGroupKey, Connection, UsedProductGroupObjectFilterTypes, ProductGroupHelper, ClientID, BusinessSegmentCode, DataAccess.ProductGroups, SchemaVersion, EnableTranslator, Translator, RemoteMode, LocalDataProviderType, cpfRuleSets, injectedGrilleApp.FilterType);
						SetDefaultAnswer(injectedGrilleApp.Questions, injectedGrilleApp.ParadigmPlusAppConfigTyped);
					}
					else if (PKDataMethod == PKDataMethods.Injected)
					{
						// Injected mode reads questions from a resource in the assembly that
						// defines the app's type; when the resource is absent the app sets up its
						// own database objects for this window instead.
						Stream ReadFile = ExtractResource("Injected.bin", Assembly.GetAssembly(injectedGrilleApp.GetType()));
						if (ReadFile != null)
						{
							GrilleAppDataWrapper grilleAppWrapper = new GrilleAppDataWrapper();
							grilleAppWrapper.LoadBinarySerialization(ReadFile, null);
							ReadFile.Dispose();
							injectedGrilleApp.Questions = grilleAppWrapper.Questions;
							SetDefaultAnswer(injectedGrilleApp.Questions, injectedGrilleApp.ParadigmPlusAppConfigTyped);
						}
						else
						{
							injectedGrilleApp.InitDatabaseObjects(WID);
						}
						LoadGrilleQuestionProductGroups(injectedGrilleApp.Questions, WID, WSID, injectedGrilleApp.GAI, true, bUseProductGroups, oProductGroupKey, ProductGroupHelper, UsedProductGroupObjectFilterTypes, DataAccess.ProductGroups, ClientID, BusinessSegmentCode, cpfRuleSets, injectedGrilleApp.FilterType);
					}
					else
					{
						// Any PKDataMethod other than Database or Injected stops the whole load,
						// even when the earlier rows came from the cache.
						throw new Exception("ERROR - no DB method? " + PKDataMethod.ToString());
					}

					// The cache is only added to outside cache building, with a config present,
					// GrilleApp not excluded and the ID not already cached; a window listing the
					// same GAI twice therefore adds it once.
					if ((DataAccess.CreatingPKCache == false) && oCachedData != null && AppConfig != null && !PKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.GrilleApp) && oCachedData.GrilleAppCacheClass.ContainsKey(injectedGrilleApp.GAI) == false)
					{
						// check to see if we are set to have a cached value
						if (PKDataCache.GrilleAppLimit > 0)
						{
							int liCurrentMRU = PKDataCache.CurrentGrilleAppMRUNumber;
							//we need to add singletons to the cache for each GrilleApp loaded from the datareader that wasn't already in there
							oCachedData.GrilleAppCacheClass.Add(injectedGrilleApp.GAI, new GrilleAppCacheInfo((AGrilleApp)injectedGrilleApp.Clone(), Assembly.GetAssembly(injectedGrilleApp.GetType()), liCurrentMRU, injectedGrilleApp.GAI, DataAccess.CurrentBrandID));

							LogPKCacheClassAdd(PKDLLTypes.GrilleApp, injectedGrilleApp.GAI.ToString(), injectedGrilleApp, AppConfig, DataAccess.CurrentBrandID, liCurrentMRU);
							PKDataCache.AllCachedGrilleApps.Add(oCachedData.GrilleAppCacheClass[injectedGrilleApp.GAI]);
						}

						PKDataCache.GrilleAppMisses++;
					}
				}
			}

			if (DataAccess.CreatingPKCache == false && oCachedData != null)
			{
				// Eviction runs after every new entry has been added, so the cache may briefly
				// grow past GrilleAppLimit during the loop; it is trimmed back here only when the
				// cache was in use and is not being built.
				PKDataCache.EvictLeastRecentlyUsedGrilleApps();
			}

			return oReturn;
		}

		/// <summary>
		/// Returns the list of grille patterns for a given window.
		/// This function is pretty ugly but should be pretty fast.
		/// It essentially executes one single query to
		/// get everything it needs and constructs a GrillePattern
		/// object by using a DataReader on the query.
		/// Can you say, "one stop shopping"? :-)
		/// </summary>
		/// <param name="WID"></param>
		/// <param name="WSID"></param>
		/// <returns>GrillePatternList</returns>
		internal static GrillePatternList GetWindowGrillePatterns(int WID
			, int WSID
			, bool bUseProductGroups
			, ProductGroupKey oProductGroupKey
			, ParadigmPlusAppConfig AppConfig
			, DBSchemaVersions SchemaVersion
			, bool RemoteMode
            , IDataAccess DataAccess
			, LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes
			, PKDataCache PKDataCache
			, IDbConnection Connection
			, bool EnableTranslator
			, Translator Translator
			, ConfigNameValue ConfigNameValues
			, string UserSecurityXML
			, ClientInfo ClientInfo
			, ParadigmPerformanceList PerformanceData
			, Hashtable PropertyBag
			, clsProductGroupsHelper ProductGroupHelper
			, Hashtable ProductGroups
			, Guid ClientID
			, string BusinessSegmentCode
			, PKDataMethods PKDataMethod
			, DataProviderType? LocalDataProviderType
			, CentralizedProductFilterRuleSet cpfRuleSets
            , bool NoPkDlls)
		{
			GrillePatternList oReturn = new GrillePatternList();

			// Apps can be created with no PK DLLs, so NoPkDlls is checked before the app config setting.
			bool noPkDlls = NoPkDlls || AppConfig?.WindowGrilleAppsAndGrillePatternsContainGenericObjects == true;

			// adding GP.IsStandardPattern,GP.ParentGrillePatternID,GP.BackendName does NOT require subselects for old rows because the add column statement provides defaults for existing rows, negating doing that dance for new databases (and therefore new appverdbs, etc.)
			string sSQL = "SELECT GP.GPI,GP.DisplayName,GP.Moniker,GP.GrillePatternOrder";
			if (SchemaVersion >= DBSchemaVersions.Version1_0_0_10)
			{
				sSQL += ",GP.HelpImage,GP.HelpDescription";
			}
			if (SchemaVersion >= DBSchemaVersions.Version1_0_0_63)
			{
				sSQL += ",GP.IsStandardPattern,GP.ParentGrillePatternID,GP.BackendName";
            }
            sSQL += " FROM GrillePattern GP ";
            if (RemoteMode)
            {
                sSQL += "WITH (NOLOCK) ";
            }
            sSQL += "INNER JOIN GrillePatternToWindow ";
            if (RemoteMode)
            {
                sSQL += "WITH (NOLOCK) ";
            }
            sSQL += "ON GP.GPI = GrillePatternToWindow.GPI WHERE GrillePatternToWindow.WindowID = @WindowID ORDER BY grillepatternorder";

            bool bUseGrillePatternProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrillePattern, UsedProductGroupObjectFilterTypes);
			bool bUseWindowGrillePatternProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowGrillePattern, UsedProductGroupObjectFilterTypes);
			bool bUseCPFGrillePatternRules = cpfRuleSets is object && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFGrillePattern, cpfRuleSets.UsedFilterTypes);
			bool bUseCPFWindowGrillePatternRules = cpfRuleSets is object && cpfRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.CPFWindowGrillePattern, cpfRuleSets.UsedFilterTypes);
			FilteringTypes oGrillePatternFilterType;

			//If either team is using product groups, we need to preconstruct some objects so we can check product group status
			if (bUseCPFGrillePatternRules || bUseCPFWindowGrillePatternRules)
			{
				BuildProductFilterRulesHash(ref cpfRuleSets, ref oProductGroupKey);
			}

			PKCachedData oCachedData = null;
			if (noPkDlls == false)
			{
				oCachedData = GetPKDataCache(PKDataCache, DataAccess.CurrentBrandID);
			}

			List<AGrillePattern> panCachedGrillePatterns = new List<AGrillePattern>();
			List<AGrillePattern> panInjectedGrillePatterns = new List<AGrillePattern>();
			//The reason we're doing this is to break up the work into two breaks;
			//one to create all the GrillePatterns from the datareader, and the other to load the GrilleQuestions for each grille pattern that
			//WASN'T in the PK Cache.
			//The problem with accomplishing the GrilleQuestion load in the first loop is that the datareader doesn't allow nested
			//queries
			using (IDbCommand oCommand = Connection.CreateCommand())
			{
				oCommand.CommandText = sSQL;
				oCommand.CommandType = CommandType.Text;
				IDbDataParameter iParam;

				iParam = oCommand.CreateParameter();
				iParam.ParameterName = "@WindowID";
				iParam.DbType = DbType.Int32;
				iParam.Value = WID;

				oCommand.Parameters.Add(iParam);
				AGrillePattern oGrillePattern;
				int grillePatternID;
				using (IDataReader Reader = oCommand.ExecuteReader())
				{
					while (Reader.Read())
					{
						grillePatternID = Convert.ToInt32(Reader["GPI"]);
						// Same cache rule as for apps: cached copies are skipped while the cache
						// is being built.
						bool bFromCache = DataAccess.CreatingPKCache == false && oCachedData != null && oCachedData.GrillePatternCacheClass.ContainsClass(grillePatternID);

						if (bFromCache)
						{
							oGrillePattern = oCachedData.GrillePatternCacheClass[grillePatternID].GrillePattern.Clone(DataAccess);
							PKDataCache.GrillePatternHits++;
							oCachedData.GrillePatternCacheClass[grillePatternID].MRUNumber = PKDataCache.CurrentGrillePatternMRUNumber;
							//logging
							LogPKCacheHitOrMiss(PKDLLTypes.GrillePattern, grillePatternID.ToString(), true, oGrillePattern, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions, oCachedData.GrillePatternCacheClass[grillePatternID].MRUNumber);
						}
						else
						{
							oGrillePattern = CreateGrillePatternFromDataReader(grillePatternID, Reader, noPkDlls, DataAccess, EnableTranslator, Translator, SchemaVersion);

							if (oCachedData != null)
							{
								//logging
								LogPKCacheHitOrMiss(PKDLLTypes.GrillePattern, grillePatternID.ToString(), false, oGrillePattern, AppConfig, DataAccess.CreatingPKCache, DataAccess.CurrentBrandID, PKDataCache.PKCacheUsedExclusions);
							}
						}

						FillGrillePatternProperties(oGrillePattern, (IAppDataAccess)DataAccess);

						oGrillePatternFilterType = FilteringTypes.NoFiltering;
						oGrillePattern.ActiveProductGroup = null;
						if (bUseWindowGrillePatternProductGroups)
						{
							//Prepare a filtergroup for checking for both sets
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.WindowGrillePattern, WSID, WID, grillePatternID);
							//check for and load the window-grillepattern product group
							oGrillePatternFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oGrillePattern);
						}

						// The general pattern group is checked only when the window-pattern group
						// left NoFiltering.
						if (bUseGrillePatternProductGroups && oGrillePatternFilterType == FilteringTypes.NoFiltering)
						{
							//check for and load the grillepattern product group
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.GrillePattern, grillePatternID);
							oGrillePatternFilterType = ProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, ClientID, BusinessSegmentCode, oGrillePattern);
						}

						//CPF check for Window Grille Patterns
						if (bUseCPFWindowGrillePatternRules)
						{
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFWindowGrillePattern, null, null, null, null);
							oGrillePatternFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
						}

						//CPF check for Grille Patterns
						if ((oGrillePatternFilterType == FilteringTypes.NoFiltering || oGrillePatternFilterType == FilteringTypes.SuppressInternalData) && bUseCPFGrillePatternRules)
						{
							oProductGroupKey.SetData(LinkedObjectsForProductGroups.CPFGrillePattern, null, null, null, oGrillePattern.GPI);
							oGrillePatternFilterType = cpfRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
						}

						oGrillePattern.FilterType = oGrillePatternFilterType;

						oGrillePattern.Visible = true;

						if (bFromCache)
						{
							panCachedGrillePatterns.Add(oGrillePattern);
						}
						else
						{
							panInjectedGrillePatterns.Add(oGrillePattern);
						}

						//since both are BaseCollections, both use the ICollection.AddRange method, and are nearly interchangeable, I think
						//it'll be more efficient to lump them together.
						oReturn.Add(oGrillePattern);
					}
				}
			}

			if (noPkDlls == false)
			{
				foreach (AGrillePattern oGrillePattern in panCachedGrillePatterns)
				{
					// Unlike apps, patterns pass NoFiltering instead of the pattern's own filter
					// type, so a pattern's filter does not carry over to its questions.
					LoadGrilleQuestionProductGroups(oGrillePattern.Questions, WID, WSID, oGrillePattern.GPI, false, bUseProductGroups, oProductGroupKey, ProductGroupHelper, UsedProductGroupObjectFilterTypes, ProductGroups, ClientID, BusinessSegmentCode, cpfRuleSets, FilteringTypes.NoFiltering);
				}
				//if we're using the PK Cache and we couldn't find some of the GrillePatterns, we need to
				//load the GrilleQuestion data from the database here, and then add those GrillePatterns to the PK
				//cache
				foreach (AGrillePattern injectedGrillePattern in panInjectedGrillePatterns)
				{
					if (PKDataMethod == PKDataMethods.Database)
					{
						// In Database mode no default answer is set on pattern questions here,
						// which differs from the app path.
						injectedGrillePattern.Questions = GetGrillePatternQuestions(injectedGrillePattern.GPI, WID, WSID, bUseProductGroups, oProductGroupKey, Connection, RemoteMode, UsedProductGroupObjectFilterTypes, EnableTranslator, Translator, ProductGroupHelper, ProductGroups, ClientID, BusinessSegmentCode, SchemaVersion, LocalDataProviderType);
					}
					else if (PKDataMethod == PKDataMethods.Injected)
					{
						Stream ReadFile = ExtractResource("Injected.bin", Assembly.GetAssembly(injectedGrillePattern.GetType()));
						if (ReadFile != null)
						{
							GrillePatternDataWrapper grillePatternWrapper = new GrillePatternDataWrapper();
							grillePatternWrapper.LoadBinarySerialization(ReadFile, null);
							ReadFile.Dispose();
							injectedGrillePattern.Questions = grillePatternWrapper.Questions;
							SetDefaultAnswer(injectedGrillePattern.Questions, injectedGrillePattern.ParadigmPlusAppConfigTyped);
						}
						else
						{
							injectedGrillePattern.InitDatabaseObjects(WID);
						}
						LoadGrilleQuestionProductGroups(injectedGrillePattern.Questions, WID, WSID, injectedGrillePattern.GPI, false, bUseProductGroups, oProductGroupKey, ProductGroupHelper, UsedProductGroupObjectFilterTypes, ProductGroups, ClientID, BusinessSegmentCode, cpfRuleSets, FilteringTypes.NoFiltering);
					}
					else
					{
						throw new Exception("ERROR - no DB method? " + PKDataMethod.ToString());
					}

					// This test uses ContainsClass while the app path uses ContainsKey; a
					// duplicate GPI in the rows is added only once.
					if ((DataAccess.CreatingPKCache == false) && oCachedData != null && AppConfig != null && !PKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.GrillePattern) && oCachedData.GrillePatternCacheClass.ContainsClass(injectedGrillePattern.GPI) == false)
					{
						// check to see if we are set to have a cached value
						if (PKDataCache.GrillePatternLimit > 0)
						{
							int liCurrentMRU = PKDataCache.CurrentGrillePatternMRUNumber;
							// A clone is stored so that later filtering of the returned pattern
							// does not change the cached entry.
							oCachedData.GrillePatternCacheClass.Add(injectedGrillePattern.GPI, new GrillePatternCacheInfo((AGrillePattern)injectedGrillePattern.Clone(), Assembly.GetAssembly(injectedGrillePattern.GetType()), liCurrentMRU, injectedGrillePattern.GPI, DataAccess.CurrentBrandID));

							LogPKCacheClassAdd(PKDLLTypes.GrillePattern, injectedGrillePattern.GPI.ToString(), injectedGrillePattern, AppConfig, DataAccess.CurrentBrandID, liCurrentMRU);
							PKDataCache.AllCachedGrillePatterns.Add(oCachedData.GrillePatternCacheClass[injectedGrillePattern.GPI]);
						}
						PKDataCache.GrillePatternMisses++;
					}
				}
			}
			// As with grille apps, trimming happens only after all new patterns have been added,
			// and only when the cache was in use.
			if (DataAccess.CreatingPKCache == false && oCachedData != null)
			{
				PKDataCache.EvictLeastRecentlyUsedGrillePatterns();
			}

			return oReturn;
		}
	}
}
