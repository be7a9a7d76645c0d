/*
 * Builds window, window set, grille pattern and grille app objects for the remote data access
 * class, either from in-memory caches or from the database. Windows are looked up first in the
 * shared PK data cache, then in the per-instance oCache, and only then read through SQL, where the
 * schema version picks the query or stored procedure. Freshly loaded results are normally cloned
 * into a cache, and callers get separate copies. GetWindowSet records the requested WSID in
 * m_iWSID, which later window and product-group loads read, so a window set is normally loaded
 * before its windows. The main loaders hold m_sLocker for their whole body, and because C# lock is
 * re-entrant, the nested GetWindow and GetWindowSet calls made while holding it do not block.
 */
#region Using Directives

using System.Collections.Generic;


using System.Linq;
using System;
using System.Data.SqlClient;
using WeltaRia;
using TormeVex;
using TormeVex.ProductGroups;
using System.Data;
using SchemaVersions = WeltaRia.DBSchemaVersions;
using Dimensions = WeltaRia.DimensionList;

#endregion

namespace WeltaRia.Data
{
	public partial class RemoteDataAccess : IAppDataAccess
	{


		#region IDataAccess Members



		#region Standards IDataAccess Members


		#region V. Moniker/Class

		/// <summary>
		/// Returns a bare Parametric when m_NoPkDLLs is set. Otherwise the class factory creates a
		/// "parametric" object keyed by Class and the moniker/DLL string, scoped to the current
		/// brand.
		/// </summary>
		public object GetParametricClass(string Class, string monikeranddll)
		{
			if (m_NoPkDLLs)
			{
				return new Parametric();
			}

			return moClassFactory.GetObject("parametric", Class, monikeranddll, this.m_iCurrentBrandID);
		}




		#endregion
		#endregion



		public void FillWindowTemplateCombo(WindowTemplateCombo wtc)
		{
			// A combo already marked Loaded returns at once, so repeated calls skip both the lock
			// and the connection.
			if (wtc.Loaded)
				return;

			// Filling runs under m_sLocker on a connection that is disposed as soon as the static
			// filler returns.
			lock (m_sLocker)
			{
				using (SqlConnection PPlusConnection = this.GetSQLConnection())
				{
					DataAccessStatic.FillWindowTemplateCombo(wtc, PPlusConnection, true, m_eCurrentSchemaVersion);
				}
			}
		}



		#region GetWindow

		/// <summary>
		/// Lookup order is PK data cache, then the personal oCache, then the database. Cache hits
		/// are returned as clones. A freshly loaded window is returned itself while a clone of it
		/// goes into a cache, so the caller never holds the cached instance.
		/// InitializeWindowAfterLoad runs last on every path.
		/// </summary>
		public object GetWindow(int WID)
		{
			lock (m_sLocker)
			{
				// Product-group dates apply only when a config exists and enables them. Otherwise
				// oKey is null, and it is passed to the product-group loaders as null.
				bool bUsePGDates = m_oAppConfig != null && m_oAppConfig.UseProductGroupDates;
				ProductGroupKey oKey = bUsePGDates ? new ProductGroupKey() : null;

                PKCachedData PKCache = GetPKDataCache();

                AWindow oWindow = null;
				// The PK cache is skipped while CreatingPKCache is set, so building the cache
				// reloads windows from the source.
				if (!CreatingPKCache && PKCache != null && PKCache.WindowCacheClass.ContainsKey(WID))
				{
					oWindow = PKCache.WindowCacheClass[WID].Window;
					
					//Update the MRU flag for this item
					if (!CreatingPKCache)
					{
						// Stamps the hit entry with the cache's current window MRU number, the
						// same counter new entries receive below, then logs the hit and counts it
						// in WindowHits.
						PKCache.WindowCacheClass[WID].MRUNumber = m_oPKDataCache.CurrentWindowMRUNumber;
						DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Window, WID.ToString(), true, oWindow, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID,m_oPKDataCache.PKCacheUsedExclusions, PKCache.WindowCacheClass[WID].MRUNumber);
						m_oPKDataCache.WindowHits++;
					}
				}
				else if (oCache == null)
				{
					// The personal cache is created lazily, and only on a PK cache miss, just
					// before the lookup below reads from it.
					oCache = new ZALDETIACache();
				}

				if (oWindow != null)
				{
					// On a PK cache hit, properties and product groups are applied to the cached
					// instance itself; it is cloned further down.
					DataAccessStatic.FillWindowProperties(oWindow, this);
					DataAccessStatic.LoadWindowProductGroups(oWindow, m_iWSID, bUsePGDates, oKey, UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, m_gClientID, m_sBizSegmentCode, CurrentBrandID, CentralizedProductFilterRules);
				}
				else
				{
					//Not in Paradigm Plus Data cache, check my personal cache
					oWindow = (AWindow)oCache.GetData(WID);
				}
					
