/*
 * Loads and builds the window, grille, mull, parametric and setting objects that the local data
 * access layer hands to callers, reading from the database connection and from several layers of
 * cache. Most public methods take the shared m_oLocker lock, bracket their work with a debug trace
 * start and end, and either delegate to DataAccessStatic or run their own SQL. Object instances
 * come from moClassFactory, keyed by a type string, an id and the current brand id. Cached objects
 * are kept as templates and callers receive clones, with session state reapplied through the
 * FillWindowProperties or FillParametricProperties helpers.
 */
namespace WeltaRia.Data
{
    using TormeVex;
    using WeltaRia.Grille;
    using TormeVex.ProductGroups;
    using ZALDETIA.LocalDataAccess;
    using WeltaRia;
    using System;
    using System.Collections;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Xml.Schema;

    public partial class LocalDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Passes the connection, the current schema version, the general cache and its
        /// time-to-live settings to the static lookup, so results follow the same caching rules as
        /// other cached lookups.
        /// </summary>
        public AttributesTableFormat GetAttributeTableFormat(AttributesTableType attributesTableType, int groupId) => 
            DataAccessStatic.GetAttributeTableFormat(this.pplusConn, attributesTableType, groupId, this.CurrentSchemaVersion, this.m_oCache, this.m_oCacheSettings);