				// Reaching here means neither cache held the window. It is built from scratch on
				// one connection that all the loaders below share.
				if (oWindow == null)
				{
					using (SqlConnection PPlusConnection = this.GetSQLConnection())
					{
						// ePKDataMethod picks the source. Database reads the window row,
						// questions, dimensions and settings. PKGenerated builds the moniker from
						// the WID and loads generated question/answer data. Any other value
						// throws.
						if (ePKDataMethod == PKDataMethods.Database)
						{
							// Schemas from Sep2008To2010 onward read the window through a stored
							// procedure. Older schemas use a text query whose column list depends
							// on the schema version.
							if (m_eCurrentSchemaVersion >= SchemaVersions.Sep2008To2010)
							{
								using (SqlCommand oWindowInfoCmd = new SqlCommand("dbo.GetMonikerAndWrapForWindow", PPlusConnection))
								{
									oWindowInfoCmd.CommandType = CommandType.StoredProcedure;
									oWindowInfoCmd.Parameters.AddWithValue("@WindowID", WID);
									SqlDataReader oReader = oWindowInfoCmd.ExecuteReader();
									string moniker;
									object wrapID;
									object objectTypeID;
									// Only the first row is read. No row means the WID is unknown,
									// and an ApplicationException is raised.
									if (oReader.Read())
									{
										moniker = Convert.ToString(oReader["Moniker"]);
										wrapID = oReader["WrapID"];
										objectTypeID = oReader["ObjectTypeID"];
									}
									else
									{
										throw new ApplicationException("No window record exists for WID " + WID.ToString());
									}

									oReader.Close();

									// The concrete window class comes from the moniker, then
									// identity fields are set. Each load gets a fresh Guid as ID,
									// so two loads of the same WID have different IDs.
									oWindow = (AWindow)GetWindowClass(WID, moniker);
									oWindow.Moniker = moniker;
									oWindow.WID = WID;
									oWindow.ID = System.Guid.NewGuid();

									DataAccessStatic.FillWindowProperties(oWindow, this);

									// WrapID and ObjectType keep their defaults when the column is
									// DBNull.
									if (wrapID != System.DBNull.Value)
										oWindow.WrapID = (int)wrapID;

									if (objectTypeID != System.DBNull.Value)
										oWindow.ObjectType = (WindowObjectTypes)Convert.ToInt32(objectTypeID);
								}
							}
							else
							{
								// On an Oct2005To2008 schema the text becomes "select Moniker,
								// WrapID, ObjectTypeID from windows with (NOLOCK) where windowid =
								// @WindowID". Older schemas omit ObjectTypeID, and the ObjectType
								// read below is guarded by the same version check.
								string sSQLWindow = "select Moniker, WrapID";
								if (m_eCurrentSchemaVersion >= SchemaVersions.Oct2005To2008)
									sSQLWindow += ", ObjectTypeID";

								sSQLWindow += " from windows with (NOLOCK) where windowid = @WindowID";

								SqlCommand oWindowCmd = new SqlCommand(sSQLWindow, PPlusConnection) { CommandType = CommandType.Text };
								oWindowCmd.Parameters.AddWithValue("@WindowID", WID);

								SqlDataAdapter daWindow = new SqlDataAdapter(oWindowCmd);
								DataSet dsWindow = new DataSet();
								daWindow.Fill(dsWindow, "Window");

								if (dsWindow.Tables[0].Rows.Count < 1)
									throw new System.ApplicationException("No window record exists for WID " + WID.ToString());

								DataRow row = dsWindow.Tables[0].Rows[0];
								// The direct cast needs a non-null Moniker; a DBNull value would
								// throw InvalidCastException.
								string sMonikerToLoad = (string)row["Moniker"];
								
								oWindow = (AWindow)GetWindowClass(WID, sMonikerToLoad);
								oWindow.Moniker = sMonikerToLoad;
								oWindow.WID = WID;
								oWindow.ID = System.Guid.NewGuid();
								DataAccessStatic.FillWindowProperties(oWindow, this);

								object wrapID = row["WrapID"];
								if (wrapID != System.DBNull.Value)
									oWindow.WrapID = (int)wrapID;

								if (m_eCurrentSchemaVersion >= SchemaVersions.Oct2005To2008)
								{
									// wrapID is reused here to hold the ObjectTypeID value.
									wrapID = row["ObjectTypeID"];
									if (wrapID != System.DBNull.Value)
										oWindow.ObjectType = (WindowObjectTypes)Convert.ToInt32(wrapID);
								}
							}
							
							// These loads come after the schema branches because both paths must
							// have created oWindow before groups, questions, dimensions and
							// settings are attached.
							oWindow.DimensionGroup = this.GetWindowDimensionGroup(PPlusConnection);
							oWindow.WrappingQAGroup = this.GetWrappingQAGroup(PPlusConnection);

							//GenericBusRule, 9/26/2003: added translateQuestions
							DataAccessStatic.LoadWindowQuestions(oWindow, PPlusConnection, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator, true, m_oAppConfig);

							// Dimensions are looked up for this WID together with m_iWSID, the
							// window set last recorded by GetWindowSet.
							Dimensions oDimensions = this.GetWindowDimensions(oWindow.WID, m_iWSID, PPlusConnection);
							oWindow.Dimensions = oDimensions;
							
							oWindow.SystemSettings = GetWindowSystemSettings(WID, PPlusConnection);

						} // end if using DB
						else if (ePKDataMethod == PKDataMethods.PKGenerated)
						{
							// Generated windows have no database moniker, so one is formed by
							// appending the WID to a fixed prefix; WID 42 gives a moniker ending
							// in "//42".
							string sMoniker = "com.asicode://paradigmplus//Window//" + WID.ToString();
							oWindow = (AWindow)GetWindowClass(WID, sMoniker);
							oWindow.Moniker = sMoniker;
							oWindow.WID = WID;
							oWindow.ID = System.Guid.NewGuid();
							DataAccessStatic.FillWindowProperties(oWindow, this);

							oWindow.DimensionGroup = this.GetWindowDimensionGroup(PPlusConnection);
							oWindow.WrappingQAGroup = this.GetWrappingQAGroup(PPlusConnection);
							
							DataAccessStatic.LoadWindowPKGeneratedQA(oWindow, m_oAppConfig);
						}
						else
						{
							throw new Exception("ERROR - no DB method? " + ePKDataMethod.ToString());
						}

						// Standards load only for catalog windows that are not sub-units. If
						// SeriesID, ProductTypeID, ShapeID and BaseProductTypeID are all positive,
						// the detailed overload is used. If any of them is zero or negative,
						// standards are fetched by WID alone.
						if (!oWindow.IsSubUnit && oWindow.ObjectType == WindowObjectTypes.Catalog)
						{
							StandardList oSL;
							if(oWindow.SeriesID > 0  && oWindow.ProductTypeID >0 && oWindow.ShapeID >0 && oWindow.BaseProductTypeID > 0)
							{
                                oSL = (StandardList)GetAllWindowStandards(WID, oWindow.SeriesID, oWindow.ProductTypeID, oWindow.ShapeID, oWindow.BaseProductTypeID,oWindow.ProductConfigurationID, PPlusConnection);
							}
							else
							{
								oSL = (StandardList)GetAllWindowStandards(WID, PPlusConnection);
							}
							
							// The list is assigned when the window already has standards or the
							// new list is non-empty. An empty list on a window with no standards
							// leaves the property unassigned.
							if (oWindow.StandardsCouldBeNull != null || oSL.Count > 0)
								oWindow.Standards = oSL;
						}

						if (oWindow.ObjectType == WindowObjectTypes.Catalog)
						{
							// m_oCachedGrilleGroup is passed by ref, so the loader can reuse or
							// replace the cached group across calls.
							oWindow.GrilleQuestionGroup = DataAccessStaticPublic.GetGrilleQuestionGroupFull(PPlusConnection, true, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator, ref m_oCachedGrilleGroup);
						}

						//2008/11 Apps No Longer on Wraps, 2010/03 Grille Patterns no longer on Wraps
						if (oWindow.ObjectType != WindowObjectTypes.Wrap)
						{
							//PBI 6214 - Hide inactive assignments
							oWindow.AllGrilleApps = DataAccessStatic.GetWindowGrilleApps(WID, m_iWSID, bUsePGDates, oKey, m_oAppConfig, m_eCurrentSchemaVersion, UsedProductGroupObjectFilterTypes, m_oPKDataCache, this, PPlusConnection, m_bEnableTranslator, m_oTranslator,true, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, m_ahPropertyBag, this.m_oProductGroupHelper, m_gClientID, m_sBizSegmentCode, this.ePKDataMethod, null, CentralizedProductFilterRules, this.m_NoPkDLLs);
							// Grille apps and patterns load for every object type except Wrap.
							// They use the same WSID, product-group settings and connection as the
							// window.
							oWindow.AllGrillePatterns = DataAccessStatic.GetWindowGrillePatterns(WID, m_iWSID, bUsePGDates, oKey, m_oAppConfig, m_eCurrentSchemaVersion, true, this, UsedProductGroupObjectFilterTypes, m_oPKDataCache, PPlusConnection, m_bEnableTranslator, m_oTranslator, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, m_ahPropertyBag, this.m_oProductGroupHelper, this.ProductGroups, m_gClientID, m_sBizSegmentCode, this.ePKDataMethod, null, CentralizedProductFilterRules, this.m_NoPkDLLs);
						}
						


						// 5/3/11 - it appears this should always be done, not just when m_oAppConfig is null, so we can't have a property function trying to
						// auto_fill this in Initialize()
						oWindow.InitializeWindow();
						
						// To make changes to the new cloned window...
						if (oWindow.ObjectType == WindowObjectTypes.Catalog)
						{
							// For catalog windows, product groups are reloaded after
							// InitializeWindow, then TrackQuestionChange is called.
							DataAccessStatic.LoadWindowProductGroups(oWindow, m_iWSID, bUsePGDates, oKey, UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, m_gClientID, m_sBizSegmentCode, CurrentBrandID, CentralizedProductFilterRules);
							oWindow.TrackQuestionChange();
						}
						
						// With no PK cache, or with windows excluded in the config, a clone goes
						// into the personal cache. Otherwise, outside cache creation and when
						// windows are not in the used exclusions, the miss is logged and counted
						// and a clone can enter the PK cache. While CreatingPKCache is set and a
						// PK cache exists, neither cache receives the window.
						if(PKCache == null || m_oAppConfig.PKCacheExclusion.Contains(PKDLLTypes.Window))
						{
							oCache.AddData(oWindow.Clone(), WID);
						}
						else if (!CreatingPKCache && m_oAppConfig != null && PKCache != null && !m_oPKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.Window))
						{
							//if this is not the creation of the PK Cache and we are supporting PK Cache, then we did not retrieve data from the cache, but should have
							
							DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Window, WID.ToString(), false, oWindow, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
						
							// A WindowLimit of zero or less keeps windows out of the PK cache, but
							// the miss is still counted below.
							if(m_oPKDataCache.WindowLimit > 0)
							{
								int MRUNumber = m_oPKDataCache.CurrentWindowMRUNumber;
                                PKCache.WindowCacheClass.Add(
									WID, new WindowCacheInfo(
									(AWindow)oWindow.Clone(), 
									System.Reflection.Assembly.GetAssembly(oWindow.GetType()),
									MRUNumber,WID, m_iCurrentBrandID
									)
								);
								DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.Window, WID.ToString(), oWindow, m_oAppConfig, m_iCurrentBrandID, MRUNumber);
								
								// The entry is registered in AllCachedWindows before
								// EvictLeastRecentlyUsedWindows runs, so the eviction pass sees
								// the new window alongside the existing ones.
								m_oPKDataCache.AllCachedWindows.Add(PKCache.WindowCacheClass[WID]);
								m_oPKDataCache.EvictLeastRecentlyUsedWindows();
							}
							
							m_oPKDataCache.WindowMisses++;
						}

					} // end using
				}
				else
				{
					// clone $WHATEVER from Cache found,
					oWindow = oWindow.Clone(false, this);
					// Cache hits are cloned with this instance passed in, and properties are
					// refilled on the copy, so the caller's changes never reach the cached object.
					DataAccessStatic.FillWindowProperties(oWindow, this);
				}
				
				// Initialize AFTER checking the Cache and things like EPP/Option License rules are setup
				oWindow.InitializeWindowAfterLoad();
				// Every clone handed to a cache was taken before InitializeWindowAfterLoad, so
				// cached copies go through it again on each retrieval.
				return oWindow;
			}

		}
        /// <summary>
        /// Loads the window through GetWindow and links it to the given window set only when
        /// SetParentWindowsetOnLoad is enabled. Because of the cast, windowSet must be an
        /// AWindowset or null.
        /// </summary>
        public object GetWindow(int WID, object windowSet)
		{
			AWindow win = (AWindow)GetWindow(WID);

			if (m_oAppConfig != null && m_oAppConfig.SetParentWindowsetOnLoad)
			{
				win.ParentWindowset = (AWindowset)windowSet;
			}
			return win;
		}
        /// <summary>
        /// A null templates falls back to the plain overload. Otherwise results are cached per WID
        /// and template object; WID 42 with a combo whose hash code is 7001 uses the key "42 7001".
        /// Both cache hits and misses return a clone with properties refilled.
        /// </summary>
        public object GetWindow(int WID, object windowSet, WindowTemplateCombo templates)
		{
			lock (m_sLocker)
			{
				if (templates == null)
					return GetWindow(WID, windowSet);

				string cacheKey = WID.ToString() + " " + templates.GetHashCode().ToString();
				AWindow win = (AWindow) this.m_TemplatedWindowCache.GetData(cacheKey);
				if (win == null)
				{
					bool bUsePGDates = m_oAppConfig != null && m_oAppConfig.UseProductGroupDates;
					ProductGroupKey oKey = bUsePGDates ? new ProductGroupKey() : null;

					win = (AWindow)GetWindow(WID);
					win.LoadFromTemplates(templates);

					DataAccessStatic.LoadWindowProductGroups(win, m_iWSID, bUsePGDates, oKey, UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, ProductGroups, m_gClientID, m_sBizSegmentCode, CurrentBrandID, CentralizedProductFilterRules);

					// The stored instance is the one with templates and product groups applied;
					// the clone taken next is what the caller receives.
					m_TemplatedWindowCache.AddData(win, cacheKey);
					win = (AWindow)win.Clone();
					DataAccessStatic.FillWindowProperties(win, this);
				}
				else
				{
					win = win.Clone(false, this);
					DataAccessStatic.FillWindowProperties(win, this);
				}

				if (m_oAppConfig != null && m_oAppConfig.SetParentWindowsetOnLoad)
				{
					win.ParentWindowset = (AWindowset)windowSet;
				}
				return win;
			}
		}
		#endregion
		#region GrillePattern

		public object GetGrillePattern(int GPI)
		{
			// Passes -1 as both WID and WSID, the same values GetGrilleApp(int) uses.
			return (GetGrillePattern(GPI, -1, -1));
		}

		public object GetGrillePattern(int GPI, int WID, int WSID)
		{
			// Loading runs under m_sLocker on an OnDemandConnection that is disposed after the
			// static loader returns. The instance's translator, product-group and cache settings
			// are all passed through.
			lock (m_sLocker)
			{
				AGrillePattern GrillPattern;
				using (OnDemandConnection conn = this.CreateOnDemandConnection())
				{

					GrillPattern = DataAccessStatic.GetGrillePattern(GPI, WID, WSID, m_oAppConfig, UsedProductGroupObjectFilterTypes, this, m_oPKDataCache, m_eCurrentSchemaVersion, true, conn, m_bEnableTranslator, m_oTranslator, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, m_ahPropertyBag, this.m_oProductGroupHelper, this.ProductGroups, m_gClientID, m_sBizSegmentCode, this.ePKDataMethod, null, CentralizedProductFilterRules);
				}
				return (GrillPattern);
			}
		}

        /// <summary>
        /// Unlike GetGrillePattern, question loading takes no lock and opens its own SqlConnection
        /// for this one call.
        /// </summary>
        public QuestionList GetGrillePatternQuestions(int GPI, int WID, int WSID)
		{
			bool bUsePGDates = m_oAppConfig != null && m_oAppConfig.UseProductGroupDates;
			ProductGroupKey oKey = bUsePGDates ? new ProductGroupKey() : null;

			using (SqlConnection conn = GetSQLConnection())
			{
				return (DataAccessStatic.GetGrillePatternQuestions(GPI, WID, WSID, bUsePGDates, oKey, conn, true, UsedProductGroupObjectFilterTypes, m_bEnableTranslator, m_oTranslator, m_oProductGroupHelper, ProductGroups, m_gClientID, m_sBizSegmentCode, m_eCurrentSchemaVersion, null));
			}
		}

		#region V. Moniker/Class

		/// <summary>
		/// With m_NoPkDLLs set, a bare clsGrillePattern is returned. Otherwise the factory creates
		/// a "grillepattern" object keyed by the GPI text and moniker, for the current brand.
		/// </summary>
		public object GetGrillePatternClass(int GPI, string monikeranddll)
		{
			if (m_NoPkDLLs)
			{
				return (new clsGrillePattern());
			}

			return moClassFactory.GetObject("grillepattern", GPI.ToString(), monikeranddll, this.m_iCurrentBrandID);
		}



		#endregion

		#endregion
		#region GrilleApps
		/// <summary>
		/// Follows the same pattern as GetGrillePattern: it runs under the lock on a disposable
		/// on-demand connection, and the static loader does the work.
		/// </summary>
		public object GetGrilleApp(int GAI, int WID, int WSID)
		{
			lock (m_sLocker)
			{
				AGrilleApp GrilleApp;
				using (OnDemandConnection conn = this.CreateOnDemandConnection())
				{

					GrilleApp = DataAccessStatic.GetGrilleApp(GAI, WID, WSID, m_oAppConfig, UsedProductGroupObjectFilterTypes, m_oPKDataCache, this, m_eCurrentSchemaVersion, conn, m_bEnableTranslator, m_oTranslator, this.m_oProductGroupHelper, m_gClientID, m_sBizSegmentCode, ePKDataMethod, true, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, m_ahPropertyBag, null, CentralizedProductFilterRules);
				}
				return (GrilleApp);
			}
		}

		public object GetGrilleApp(int GAI)
		{
			return (GetGrilleApp(GAI, -1, -1));
		}

		/// <summary>
		/// Marked obsolete with error set to true, so any call site fails to compile; the body does
		/// nothing.
		/// </summary>
		[Obsolete("This has never worked correctly, or not worked correctly in recent history", true)]
        public void GetGrillePatternToQuestionEntry(int GPI, QuestionList alQuestions)
		{
		}

        [Obsolete("This has never worked correctly, or not worked correctly in recent history", true)]
        public void GetGrilleAppToQuestionEntry(int GAI, QuestionList alQuestions)
        {
        }

        /// <summary>
        /// Loads grille app questions without the lock, on a connection of its own, with
        /// FilteringTypes.None as the filtering mode.
        /// </summary>
        public QuestionList GetGrilleAppQuestions(int GAI, int WID, int WSID)
		{
			bool bUsePGDates = m_oAppConfig != null && m_oAppConfig.UseProductGroupDates;
			ProductGroupKey oKey = bUsePGDates ? new ProductGroupKey() : null;

			using (SqlConnection conn = GetSQLConnection())
			{
				return (DataAccessStatic.GetGrilleAppQuestions(GAI, WID, WSID, bUsePGDates, oKey, conn, UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, m_gClientID, m_sBizSegmentCode, ProductGroups, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator, true, null, null, FilteringTypes.None));
			}	
		}

		#region V. Moniker/Class

		/// <summary>
		/// Uses the same factory pattern as the other class getters, with "grilleapp" as the
		/// category.
		/// </summary>
		public object GetGrilleAppClass(int GAI, string monikeranddll)
		{
			
			if (m_NoPkDLLs)
			{
				return (new clsGrilleApp());
			}
			
			return moClassFactory.GetObject("grilleapp", GAI.ToString(), monikeranddll, this.m_iCurrentBrandID);
		}

		

		#endregion
		#endregion

        #region Getting Window Sets

        /// <summary>
        /// Defaults to skipping the product-filter check.
        /// </summary>
        public object GetWindowSet(int WSID)
        {
            return GetWindowSet(WSID, false);
        }

        /// <summary>
        /// With checkProductFilters set and client info present, a filtered WSID raises
        /// FilteredWindowsetException naming the set, before any cache or database work. Otherwise
        /// the set comes from the PK cache, then m_WindowSetCache, then the database. Cache hits
        /// are cloned and refilled before use.
        /// </summary>
        public object GetWindowSet(int WSID, bool checkProductFilters)
        {
            lock (m_sLocker)
            {
                if (checkProductFilters && oClientInfo != null && GetFilteredWindowSetIDs().Contains(WSID))
                {
                    //If we reached this point then we know the Window Set is filtered
                    string fullName = GetWindowSetFullName(WSID);
                    throw new FilteredWindowsetException(String.Format(Strings.WindowSetHidden, fullName, WSID));
                }
                PKCachedData PKCache = GetPKDataCache();

                AWindowset oWindowSet = null;
                // A PK cache hit clones the cached set and logs the hit. No MRU number or hit
                // counter is updated for window sets.
                if (!CreatingPKCache && PKCache != null && PKCache.WindowSetCacheClass.ContainsKey(WSID))
                {
                    AWindowset fromCache = PKCache.WindowSetCacheClass[WSID];

                    oWindowSet = fromCache.Clone(this);
                    FillWindowSetProperties(oWindowSet);

                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.WindowSet, WSID.ToString(), true, fromCache, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                }
                else
                {
                    if (m_WindowSetCache == null)
                    {
                        // On first use the cache is created and the lookup is skipped, since a new
                        // cache holds nothing.
                        m_WindowSetCache = new ZALDETIACacheGeneric<int, AWindowset>();
                    }
                    else
                    {
                        AWindowset found = m_WindowSetCache.GetData(WSID);
                        if (found != null)
                        {
                            oWindowSet = found.Clone(this);  //Return a duplicate because a Window Set will be tied to one window
                            FillWindowSetProperties(oWindowSet);
                        }
                    }
                    if (oWindowSet == null)
                    {
                        // Columns are added per schema. A Dec2015To2016 schema reads the base nine
                        // columns, the six Oct2005To2008 columns and FlankerCallSizeAvailability.
                        // The readers below check the same versions before touching these columns.
                        string sSQLWS = "select Moniker, DISPNAME, NAME, TreeID, Facing, Stackable, KeepGrowVisible, CenterStack, MullsDefineStandard"; // 4/17/2014 - MullsDefineStandard returns null in PG mode; but it shouldn't ever be NULL in the DB, but if there are lost transactions...
                        if (m_eCurrentSchemaVersion >= SchemaVersions.Oct2005To2008)
                        {
                            sSQLWS += ", ShapeID, ProductTypeID, SeriesID, ProductConfigurationID, BaseProductTypeID, ObjectTypeID";
                        }
                        if (m_eCurrentSchemaVersion >= SchemaVersions.Dec2015To2016)
                        {
                            sSQLWS += ", FlankerCallSizeAvailability";
                        }
                        sSQLWS += " from windowsets  with (NOLOCK) where windowsetid = @WindowSetID";

                        using (SqlConnection conn = this.GetSQLConnection())
                        {

                            DataSet dsWS = new DataSet();
                            using (SqlCommand cmd = new SqlCommand(sSQLWS, conn))
                            {
                                SqlParameter wsParam = new SqlParameter("@WindowSetID", SqlDbType.Int);
                                wsParam.Value = WSID;
                                cmd.Parameters.Add(wsParam);
                                using (SqlDataAdapter daWS = new SqlDataAdapter(cmd))
                                {
                                    daWS.Fill(dsWS, "WindowSet");
                                }
                            }
                            // If no row matches, oWindowSet stays null and the method returns
                            // null, but m_iWSID is still set to this WSID.
                            if (dsWS.Tables[0].Rows.Count > 0)
                            {

                                DataRow dr = dsWS.Tables[0].Rows[0];
                                string sMonikerToLoad = (string)dr["Moniker"];
                                oWindowSet = (AWindowset)GetWindowSetClass(WSID, sMonikerToLoad);
                                oWindowSet.Moniker = sMonikerToLoad;
                                oWindowSet.ID = System.Guid.NewGuid();
                                oWindowSet.WSID = WSID;

                                FillWindowSetProperties(oWindowSet);

                                if (PKCache != null)
                                {
                                    // A database load is logged as a miss only when a PK cache
                                    // exists.
                                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.WindowSet, WSID.ToString(), false, oWindowSet, m_oAppConfig, CreatingPKCache, m_iCurrentBrandID, m_oPKDataCache.PKCacheUsedExclusions);
                                }

                                // Display name and name pass through the translator, keyed by the
                                // WSID and the column name, when translation is enabled.
                                oWindowSet.DisplayName = DataAccessStatic.Translate(dr["DISPNAME"].ToString(), TranslationTables.PPlusWindowSet, oWindowSet.WSID.ToString(), "DispName", m_bEnableTranslator, m_oTranslator);
                                oWindowSet.Name = DataAccessStatic.Translate(dr["Name"].ToString(), TranslationTables.PPlusWindowSet, oWindowSet.WSID.ToString(), "Name", m_bEnableTranslator, m_oTranslator);
                                // TreeID, ShapeID, ProductTypeID, SeriesID and BaseProductTypeID
                                // are unboxed with direct int casts, so those columns must hold
                                // int values. ProductConfigurationID and ObjectTypeID go through
                                // Convert instead.
                                oWindowSet.TreeID = (int)dr["TreeID"];
                                if (m_eCurrentSchemaVersion >= SchemaVersions.Oct2005To2008)
                                {
                                    object val = dr["ProductConfigurationID"];
                                    if (val != System.DBNull.Value)
                                        oWindowSet.ProductConfiguration = (ProductConfigurations)System.Convert.ToInt32(val);

                                    val = dr["ShapeID"];
                                    if (val != System.DBNull.Value)
                                        oWindowSet.Shape = (WindowTypes)(int)val;

                                    val = dr["ProductTypeID"];
                                    if (val != System.DBNull.Value)
                                        oWindowSet.ProductType = (ProductTypes)(int)val;

                                    val = dr["SeriesID"];
                                    if (val != System.DBNull.Value)
                                        oWindowSet.SeriesID = (int)val;

                                    val = dr["BaseProductTypeID"];
                                    if (val != System.DBNull.Value)
                                        oWindowSet.BaseProductType = (ProductTypes)(int)val;

                                    val = dr["ObjectTypeID"];
                                    if (val != System.DBNull.Value)
                                        oWindowSet.ObjectType = (WindowObjectTypes)Convert.ToInt32(val);

                                }
                                oWindowSet.Facing = (FacingTypes)dr["Facing"];
                                //Added this so every windowset would have this property set, default answer as shown (because rarely we need to show the question) 6/21/2012
                                oWindowSet.FacingAnsweredBy = oWindowSet.Facing == FacingTypes.Both ? AnsweredBy.Rule : AnsweredBy.Initialization;
                                // Integer flag columns become booleans: zero is false and any
                                // other value is true.
                                oWindowSet.Stackable = Convert.ToBoolean((int)dr["Stackable"]);
                                oWindowSet.KeepGrowVisible = Convert.ToBoolean((int)dr["KeepGrowVisible"]);
                                oWindowSet.AllowCenterStack = Convert.ToBoolean((int)dr["CenterStack"]);
                                if (m_eCurrentSchemaVersion >= SchemaVersions.Dec2015To2016 && dr["FlankerCallSizeAvailability"] != DBNull.Value)
                                {
                                    oWindowSet.FlankerCallSizeAvailability = (FlankerCallSizeAvailability)Convert.ToByte(dr["FlankerCallSizeAvailability"]);
                                }

                                if (oWindowSet.ObjectType == WindowObjectTypes.Catalog)
                                {
                                    // Tree info, standards and the stackable check run only for
                                    // catalog sets. A stackable set with zero inclusions is made
                                    // non-stackable; Stackable 1 with no inclusion rows yields
                                    // false.
                                    DataAccessStatic.SetWindowsetParentTreeInfo(oWindowSet, null, m_eCurrentSchemaVersion, conn);
                                    oWindowSet.Standards = (StandardList)GetAllWindowSetStandards(WSID, (ZALDETIAArrayList)null, conn);

                                    // Don't allow stackable = true and no stacking combination
                                    if (oWindowSet.Stackable)
                                        oWindowSet.Stackable = GetWindowSetInclusionCount(WSID, conn) != 0;
                                }

                                // The associated window is read only when product-group dates are
                                // enabled, the schema is Jul2009To2010 or later, and the set is a
                                // catalog. ExecuteScalar returns the WID from the first row; a
                                // missing or DBNull result leaves AssociatedWID unset.
                                if (m_oAppConfig != null && m_oAppConfig.UseProductGroupDates && m_eCurrentSchemaVersion >= SchemaVersions.Jul2009To2010 && oWindowSet.ObjectType == WindowObjectTypes.Catalog)
                                {
                                    #region AssociatedWindow
                                    sSQLWS = "select WID from WindowsToWindowSets with (NOLOCK) where WSID = @WindowSetID";

                                    using (SqlCommand cmd = new SqlCommand(sSQLWS, conn))
                                    {
                                        SqlParameter wsParam = new SqlParameter("@WindowSetID", SqlDbType.Int);
                                        wsParam.Value = WSID;
                                        cmd.Parameters.Add(wsParam);
                                        object oWID = cmd.ExecuteScalar();
                                        if (oWID != DBNull.Value && oWID != null)
                                        {
                                            oWindowSet.AssociatedWID = (int)oWID;
                                        }
                                    }
                                    #endregion
                                }
                                #region MullsDefineStandard

                                // Any exception while reading or converting MullsDefineStandard is
                                // swallowed, and the property keeps its prior value.
                                try
                                {
                                    if (dr["MullsDefineStandard"] != System.DBNull.Value)
                                        oWindowSet.MullsDefineStandard = System.Convert.ToBoolean((int)dr["MullsDefineStandard"]);// Bug#5152
                                }
                                catch
                                {
                                    //not sure if this really exists for everyone yet
                                }
                                #endregion

                                // As in GetWindow, ePKDataMethod decides between database-loaded
                                // dimensions, layout questions and system settings, or generated
                                // QA. Other values throw.
                                if (ePKDataMethod == PKDataMethods.Database)
                                {
                                    // Dimensions
                                    Dimensions oDimensions = GetWindowSetDimensions(oWindowSet.WSID, conn);
                                    oWindowSet.Dimensions = oDimensions;

                                    oWindowSet.LayoutQuestions = DataAccessStatic.GetWindowSetLayoutQuestions(oWindowSet.WSID, m_eCurrentSchemaVersion, true, null, m_bEnableTranslator, m_oTranslator, conn, m_oAppConfig);

                                    oWindowSet.SystemSettings = GetWindowSetSystemSettings(WSID, conn);
                                }
                                else if (ePKDataMethod == PKDataMethods.PKGenerated)
                                {
                                    DataAccessStatic.LoadWindowsetPKGeneratedQA(oWindowSet, m_oAppConfig);

                                }
                                else
                                {
                                    throw new Exception("ERROR - no DB method? " + ePKDataMethod.ToString());
                                }

                                // Template merging receives GetWindowSet as a delegate, so it can
                                // load other window sets re-entrantly under the same lock. Those
                                // nested calls also write m_iWSID, and the final assignment below
                                // resets it to this WSID.
                                DataAccessStatic.MergeWithTemplateWindowSets(conn, true, oWindowSet, WSID, m_eCurrentSchemaVersion, new DataAccessStatic.GetWindowSet(this.GetWindowSet));

                                if (oWindowSet.ObjectType == WindowObjectTypes.Catalog)
                                {
                                    oWindowSet.GrilleQuestionGroup = DataAccessStaticPublic.GetGrilleQuestionGroupFull(conn, true, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator, ref m_oCachedGrilleGroup);
                                }
                                
                                // The cached copy is taken before the alternate description,
                                // product groups and wrap initialization below. Those steps are
                                // applied again to every returned set, whether it came from a
                                // cache or not.
                                m_WindowSetCache.AddData(oWindowSet.Clone(), WSID);
                            }
                        }
                    }
                }
                // For catalog sets, a non-null client-specific alternate description replaces
                // DisplayName.
                if (oWindowSet != null && oWindowSet.ObjectType == WindowObjectTypes.Catalog)
                {
                    using (var conn = this.CreateOnDemandConnection())
                    {
                        String alt = DataAccessStatic.GetWindowSetAltDescription(m_gClientID, WSID, conn, m_eCurrentSchemaVersion, null, m_oCache, m_oCacheSettings);

                        if (alt != null)
                        {
                            oWindowSet.DisplayName = alt;
                        }
                    }

                    DataAccessStatic.LoadWindowSetProductGroups(oWindowSet, m_oAppConfig != null && m_oAppConfig.UseProductGroupDates, UsedProductGroupObjectFilterTypes, m_oProductGroupHelper, this.ProductGroups, m_gClientID, m_sBizSegmentCode, CentralizedProductFilterRules);
                    
                    // Errors from InitializeWrap go to the PK error handler and are rethrown only
                    // when it reports them as unhandled.
                    try
                    {
                        oWindowSet.InitializeWrap();
                    }
                    catch (Exception e)
                    {
                        if (!ZALDETIA.PKError.clsPKError.HandleError(e))
                        {
                            throw;
                        }
                    }
                    
                }
                // Recording the WSID here gives later window, dimension and product-group loads
                // their window-set context.
                m_iWSID = WSID;
                return oWindowSet;
            }
        }

        /// <summary>
        /// The filtered set is built once per instance from the client, user, web context and
        /// filter rules, then reused. It is only rebuilt while the field is null.
        /// </summary>
        public HashSet<int> GetFilteredWindowSetIDs()
        {
            if (m_FilteredWindowSetsCache == null)
            {
                using (var conn = this.CreateOnDemandConnection())
                {
                    m_FilteredWindowSetsCache = DataAccessStatic.GetFilteredWindowsets(conn, null, oClientInfo, oUser, m_eWebContext, m_eCurrentSchemaVersion, m_oCache, m_oCacheSettings, CentralizedProductFilterRules);
                }
            }
            return m_FilteredWindowSetsCache;
        }
		#endregion


        #region getting seriesNames
        /// <summary>
        /// Opens a connection just for this lookup; the private overload runs on a connection the
        /// caller already holds.
        /// </summary>
        public string GetSeriesNameFromID(int seriesID)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return GetSeriesNameFromID(seriesID, conn);
            }
        }

        /// <summary>
        /// Returns the BackendName of the Templates row with Type 1 and this ID. It returns an
        /// empty string when no row matches or the value is DBNull, and only the first row is read.
        /// </summary>
        private string GetSeriesNameFromID(int seriesID, SqlConnection pplusConn)
        {
            string retVal = string.Empty;

            string sSQLSeries = "SELECT BackendName FROM Templates WHERE [Type] = 1 AND ID = @SeriesID";
            using (SqlCommand seriesCmd = new SqlCommand(sSQLSeries, pplusConn))
            {
                seriesCmd.Parameters.AddWithValue("@SeriesID", seriesID);
                using (IDataReader rdr = seriesCmd.ExecuteReader())
                {
                    if (rdr.Read())
                    {
                        object o = rdr["BackendName"];
                        if (o != System.DBNull.Value)
                            retVal = (string)o;
                    }
                }
            }

            return retVal;
        }
        #endregion

        #endregion

    }
}