        /// <summary>
        /// Builds a new grille engine from the class factory on every call and copies this
        /// session's configuration, security XML, user, client info, library object, performance
        /// list and property bag onto it. RemoteMode is set to false because the engine is being
        /// served through local data access.
        /// </summary>
        public object GetGrilleEngine()
        {
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetGrilleEngine");
                AGrilleEngine generalObject = this.GetGrilleEngineClass();
                generalObject.ParadigmPlusAppConfig = this.m_oAppConfig;
                generalObject.RemoteMode = false;
                generalObject.DebugMode = this.debugmode;
                generalObject.ConfigNameValues = this.cnvList;
                generalObject.UserSecurityXML = this.sSecurityXML;
                generalObject.UserObject = this.oUser;
                generalObject.clientInfo = this.oClientInfo;
                generalObject.LibraryObject = this.GetLibraryClass();
                generalObject.paradigmPerformanceList = this.ppl;
                generalObject.PropertyBag = this.m_ahPropertyBag;
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return generalObject;
            }
        }

        /// <summary>
        /// Does nothing when the combo already reports Loaded, so repeated calls do not query
        /// again; only the fill itself runs under the lock.
        /// </summary>
        public void FillWindowTemplateCombo(WindowTemplateCombo wtc)
        {
            if (!wtc.Loaded)
            {
                lock (this.m_oLocker)
                {
                    DataAccessStatic.FillWindowTemplateCombo(wtc, this.pplusConn, false, this.m_eCurrentSchemaVersion);
                }
            }
        }

        /// <summary>
        /// Resolves a window in three stages: the per-brand PK data cache, then the in-memory
        /// oCache, then a fresh build from the database or from the generated DLL path. Whatever
        /// the source, the caller gets a clone, so the cached template is never handed out
        /// directly. Each object that is newly built gets a new ID Guid. The method then runs
        /// InitializeWindowAfterLoad on the result before returning it.
        /// </summary>
        public object GetWindow(int WID)
        {
            object generalObject;
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetWindow");
                // When product group dates are enabled, an empty ProductGroupKey is passed to
                // every product group loader below; when they are disabled, null is passed.
                bool productGroupDates = (this.m_oAppConfig != null) && this.m_oAppConfig.UseProductGroupDates;
                ProductGroupKey wpgDate = productGroupDates ? new ProductGroupKey() : null;
                PKCachedData pKDataCache = DataAccessStatic.GetPKDataCache(this.m_oPKDataCache, this.m_iCurrentBrandID);
                AWindow window = null;
                // The PK cache is ignored while it is itself being created, so a window built
                // during cache creation is never read back from a half-built cache.
                if (!this.CreatingPKCache && ((pKDataCache != null) && pKDataCache.WindowCacheClass.ContainsKey(WID)))
                {
                    window = pKDataCache.WindowCacheClass[WID].Window;
                    // Stamps the hit entry with the cache's current MRU counter, the same counter
                    // given to new entries when they are added below, so eviction of least
                    // recently used windows sees this entry as recent.
                    pKDataCache.WindowCacheClass[WID].MRUNumber = this.m_oPKDataCache.CurrentWindowMRUNumber;
                    this.m_oPKDataCache.WindowHits++;
                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Window, WID.ToString(), true, window, this.m_oAppConfig, this.CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions, pKDataCache.WindowCacheClass[WID].MRUNumber);
                }
                else if (pKDataCache != null)
                {
                    // oCache is created lazily, but only on this branch, where a PK cache exists
                    // and missed.
                    if (this.oCache == null)
                    {
                        this.oCache = new ZALDETIACache();
                    }
                }
                // A window taken from the PK cache still needs this session's properties and
                // product groups applied. It then falls through to the clone step at the end,
                // because it is not null.
                if (window != null)
                {
                    DataAccessStatic.FillWindowProperties(window, this);
                    DataAccessStatic.LoadWindowProductGroups(window, this.m_iWSID, productGroupDates, wpgDate, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, this.m_gClientID, this.m_sBizSegmentCode, this.CurrentBrandID, this.CentralizedProductFilterRules);
                }
                else
                {
                    // Reaches here both when the PK cache missed and when there is no PK cache; a
                    // null result means the window must be built from scratch below.
                    window = (AWindow) this.oCache.GetData(WID);
                }
                if (window == null)
                {
                    if (this.ePKDataMethod == PKDataMethods.DB)
                    {
                        // The ObjectTypeID column is added only for schema Version_Six or later.
                        // Older schemas do not select it, so the window keeps its default
                        // ObjectType.
                        string windowsSql = "select Moniker, WrapID";
                        if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version_Six)
                        {
                            windowsSql = windowsSql + ", ObjectTypeID";
                        }
                        // For WID 42 the finished query is "select Moniker, WrapID, ObjectTypeID
                        // from windows where windowid = 42" on a Version_Six or later schema.
                        windowsSql = windowsSql + " from windows where windowid = " + WID.ToString();
                        using (DbCommand comm = DBFactory.GetCommand(this.m_ProviderType, windowsSql, this.pplusConn))
                        {
                            comm.CommandType = CommandType.Text;
                            using (DbDataAdapter adapter = DBFactory.GetDataAdapter(this.m_ProviderType, comm))
                            {
                                DataSet resultSet = new DataSet();
                                adapter.Fill(resultSet);
                                if (resultSet.Tables[0].Rows.Count < 1)
                                {
                                    // A WID with no windows row is an error here, not a null
                                    // return.
                                    throw new ApplicationException("No window record exists for WID " + WID.ToString());
                                }
                                DataRow row = resultSet.Tables[0].Rows[0];
                                string moniker = (string) row["Moniker"];
                                // The moniker read from the row picks the class the factory
                                // instantiates, and it is also copied onto the window.
                                window = (AWindow) this.GetWindowClass(WID, moniker);
                                window.Moniker = moniker;
                                window.WID = WID;
                                window.ID = Guid.NewGuid();
                                DataAccessStatic.FillWindowProperties(window, this);
                                object val = row["WrapID"];
                                // A null WrapID leaves the window's existing WrapID value
                                // untouched.
                                if (val != DBNull.Value)
                                {
                                    window.WrapID = Convert.ToInt32(val);
                                }
                                if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version_Six)
                                {
                                    val = row["ObjectTypeID"];
                                    if (val != DBNull.Value)
                                    {
                                        window.ObjectType = (WindowObjectTypes) Convert.ToInt32(val);
                                    }
                                }
                                // The database path loads the dimension group, the wrapping QA
                                // group, the questions, the per-window system settings and the
                                // dimensions, in that order.
                                window.DimensionGroup = this.GetWindowDimensionGroup();
                                window.WrappingQAGroup = this.GetWrappingQAGroup();
                                this.LoadWindowQuestions(window);
                                window.SystemSettings = this.GetWindowSystemSettings(WID);
                                this.LoadWindowDimensions(window);
                            }
                        }
                    }
                    else if (this.ePKDataMethod == PKDataMethods.DLL)
                    {
                        // The DLL path has no windows row to read, so the moniker is built from a
                        // fixed prefix followed by the WID. WrapID and ObjectType are not read
                        // from a row on this path, and the questions come from the PK-generated QA
                        // instead of LoadWindowQuestions.
                        string moniker2 = @"com.asicode://paradigmplus//Window//" + WID.ToString();
                        window = (AWindow) this.GetWindowClass(WID, moniker2);
                        window.Moniker = moniker2;
                        window.WID = WID;
                        window.ID = Guid.NewGuid();
                        DataAccessStatic.FillWindowProperties(window, this);
                        window.DimensionGroup = this.GetWindowDimensionGroup();
                        window.WrappingQAGroup = this.GetWrappingQAGroup();
                        DataAccessStatic.LoadWindowPKGeneratedQA(window, this.m_oAppConfig);
                    }
                    else
                    {
                        // Any PKDataMethods value other than DB or DLL stops the load here.
                        throw new Exception("ERROR - no DB method? " + this.ePKDataMethod.ToString());
                    }
                    if (!window.IsSubUnit && (window.ObjectType == WindowObjectTypes.ParadigmWindow))
                    {
                        // The detailed standards overload is used only when SeriesID,
                        // ProductTypeID, ShapeID and BaseProductTypeID are all positive. If any
                        // one of them is zero or negative, only the WID is used to look up
                        // standards.
                        StandardList windowStandards = (window.SeriesID > 0) && ((window.ProductTypeID > 0) && ((window.ShapeID > 0) && (window.BaseProductTypeID > 0))) ? ((StandardList) this.GetAllWindowStandards(WID, window.SeriesID, window.ProductTypeID, window.ShapeID, window.BaseProductTypeID, window.ProductConfigurationID)) : ((StandardList) this.GetAllWindowStandards(WID));
                        // Standards are assigned when StandardsCouldBeNull is non-null or when at
                        // least one standard was found. Otherwise the window's Standards property
                        // is left as it was.
                        if ((window.StandardsCouldBeNull != null) || (windowStandards.Count > 0))
                        {
                            window.Standards = windowStandards;
                        }
                    }
                    if (window.ObjectType == WindowObjectTypes.ParadigmWindow)
                    {
                        // The grille question group is passed by ref with m_oCachedGrilleGroup, so
                        // the static helper can reuse or fill that field across calls.
                        window.GrilleQuestionGroup = DataAccessStaticPublic.GetGrilleQuestionGroupFull(this.pplusConn, false, this.m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oTranslator, ref this.m_oCachedGrilleGroup);
                    }
                    // Grille apps and grille patterns are loaded for every object type except
                    // ParadigmDefaults.
                    if (window.ObjectType != WindowObjectTypes.ParadigmDefaults)
                    {
                        window.AllGrilleApps = DataAccessStatic.GetWindowGrilleApps(WID, this.m_iWSID, productGroupDates, wpgDate, this.m_oAppConfig, this.m_eCurrentSchemaVersion, this.UsedProductGroupObjectFilterTypes, this.m_oPKDataCache, this, this.pplusConn, this.m_bEnableTranslator, this.m_oTranslator, false, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, this.m_ahPropertyBag, this.m_oProductGroupHelper, this.m_gClientID, this.m_sBizSegmentCode, this.ePKDataMethod, new DataProviderType?(this.m_ProviderType), this.CentralizedProductFilterRules, false);
                        window.AllGrillePatterns = DataAccessStatic.GetWindowGrillePatterns(WID, this.m_iWSID, productGroupDates, wpgDate, this.m_oAppConfig, this.m_eCurrentSchemaVersion, false, this, this.UsedProductGroupObjectFilterTypes, this.m_oPKDataCache, this.pplusConn, this.m_bEnableTranslator, this.m_oTranslator, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, this.m_ahPropertyBag, this.m_oProductGroupHelper, this.ProductGroups, this.m_gClientID, this.m_sBizSegmentCode, this.ePKDataMethod, new DataProviderType?(this.m_ProviderType), this.CentralizedProductFilterRules, false);
                    }
                    // InitializeWindow runs after standards and grille data are in place and
                    // before product groups are loaded and question-change tracking starts.
                    window.InitializeWindow();
                    if (window.ObjectType == WindowObjectTypes.ParadigmWindow)
                    {
                        DataAccessStatic.LoadWindowProductGroups(window, this.m_iWSID, productGroupDates, wpgDate, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, this.m_gClientID, this.m_sBizSegmentCode, this.CurrentBrandID, this.CentralizedProductFilterRules);
                        window.TrackQuestionChange();
                    }
                    // With no PK cache, or when the configuration excludes windows from it, a
                    // clone goes into the session-level oCache instead. The built instance stays
                    // with the caller.
                    if ((pKDataCache == null) || this.m_oAppConfig.PKCacheExclusion.Contains(PKDLLTypes.Window))
                    {
                        this.oCache.AddData(window.Clone(), WID);
                    }
                    else if (!this.CreatingPKCache && ((this.m_oAppConfig != null) && ((pKDataCache != null) && !this.m_oPKDataCache.PKCacheUsedExclusions.Contains(PKDLLTypes.Window))))
                    {
                        DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Window, WID.ToString(), false, window, this.m_oAppConfig, this.CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                        // A miss is logged and counted whenever this branch runs, but the window
                        // is stored in the PK cache only when WindowLimit is positive. A limit of
                        // zero turns off storing without turning off the miss counter.
                        if (this.m_oPKDataCache.WindowLimit > 0)
                        {
                            int MRUNmbr = this.m_oPKDataCache.CurrentWindowMRUNumber;
                            // The entry keeps a clone, the assembly that defines the window's
                            // concrete type, the MRU number, the WID and the brand id.
                            pKDataCache.WindowCacheClass.Add(WID, new WindowCacheInfo(window.Clone() as AWindow, Assembly.GetAssembly(window.GetType()), MRUNmbr, WID, this.m_iCurrentBrandID));
                            DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.Window, WID.ToString(), window, this.m_oAppConfig, this.m_iCurrentBrandID, MRUNmbr);
                            // Adds the new entry to the cross-brand AllCachedWindows list before
                            // eviction runs, so the newly added window is counted against the
                            // limit.
                            this.m_oPKDataCache.AllCachedWindows.Add(pKDataCache.WindowCacheClass[WID]);
                            this.m_oPKDataCache.EvictLeastRecentlyUsedWindows();
                        }
                        this.m_oPKDataCache.WindowMisses++;
                    }
                }
                else
                {
                    // Clone(false, this) gives the caller its own copy bound to this data access
                    // object, and the session properties are then applied to that copy.
                    window = window.Clone(false, this);
                    DataAccessStatic.FillWindowProperties(window, this);
                }
                window.InitializeWindowAfterLoad();
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                generalObject = window;
            }
            return generalObject;
        }

        /// <summary>
        /// Delegates to the single-argument load and sets ParentWindowset only when the
        /// configuration asks for it. The windowSet argument is cast to AWindowset, so it must be
        /// of that type when the setting is on.
        /// </summary>
        public object GetWindow(int WID, object windowSet)
        {
            AWindow window = (AWindow) this.GetWindow(WID);
            if ((this.m_oAppConfig != null) && this.m_oAppConfig.SetParentWindowsetOnLoad)
            {
                window.ParentWindowset = (AWindowset) windowSet;
            }
            return window;
        }

        /// <summary>
        /// With no templates, this is the same as the two-argument overload. With templates, the
        /// window with templates applied is cached per WID and template object. The nested
        /// GetWindow calls take m_oLocker again on the same thread, which C# lock allows.
        /// </summary>
        public object GetWindow(int WID, object windowSet, WindowTemplateCombo templates)
        {
            AWindow window;
            lock (this.m_oLocker)
            {
                if (templates == null)
                {
                    window = (AWindow) this.GetWindow(WID, windowSet);
                }
                else
                {
                    // The key joins the WID and the template object's hash code with a space. For
                    // example, WID 42 and hash code 1234 give the key "42 1234", so a different
                    // template object for the same window gets its own entry.
                    string key = WID.ToString() + " " + templates.GetHashCode().ToString();
                    window = this.m_TemplatedWindowCache.GetData(key);
                    if (window == null)
                    {
                        bool productGroupDates = (this.m_oAppConfig != null) && this.m_oAppConfig.UseProductGroupDates;
                        ProductGroupKey wpgDate = productGroupDates ? new ProductGroupKey() : null;
                        window = (AWindow) this.GetWindow(WID);
                        // Templates are applied to a fresh window, and product groups are then
                        // reloaded, because applying templates comes after the product group load
                        // done inside GetWindow.
                        window.LoadFromTemplates(templates);
                        DataAccessStatic.LoadWindowProductGroups(window, this.m_iWSID, productGroupDates, wpgDate, this.UsedProductGroupObjectFilterTypes, this.m_oProductGroupHelper, this.ProductGroups, this.m_gClientID, this.m_sBizSegmentCode, this.CurrentBrandID, this.CentralizedProductFilterRules);
                        // The cache keeps the templated instance and the caller gets a clone with
                        // session properties applied, matching the plain window path.
                        this.m_TemplatedWindowCache.AddData(window, key);
                        window = (AWindow) window.Clone();
                        DataAccessStatic.FillWindowProperties(window, this);
                    }
                    else
                    {
                        window = window.Clone(false, this);
                        DataAccessStatic.FillWindowProperties(window, this);
                    }
                    if ((this.m_oAppConfig != null) && this.m_oAppConfig.SetParentWindowsetOnLoad)
                    {
                        window.ParentWindowset = (AWindowset) windowSet;
                    }
                }
            }
            return window;
        }

        /// <summary>
        /// Wraps the shared connection in an OnDemandConnection before handing it, together with
        /// all the session state the static loader needs, to DataAccessStatic.GetGrillePattern.
        /// </summary>
        public object GetGrillePattern(int GPI, int WID, int WSID)
        {
            object generalObject;
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetGrillePattern");
                OnDemandConnection connection = new OnDemandConnection(this.pplusConn);
                generalObject = DataAccessStatic.GetGrillePattern(GPI, WID, WSID, this.m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this, this.m_oPKDataCache, this.m_eCurrentSchemaVersion, false, connection, this.m_bEnableTranslator, this.m_oTranslator, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, this.m_ahPropertyBag, this.m_oProductGroupHelper, this.ProductGroups, this.m_gClientID, this.m_sBizSegmentCode, this.ePKDataMethod, new DataProviderType?(this.m_ProviderType), this.CentralizedProductFilterRules);
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            }
            return generalObject;
        }

        /// <summary>
        /// Passes -1 for both WID and WSID.
        /// </summary>
        public object GetGrillePattern(int GPI) => 
            this.GetGrillePattern(GPI, -1, -1);

        /// <summary>
        /// Passes -1 for both WID and WSID, like the grille pattern overload.
        /// </summary>
        public object GetGrilleApp(int GAI) => 
            this.GetGrilleApp(GAI, -1, -1);

        /// <summary>
        /// Same shape as GetGrillePattern: an OnDemandConnection wrapper, the session state and the
        /// static loader, all under the lock.
        /// </summary>
        public object GetGrilleApp(int GAI, int WID, int WSID)
        {
            object generalObject;
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetGrilleApp");
                OnDemandConnection connection = new OnDemandConnection(this.pplusConn);
                generalObject = DataAccessStatic.GetGrilleApp(GAI, WID, WSID, this.m_oAppConfig, this.UsedProductGroupObjectFilterTypes, this.m_oPKDataCache, this, this.m_eCurrentSchemaVersion, connection, this.m_bEnableTranslator, this.m_oTranslator, this.m_oProductGroupHelper, this.m_gClientID, this.m_sBizSegmentCode, this.ePKDataMethod, false, this.cnvList, this.sSecurityXML, this.oClientInfo, this.ppl, this.m_ahPropertyBag, new DataProviderType?(this.m_ProviderType), this.CentralizedProductFilterRules);
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            }
            return generalObject;
        }

        /// <summary>
        /// Instance wrapper so callers through the interface reach the same static schema
        /// detection.
        /// </summary>
        public DBSchemaVersions GetDBSchema(IDbConnection Connection) => 
            GetDBSchemaStatic(Connection);

        public static DBSchemaVersions GetDBSchemaStatic(IDbConnection Connection) => 
            DataAccessStaticPublic.GetDBSchemaVersion(Connection, false);

        /// <summary>
        /// Schemas at Version_Two or later are assumed to have the column. Older ones are probed
        /// with a query whose "1=0" filter returns no rows, so the only result that matters is
        /// whether the statement executes. Any exception, for any reason, is treated as the column
        /// being absent.
        /// </summary>
        private bool DimPricingTotalWidthAndHeightColumnExists()
        {
            bool exists = true;
            if (this.m_eCurrentSchemaVersion < DBSchemaVersions.Version_Two)
            {
                string sql = "select TotalWidthAndHeight from dimpricing where 1=0";
                try
                {
                    using (DbCommand comm = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
                    {
                        comm.ExecuteNonQuery();
                    }
                }
                catch
                {
                    exists = false;
                }
            }
            return exists;
        }

        /// <summary>
        /// Returns null, not an empty list, when the window has no settings rows. Each row's ID is
        /// parsed as a Guid from its string form.
        /// </summary>
        private SystemSettingList GetWindowSystemSettings(int WID)
        {
            DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetWindowSystemSettings");
            SystemSettingList windowSystemSettingList = null;
            string sql = "select * from WindowSystemSettings where WindowID = " + WID.ToString();
            using (DbCommand comm = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
            {
                comm.CommandType = CommandType.Text;
                using (DbDataAdapter adapter = DBFactory.GetDataAdapter(this.m_ProviderType, comm))
                {
                    DataSet resultSet = new DataSet();
                    adapter.Fill(resultSet);
                    if (resultSet.Tables[0].Rows.Count > 0)
                    {
                        windowSystemSettingList = new SystemSettingList();
                        foreach (DataRow row in resultSet.Tables[0].Rows)
                        {
                            SystemSetting settings = new SystemSetting();
                            settings.ID = new Guid(row["ID"].ToString());
                            settings.Name = (string) row["Name"];
                            // SysValue is read as a double and stored as a float, so values
                            // needing more than float precision are rounded.
                            double tempVal = Convert.ToDouble(row["SysValue"]);
                            settings.Value = (float) tempVal;
                            windowSystemSettingList.Add(settings);
                        }
                    }
                }
            }
            DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            return windowSystemSettingList;
        }

        /// <summary>
        /// Wraps the static question loader in this class's debug trace.
        /// </summary>
        private void LoadWindowQuestions(AWindow window)
        {
            DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "LoadWindowQuestions");
            DataAccessStatic.LoadWindowQuestions(window, this.pplusConn, this.m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oTranslator, false, this.m_oAppConfig);
            DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
        }

        /// <summary>
        /// The factory key is the type name "grillepattern", the id as a string, the moniker and
        /// DLL string, and the current brand id; the other class getters below follow the same
        /// pattern.
        /// </summary>
        public object GetGrillePatternClass(int GPI, string monikeranddll) => 
            this.moClassFactory.GetObject("grillepattern", GPI.ToString(), monikeranddll, this.m_iCurrentBrandID);

        public object GetGrilleAppClass(int GAI, string monikeranddll) => 
            this.moClassFactory.GetObject("grilleapp", GAI.ToString(), monikeranddll, this.m_iCurrentBrandID);

        /// <summary>
        /// The engine has no id or moniker, so only the type name and the brand are passed to the
        /// factory.
        /// </summary>
        private AGrilleEngine GetGrilleEngineClass() => 
            ((AGrilleEngine) this.moClassFactory.GetObject("grilleengine", null, this.m_iCurrentBrandID));

        public object GetWindowClass(int WID, string monikeranddll) => 
            this.moClassFactory.GetObject("window", WID.ToString(), monikeranddll, this.m_iCurrentBrandID);

        /// <summary>
        /// The lock and the query are inside the delegate, so the lock is taken only when
        /// RunCachedLookup calls the delegate. The finally block ends the debug trace even if the
        /// setting lookup throws.
        /// </summary>
        public float GetGlobalSystemSetting(string Name) => 
            DataAccessStatic.RunCachedLookup<float>(this.m_oCache, this.m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.GlobalSystemSetting, Name, delegate {
                lock (this.m_oLocker)
                {
                    DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetGlobalSystemSetting");
                    try
                    {
                        return DataAccessStatic.GetGlobalSystemSetting(Name, this.pplusConn);
                    }
                    finally
                    {
                        DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                    }
                }
            });

        /// <summary>
        /// Horizontal and vertical mulls are cached separately per WSID. Each call returns a clone
        /// with a new MullID, so two callers never share a mull instance or its id.
        /// </summary>
        private Mull GetWindowSetMullByOrientation(int WSID, MullOrientations Orientation)
        {
            Mull mull;
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetWindowSetMullByOrientation");
                // Any orientation other than Horizontal uses the vertical cache.
                ZALDETIACacheGeneric<int, Mull> MullCache = (Orientation == MullOrientations.Horizontal) ? this.m_HMullCache : this.m_VMullCache;
                mull = MullCache.GetData(WSID);
                if (mull == null)
                {
                    // Both column lists are ordered maximum, minimum, type, which the positional
                    // reads below depend on.
                    string sql = "select " + ((Orientation == MullOrientations.Horizontal) ? "MaximumHMull,MinimumHMull,HMullType" : "MaximumVMull,MinimumVMull,VMullType") + " from windowsets where windowsetID = " + WSID.ToString();
                    using (DbCommand comm = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
                    {
                        comm.CommandType = CommandType.Text;
                        using (DbDataAdapter adapter = DBFactory.GetDataAdapter(this.m_ProviderType, comm))
                        {
                            DataSet resultSet = new DataSet();
                            adapter.Fill(resultSet);
                            // When the windowset row is missing, mull stays null and nothing is
                            // cached, so the query runs again on the next call.
                            if ((resultSet.Tables != null) && ((resultSet.Tables.Count > 0) && (resultSet.Tables[0].Rows.Count > 0)))
                            {
                                DataRow maxMinRow = resultSet.Tables[0].Rows[0];
                                bool productGroupDates = (this.m_oAppConfig != null) && this.m_oAppConfig.UseProductGroupDates;
                                ProductGroupKey wpgDate = productGroupDates ? new ProductGroupKey() : null;
                                mull = new Mull(Orientation);
                                mull.MaxValue = (float) Convert.ToDouble(maxMinRow[0]);
                                mull.MinValue = (float) Convert.ToDouble(maxMinRow[1]);
                                mull.DisplayName = "Mull";
                                mull.ConvertUOM = true;
                                mull.Locked = false;
                                mull.MullType = MullTypes.Configurable;
                                mull.MullTypeAnsweredBy = AnsweredBy.Developer;
                                mull.QuestionType = (MullQuestionTypes) Convert.ToInt32(maxMinRow[2]);
                                mull.WSID = WSID;
                                this.LoadMullAnswers(mull, WSID, Orientation, productGroupDates, wpgDate);
                                // A number-entry mull starts at its minimum value. For an
                                // answer-based mull, the first answer becomes the current answer
                                // when there is at least one.
                                if (mull.QuestionType == MullQuestionTypes.NumberEntry)
                                {
                                    mull.Value = mull.MinValue;
                                }
                                else if (mull.QuestionType == MullQuestionTypes.AnswerBased)
                                {
                                    if (mull.Answers.Count > 0)
                                    {
                                        mull.CurrentAnswer = mull.Answers[0];
                                        mull.MullValueAnsweredBy = AnsweredBy.Developer;
                                    }
                                    // Only a vertical mull takes its value from the answer. A
                                    // horizontal answer-based mull with no answers is cached
                                    // without a value and without error.
                                    if (Orientation == MullOrientations.Vertical)
                                    {
                                        if (mull.Answers.Count > 0)
                                        {
                                            mull.Value = mull.CurrentAnswer.FloatValue;
                                        }
                                        else if (this.m_oAppConfig.ShowAlignedWithMull)
                                        {
                                            mull.MullType = MullTypes.NoMull;
                                            mull.MullTypeAnsweredBy = AnsweredBy.Developer;
                                        }
                                        else
                                        {
                                            throw new Exception("There are no available Mull Answers in this Windowset.");
                                        }
                                    }
                                }
                                // The cached mull is the template; cloning below happens both on a
                                // fresh load and on a cache hit.
                                MullCache.AddData(mull, WSID);
                            }
                        }
                    }
                }
                if (mull != null)
                {
                    mull = (Mull) mull.Clone();
                    mull.MullID = Guid.NewGuid();
                }
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            }
            return mull;
        }

        /// <summary>
        /// Wrapper for the horizontal orientation.
        /// </summary>
        public object GetWindowSetHMull(int WSID) => 
            this.GetWindowSetMullByOrientation(WSID, MullOrientations.Horizontal);

        /// <summary>
        /// Wrapper for the vertical orientation.
        /// </summary>
        public object GetWindowSetVMull(int WSID) => 
            this.GetWindowSetMullByOrientation(WSID, MullOrientations.Vertical);

        /// <summary>
        /// Looks up a parametric by class name in the PK cache, then in oParametricCache keyed by
        /// the class name's hash code, then in the parametrics table. Returns null when no row
        /// matches. Caches always receive clones. On a fresh load the caller gets the built
        /// instance itself; on a cache hit the caller gets a clone bound to the library class.
        /// </summary>
        public object GetParametric(string Class)
        {
            AParametric oParametric;
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetParametric");
                oParametric = null;
                PKCachedData pKDataCache = DataAccessStatic.GetPKDataCache(this.m_oPKDataCache, this.m_iCurrentBrandID);
                // A null class name is excluded from the PK cache check, and the PK cache is
                // skipped while it is being created.
                if (!this.CreatingPKCache && ((pKDataCache != null) && ((Class != null) && pKDataCache.ParametricCacheClass.ContainsKey(Class))))
                {
                    oParametric = pKDataCache.ParametricCacheClass[Class].Clone(this.GetLibraryClass());
                    DataAccessStatic.FillParametricProperties(oParametric, this);
                    DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Parametric, Class, true, oParametric, this.m_oAppConfig, this.CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                }
                else
                {
                    oParametric = (AParametric) this.oParametricCache.GetData(Class.GetHashCode());
                    if (oParametric == null)
                    {
                        // Unlike the other queries in this class, the class name goes in as a
                        // parameter instead of being joined into the SQL text.
                        string sql = "select * from parametrics where Class = @Class";
                        using (DbCommand comm = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
                        {
                            comm.CommandType = CommandType.Text;
                            DbParameter classParameter = comm.CreateParameter();
                            classParameter.ParameterName = "@Class";
                            classParameter.Value = Class;
                            comm.Parameters.Add(classParameter);
                            using (DbDataAdapter adapter = DBFactory.GetDataAdapter(this.m_ProviderType, comm))
                            {
                                DataSet ds = new DataSet();
                                adapter.Fill(ds);
                                if (ds.Tables[0].Rows.Count > 0)
                                {
                                    // Only the first matching row is used, and its Moniker picks
                                    // the concrete class from the factory.
                                    oParametric = (AParametric) this.GetParametricClass(Class, (string) ds.Tables[0].Rows[0]["Moniker"]);
                                    oParametric.Class = Class;
                                    oParametric.Moniker = (string) ds.Tables[0].Rows[0]["Moniker"];
                                    DataAccessStatic.FillParametricProperties(oParametric, this);
                                    this.oParametricCache.AddData(oParametric.Clone(), Class.GetHashCode());
                                    // A fresh load is added to the PK cache even while the cache
                                    // is being created, but the miss is logged only outside
                                    // creation. The ContainsKey check stops a duplicate key from
                                    // being added.
                                    if (pKDataCache != null)
                                    {
                                        if (!this.CreatingPKCache)
                                        {
                                            DataAccessStatic.LogPKCacheHitOrMiss(PKDLLTypes.Parametric, Class, false, oParametric, this.m_oAppConfig, this.CreatingPKCache, this.m_iCurrentBrandID, this.m_oPKDataCache.PKCacheUsedExclusions);
                                        }
                                        if (!pKDataCache.ParametricCacheClass.ContainsKey(Class))
                                        {
                                            pKDataCache.ParametricCacheClass.Add(Class, (AParametric) oParametric.Clone());
                                            DataAccessStatic.LogPKCacheClassAdd(PKDLLTypes.Parametric, Class, oParametric, this.m_oAppConfig, this.m_iCurrentBrandID, -1);
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // A hit in the in-memory cache is cloned with the library class and given
                        // this session's properties, matching the PK cache hit path.
                        oParametric = oParametric.Clone(this.GetLibraryClass());
                        DataAccessStatic.FillParametricProperties(oParametric, this);
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            }
            return oParametric;
        }

        public object GetParametricClass(string Class, string monikeranddll) => 
            this.moClassFactory.GetObject("parametric", Class, monikeranddll, this.m_iCurrentBrandID);

        /// <summary>
        /// These members implement the interface but do no work: the write operations throw
        /// NotSupportedException, and the reads return an empty list, an empty StandardList, an
        /// empty string or an empty DataSet.
        /// </summary>
        [Obsolete]
        public void DeleteStandard(Guid StandardID) => 
            throw new NotSupportedException();

        [Obsolete]
        public Guid AddGroup(Guid GroupID, string Name) => 
            throw new NotSupportedException();

        [Obsolete]
        public void DeleteGroup(Guid GroupID) => 
            throw new NotSupportedException();

        [Obsolete]
        public ArrayList GetAllGroups() => 
            new ArrayList();

        [Obsolete]
        public Guid AddStandard(Guid StandardID, string Name, float Height, float Width, string StandardSerialization, Guid GroupID) => 
            throw new NotSupportedException();

        [Obsolete]
        public ZALDETIAArrayList3 GetAllStandards(Guid GroupID) => 
            new StandardList();

        [Obsolete]
        public string GetStandardSerialization(Guid StandardID) => 
            string.Empty;

        [Obsolete]
        public DataSet GetWindowSetStandards(int WindowSetID, int NumberWide) => 
            new DataSet();

        /// <summary>
        /// Reads only the first row of the common table and returns 0 when that table has no rows.
        /// </summary>
        public int GetBaseLeadTime()
        {
            int baseLeadTime;
            lock (this.m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "GetBaseLeadTime");
                baseLeadTime = 0;
                string sql = "select leadtime from common";
                using (DbCommand comm = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
                {
                    comm.CommandType = CommandType.Text;
                    using (DbDataAdapter adapter = DBFactory.GetDataAdapter(this.m_ProviderType, comm))
                    {
                        DataSet resultSet = new DataSet();
                        adapter.Fill(resultSet);
                        if (resultSet.Tables[0].Rows.Count > 0)
                        {
                            baseLeadTime = Convert.ToInt32(resultSet.Tables[0].Rows[0]["LeadTime"]);
                        }
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            }
            return baseLeadTime;
        }

        /// <summary>
        /// Creates the common object for the current brand from the factory under the lock, without
        /// an id or moniker.
        /// </summary>
        public object GetCommonClass()
        {
            object commonClass;
            lock (this.m_oLocker)
            {
                commonClass = this.moClassFactory.GetObject("common", this.m_iCurrentBrandID);
            }
            return commonClass;
        }
    }
}
