/*
 * Creates and configures the objects used by the rest of the data layer, and runs a few SELECT
 * lookups against the database. Most Get methods follow the same pattern. When NoPkDLLs is set
 * they construct the built-in class; otherwise they ask dataAccess.ClassFactory for an object by a
 * lowercase key and the current brand ID, plus an ID, class name or moniker for several types.
 * They then copy shared state from dataAccess onto the new object. The library object is built
 * once per dataAccess and handed to window groups and PK libraries, and GetPKLibrary puts a
 * per-brand cache in front of creation. The query methods build SQL text, read every row through a
 * data reader and return plain lists or a dictionary.
 */
using TormeVex;
using RaptorDBClientLib;
using RaptorDBClientLib.Classes;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using VSA.Data.PKError;

namespace WeltaRia.Data
{
    partial class DataAccessStatic
    {
        /// <summary>
        /// Gets a library clsObject.
        /// This function first checks the library clsObject caches for an exising library that can be used.
        /// If no library is found in the cache then a new one is created via the class factory and added to the cache.
        /// </summary>
        /// <param name="dataAccess"></param>
        /// <returns></returns>
        internal static AVSALibrary GetLibrary(IInternalDataAccess dataAccess)
        {
            // The library is built only when dataAccess has none yet. Later calls return the
            // stored instance, so the values copied below reflect dataAccess as it was at that
            // first call and are not refreshed afterwards.
            if (dataAccess.LibraryObject == null)
            {
                AVSALibrary library = null;

                if (dataAccess.NoPkDLLs)
                {
                    library = new VSALibrary();
                }
                else
                {
                    // The lookup key is the string "library" plus the current brand ID. If the
                    // factory returns an object of another type, this direct cast throws
                    // InvalidCastException; a null result passes through as null.
                    library = (AVSALibrary)dataAccess.ClassFactory.GetObject("library", dataAccess.CurrentBrandID);
                }
                // When the factory yields null, nothing is configured and null is stored on
                // dataAccess, so the next call runs the whole creation again instead of returning
                // a cached object.
                if (library != null)
                {
                    library.ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig;
                    library.DebugMode = dataAccess.DebugMode;
                    library.RemoteMode = dataAccess.RemoteMode;
                    library.clientInfo = dataAccess.SourceClient;
                    library.DataAccess = dataAccess;
                    library.UserObject = dataAccess.UserObject;
                    library.paradigmPerformanceList = dataAccess.ParadigmPerformanceList;
                    library.PropertyBag = dataAccess.PropertyBag;
                    library.Quote = dataAccess.Quote;
                    library.InSunRoomConfigurator = dataAccess.InSunRoomConfigurator;
                }
                // The library is stored on dataAccess before it is returned, which is what lets
                // GetWindowGroup and FillPKLibraryProperties share one instance per dataAccess.
                dataAccess.LibraryObject = library;
            }
            return dataAccess.LibraryObject;
        }

        internal static AVSACommon GetCommon(IInternalDataAccess dataAccess)
        {
            AVSACommon common;
            if (dataAccess.NoPkDLLs)
            {
                common = new VSACommon();
            }
            else
            {
                // Unlike GetLibrary, a new common object is created on every call and nothing is
                // stored on dataAccess.
                common = (AVSACommon)dataAccess.ClassFactory.GetObject("common", dataAccess.CurrentBrandID);
            }
            // FillCommonProperties receives whatever the factory returned, so it is the only place
            // that sees a null result before the caller does.
            FillCommonProperties(common, dataAccess);
            return common;
        }

        internal static AWindowGroup GetWindowGroup(IInternalDataAccess dataAccess)
        {
            Exception windowGroupCreateException = null;
            object windowGroupObject;
            if (dataAccess.NoPkDLLs)
            {
                windowGroupObject = new WindowGroup();
            }
            else
            {
                // The out parameter captures the factory's creation error so that it can be
                // attached as the inner exception of the exception thrown further down.
                windowGroupObject = dataAccess.ClassFactory.GetObject("windowgroup", dataAccess.CurrentBrandID, out windowGroupCreateException);
            }

            // The as-cast turns both a null result and an object of the wrong type into null.
            // Either case goes to the error branch with a readable message, instead of throwing
            // InvalidCastException the way the direct casts in the other Get methods do.
            AWindowGroup windowgroup = windowGroupObject as AWindowGroup;
            if (windowgroup != null)
            {
                // Dimensions are loaded only from schema GL onward. For older schemas the window
                // group keeps whatever dimensions it had when it was constructed.
                if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.GL)
                {
                    // The source of the dimensions depends on PKDataMethod: DATABASE reads them
                    // through dataAccess, PKTool loads generated data into the group, and any
                    // other value throws. A new PKDataMethods value therefore needs its own branch
                    // here.
                    if (dataAccess.PKDataMethod == PKDataMethods.DATABASE)
                    {
                        windowgroup.Dimensions = dataAccess.GetWindowGroupDimensions();
                    }
                    else if (dataAccess.PKDataMethod == PKDataMethods.PKTool)
                    {
                        LoadWindowGroupPKGeneratedQA(windowgroup);
                    }
                    else
                    {
                        throw new Exception("ERROR - no DB method? " + dataAccess.PKDataMethod.ToString());
                    }
                }

                windowgroup.DataAccess = dataAccess;
                windowgroup.ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig;
                windowgroup.DebugMode = dataAccess.DebugMode;
                windowgroup.paradigmPerformanceList = dataAccess.ParadigmPerformanceList;
                windowgroup.PropertyBag = dataAccess.PropertyBag;
                windowgroup.MarkupDate = dataAccess.MarkupDate;
                // This goes through GetLibrary, so the window group shares the single library of
                // this dataAccess and causes it to be created if it does not exist yet.
                windowgroup.LibraryObject = GetLibrary(dataAccess);
                windowgroup.PricingVersion = dataAccess.PricingVersion;
                windowgroup.Quote = dataAccess.Quote;
                windowgroup.WebContext = dataAccess.WebContext;
                // The two config-derived values are set only when a config object exists; without
                // one they keep the window group's defaults.
                if (dataAccess.ParadigmPlusAppConfig != null)
                {
                    windowgroup.CommentRoomField = dataAccess.ParadigmPlusAppConfig.CommentDefaultValue;
                    windowgroup.CalculateStartYsVersion = dataAccess.ParadigmPlusAppConfig.CalculateStartYsVersion;
                }
                // Each of these collections is copied only when it is non-null, so a missing
                // collection on dataAccess leaves the window group's own value in place rather
                // than overwriting it with null.
                if (dataAccess.AvailableDiscounts != null)
                {
                    windowgroup.AvailableDiscountInfos = dataAccess.AvailableDiscounts;
                }
                if (dataAccess.AvailablePromotions != null)
                {
                    windowgroup.AvailablePromotions = dataAccess.AvailablePromotions;
                }
                if (dataAccess.WarrantiesAvailable != null)
                {
                    windowgroup.WarrantiesAvailable = dataAccess.WarrantiesAvailable;
                }
            }
            else
            {
                // The message names the current PK version and puts the hint on a new line via
                // Environment.NewLine.
                string message = string.Format("Error creating WindowGroup object with your current PK ({0}).{1}HINT: You could try using PK management to delete and re-download this PK to fix it."
                    , dataAccess.PKVersion.ToString(), Environment.NewLine);
                // When the factory reported an exception, it is preserved as the inner exception;
                // otherwise a plain exception carrying only the message is thrown.
                if (windowGroupCreateException == null)
                {
                    throw new Exception(message);
                }
                throw new Exception(message, windowGroupCreateException);
            }
            return windowgroup;
        }
        internal static  AGrilleEngine GetGrilleEngine(IInternalDataAccess dataAccess)
        {
            AGrilleEngine engine;
            if (dataAccess.NoPkDLLs)
            {
                engine = new clsGrilleEngine();
            }
            else
            {
                // This factory call passes null in the position where the other calls pass an ID
                // string, so grille engines are resolved by key and brand alone.
                engine = (AGrilleEngine)dataAccess.ClassFactory.GetObject("grilleengine", null, dataAccess.CurrentBrandID);
            }

            FillGrilleEngineProperties(engine, dataAccess);
            return engine;
        }

        internal static AVSAWrapping GetWrappingClass(int wrapID, IInternalDataAccess dataAccess)
        {
            AVSAWrapping wrapginClass;
            if (dataAccess.NoPkDLLs)
            {
                wrapginClass = new VSAWrapping();
            }
            else
            {
                // Wrapping objects are looked up under the "mullwindowgroup" key with the wrap ID
                // converted to text. The same wrapID is passed on to FillWrappingProperties.
                wrapginClass = (AVSAWrapping)dataAccess.ClassFactory.GetObject("mullwindowgroup", wrapID.ToString(), dataAccess.CurrentBrandID);
            }
            FillWrappingProperties(wrapginClass, wrapID, dataAccess);
            return wrapginClass;
        }

        internal static AWindowset GetWindowSetClass(int WSID, string moniker, IInternalDataAccess dataAccess)
        {
            AWindowset windowSet;
            if (dataAccess.NoPkDLLs)
            {
                windowSet = new Windowset();
            }
            else
            {
                windowSet = (AWindowset)dataAccess.ClassFactory.GetObject("windowset", WSID.ToString(), moniker, dataAccess.CurrentBrandID);
            }

            // Moniker, a fresh Guid and WSID are assigned after creation. Each call therefore
            // yields an object with its own ID, even when two calls ask for the same WSID.
            windowSet.Moniker = moniker;
            windowSet.ID = Guid.NewGuid();
            windowSet.WSID = WSID;

            FillWindowSetProperties(windowSet, dataAccess);
            return windowSet;
        }
        internal static AWindow GetWindowClass(int WID, string moniker, IInternalDataAccess dataAccess)
        {
            AWindow window;
            if (dataAccess.NoPkDLLs)
            {
                window = new Window();
            }
            else
            {
                window = (AWindow)dataAccess.ClassFactory.GetObject("window", WID.ToString(), moniker, dataAccess.CurrentBrandID);
            }
            // As with window sets, each call assigns a new Guid, so two windows built from the
            // same WID are still distinct by ID.
            window.Moniker = moniker;
            window.ID = Guid.NewGuid();
            window.WID = WID;

            FillWindowProperties(window, dataAccess);
            return window;
        }

        internal static AGrillePattern GetGrillePatternClass(int GPI, string moniker, bool useBaseClass, IInternalDataAccess dataAccess)
        {
            AGrillePattern grillePattern;
            // Setting useBaseClass forces the built-in clsGrillePattern even when factory DLLs are
            // in use.
            if (dataAccess.NoPkDLLs || useBaseClass)
            {
                grillePattern = new clsGrillePattern();
            }
            else
            {
                grillePattern = (AGrillePattern)dataAccess.ClassFactory.GetObject("grillepattern", GPI.ToString(), moniker, dataAccess.CurrentBrandID);
            }

            // No Guid is assigned here, unlike windows and window sets; only the moniker and the
            // GPI are set before the properties are filled.
            grillePattern.Moniker = moniker;
            grillePattern.GPI = GPI;

            FillGrillePatternProperties(grillePattern, dataAccess);
            return grillePattern;
        }

        internal static AGrilleApp GetGrilleAppClass(int GAI, string moniker, bool useBaseClass, IInternalDataAccess dataAccess)
        {
            AGrilleApp grilleApplication;
            // Setting useBaseClass forces the built-in clsGrilleApp in the same way that
            // GetGrillePatternClass does for patterns.
            if (dataAccess.NoPkDLLs || useBaseClass)
            {
                grilleApplication = new clsGrilleApp();
            }
            else
            {
                grilleApplication = (AGrilleApp)dataAccess.ClassFactory.GetObject("grilleapp", GAI.ToString(), moniker, dataAccess.CurrentBrandID);
            }

            grilleApplication.Moniker = moniker;
            grilleApplication.GAI = GAI;

            FillGrilleAppProperties(grilleApplication, dataAccess);
            return grilleApplication;
        }

        internal static AParametric GetParametricClass(string className, string moniker, IInternalDataAccess dataAccess)
        {
            AParametric parametric;
            if (dataAccess.NoPkDLLs)
            {
                parametric = new Parametric();
            }
            else
            {
                // Parametric objects are resolved by class name rather than by a numeric ID, and
                // the same className is stored on Class afterwards.
                parametric = (AParametric)dataAccess.ClassFactory.GetObject("parametric", className, moniker, dataAccess.CurrentBrandID);
            }
            parametric.Moniker = moniker;
            parametric.Class = className;
            FillParametricProperties(parametric, dataAccess);
            return parametric;
        }

        internal static AVSAPKLibrary GetPKLibrary(int ID, string className, IInternalDataAccess dataAccess)
        {
            //First, check if it is in cache
            AVSAPKLibrary pkLibrary = null;
            // The cache is kept per brand. A null result means no cache exists for this brand:
            // every call then creates a fresh object and nothing is stored.
            PKCachedData cachedPKData = GetPKDataCache(dataAccess.PKDataCacheTyped, dataAccess.CurrentBrandID);
            // A hit needs the cache to exist, an entry for both the ID and the className, and no
            // cache build in progress. While CreatingPKCache is true, reads always bypass the
            // cache and build a new object.
            if (!dataAccess.CreatingPKCache && cachedPKData != null && cachedPKData.PKLibraryCacheClass.ContainsKeyPair(ID, className))
            {
                pkLibrary = cachedPKData.PKLibraryCacheClass[ID][className].PKLibrary;
                LogPKCacheHitOrMiss(PKDLLTypes.PKLibrary, ID + "/" + className, true, pkLibrary
                    , dataAccess.ParadigmPlusAppConfig, dataAccess.CreatingPKCache
                    , dataAccess.CurrentBrandID, dataAccess.PKDataCacheTyped.PKCacheUsedExclusions);
                // A cached instance is refilled on every hit, so an object shared across calls
                // points at the current caller's data access, config and user.
                FillPKLibraryProperties(pkLibrary, dataAccess);
            }
            else
            {
                pkLibrary = GetPKLibraryClass(ID, className, dataAccess);

                // An entry is added only when the cache exists and lacks this ID and className
                // pair. If CreatingPKCache forced a rebuild while an entry already exists, the
                // fresh object is returned and the cached one is left untouched.
                if (cachedPKData != null && !cachedPKData.PKLibraryCacheClass.ContainsKeyPair(ID, className))
                {
                    LogPKCacheHitOrMiss(PKDLLTypes.PKLibrary, ID + "/" + className, false, pkLibrary
                        , dataAccess.ParadigmPlusAppConfig, dataAccess.CreatingPKCache, dataAccess.CurrentBrandID
                        , dataAccess.PKDataCacheTyped.PKCacheUsedExclusions);
                    // The cache has two levels, keyed first by ID and then by className, so the
                    // inner list is created the first time an ID is seen.
                    if (!cachedPKData.PKLibraryCacheClass.ContainsKey(ID))
                    {
                        cachedPKData.PKLibraryCacheClass.Add(ID, new PKLibraryCacheInfoList(null));
                    }
                    cachedPKData.PKLibraryCacheClass[ID].Add(className, new PKLibraryCacheInfo(pkLibrary, null, -1, ID, className, dataAccess.CurrentBrandID));
                    LogPKCacheClassAdd(PKDLLTypes.PKLibrary, ID + "/" + className, pkLibrary, dataAccess.ParadigmPlusAppConfig, dataAccess.CurrentBrandID, -1);
                    // Each new entry is also added to the brand-wide list of cached libraries.
                    // Eviction runs right after every insert, so the cache size is checked at the
                    // moment it grows.
                    dataAccess.PKDataCacheTyped.AllCachedPKLibraries.Add(cachedPKData.PKLibraryCacheClass[ID][className]);
                    dataAccess.PKDataCacheTyped.EvictLeastRecentlyUsedPKLibraries();
                }
            }
            return pkLibrary;
        }

        /// <summary>
        /// Builds and fills a PK library without touching the cache. GetPKLibrary wraps this method
        /// with the cache lookup and insert.
        /// </summary>
        private static AVSAPKLibrary GetPKLibraryClass(int ID, string className, IInternalDataAccess dataAccess)
        {
            AVSAPKLibrary pkLibrary;

            if (dataAccess.NoPkDLLs)
            {
                pkLibrary = new VSAPKLibrary();
            }
            else
            {
                pkLibrary = (AVSAPKLibrary)dataAccess.ClassFactory.GetObject("pklibrary", ID.ToString(), className, dataAccess.CurrentBrandID);
            }
            FillPKLibraryProperties(pkLibrary, dataAccess);
            return pkLibrary;
        }

        private static void FillPKLibraryProperties(AVSAPKLibrary lib, IInternalDataAccess dataAccess)
        {
            // A null library is skipped rather than dereferenced, so a failed factory lookup
            // reaches the caller as null instead of throwing here.
            if (lib != null)
            {
                lib.clientInfo = dataAccess.SourceClient;
                lib.DataAccess = dataAccess;
                lib.DebugMode = dataAccess.DebugMode;
                // The library comes from dataAccess.GetLibrary rather than from the static
                // GetLibrary above.
                lib.LibraryObject = dataAccess.GetLibrary();
                lib.ParadigmPlusAppConfig = dataAccess.ParadigmPlusAppConfig;
                lib.RemoteMode = dataAccess.RemoteMode;
                lib.UserObject = dataAccess.UserObject;
            }
        }

        internal static List<TransformationMapping> GetTransformationMappings(List<int> SourceWSIDs, IDbConnection Connection)
        {
            List<TransformationMapping> mappings = new List<TransformationMapping>();
            // The IDs are joined into an IN list with a trailing comma, which is trimmed
            // afterwards. For example, [4,7] gives "IN (4,7)". An empty list returns no mappings
            // without querying.
            if (SourceWSIDs.Count == 0)
            {
                return mappings;
            }
            string query = "SELECT * FROM TransformWindowSets WHERE SourceWSID in (";
            foreach (int ID in SourceWSIDs)
            {
                query += ID + ",";
            }

            // This removes the trailing comma left by the loop.
            if (query[query.Length - 1] == ',')
            {
                query = query.Substring(0, query.Length - 1);
            }

            query += ")";
            // The connection must already be open. The command and reader are disposed here, but
            // the connection itself is left to the caller.
            using (IDbCommand command = Connection.CreateCommand())
            {
                command.CommandText = query;
                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        TransformationMapping result = new TransformationMapping();
                        // Each row yields one mapping, with the TargetBrand column feeding
                        // TargetBrandID. A NULL in any of the three columns makes Convert.ToInt32
                        // throw InvalidCastException.
                        result.SourceWSID = Convert.ToInt32(reader["SourceWSID"]);
                        result.TargetBrandID = Convert.ToInt32(reader["TargetBrand"]);
                        result.TargetWSID = Convert.ToInt32(reader["TargetWSID"]);
                        mappings.Add(result);
                    }
                }
            }
            return mappings;
        }

        /// <summary>
        /// Load all configurator settings values and populate an in-memory dictionary.
        /// </summary>
        /// <param name="oConnection"></param>
        /// <param name="SchemaVersion"></param>
        /// <param name="RemoteMode"></param>
        /// <param name="EnableTranslator"></param>
        /// <param name="Translator"></param>
        /// <returns></returns>
        internal static Dictionary<string, string> LoadAllConfiguratorSettingsValues(SqlConnection oConnection, DBSchemaVersions SchemaVersion, bool RemoteMode, bool EnableTranslator, Translator Translator)
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            string valueToRet = null;

            // Before schema GO the table is not queried at all, and an empty dictionary is
            // returned.
            if (SchemaVersion >= DBSchemaVersions.GO)
            {
                using (SqlCommand comm = oConnection.CreateCommand())
                {
                    string queryText = "SELECT ID,Value,Name FROM ConfiguratorSettings ";
                    // WITH (NOLOCK) is added only in remote mode. SQL Server then reads without
                    // waiting on locks, and the results may include rows that are not yet
                    // committed.
                    if (RemoteMode)
                        queryText += $"WITH (NOLOCK) ";
                    comm.CommandText = queryText;
                    using (SqlDataReader dataReader = comm.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            object value = dataReader["Value"];
                            string name = dataReader["Name"].ToString();

                            // Rows whose Value is NULL are skipped, so callers see such settings
                            // as missing keys rather than as null values.
                            if (value != null && value != DBNull.Value)
                            {
                                valueToRet = value.ToString();
                                // Translation needs three things: the translator switched on,
                                // schema GW or later, and a setting name the translator accepts as
                                // translatable. In every other case the raw text is kept.
                                if (EnableTranslator && SchemaVersion >= DBSchemaVersions.GW && ParadigmPlus.Translator.IsTranslatableConfiguratorSetting(name))
                                {
                                    //The description column in the lookup database column requires a parent ID
                                    //in this case the configuration setting.
                                    valueToRet = Translate(valueToRet, TranslationTables.ConfiguratorSettings, dataReader["ID"].ToString(), "Value", EnableTranslator, Translator);
                                }
                                // Dictionary.Add throws ArgumentException if two rows share a
                                // Name, and keys are compared case-sensitively.
                                result.Add(name, valueToRet);
                            }
                        }
                    }
                }
            }

            return result;
        }

        internal static List<int> GetWindowSetIDsForTemplateInfo(IDbConnection Connection, bool RemoteMode, DBSchemaVersions SchemaVersion
            , List<ProductTypes> ProductTypes, List<WindowTypes> Shapes, List<ProductConfigurations> ProductConfigurations
            , List<ProductTypes> BaseProductTypes, List<int> Series)
        {
            List<int> result = new List<int>();
            // Schemas before EL return an empty list without querying.
            if (SchemaVersion >= DBSchemaVersions.EL)
            {
                string query = "SELECT WindowSetID FROM Windowsets ";
                if (RemoteMode)
                {
                    query += "WITH (NOLOCK) ";
                }

                // wereClauses records whether WHERE has been written yet. The first non-empty
                // filter starts with WHERE and each later one with AND. Null or empty filter lists
                // add nothing, and with no filters at all every window set ID is returned.
                bool wereClauses = false;
                if (ProductTypes != null && ProductTypes.Count > 0)
                {
                    if (wereClauses)
                        query += "AND ";
                    else
                    {
                        query += "WHERE ";
                        wereClauses = true;
                    }

                    // The flag stays false until the first value is written, which puts a comma
                    // before every later value. For example, ProductTypes [1,3] together with
                    // Series [5] gives "WHERE ProductTypeID IN (1,3) AND SeriesID IN (5)".
                    bool firstProductType = false;
                    query += "ProductTypeID IN (";
                    foreach (ProductTypes type in ProductTypes)
                    {
                        if (firstProductType)
                        {
                            query += ",";
                        }
                        else
                        {
                            firstProductType = true;
                        }
                        // Enum values are written as their underlying integers.
                        query += ((int)type).ToString();
                    }
                    query += ") ";
                }

                if (Shapes != null && Shapes.Count > 0)
                {
                    if (wereClauses)
                        query += "AND ";
                    else
                    {
                        query += "WHERE ";
                        wereClauses = true;
                    }

                    bool firstShape = false;
                    query += "ShapeID IN (";
                    foreach (WindowTypes shape in Shapes)
                    {
                        if (firstShape)
                        {
                            query += ",";
                        }
                        else
                        {
                            firstShape = true;
                        }
                        query += ((int)shape).ToString();
                    }
                    query += ") ";
                }

                if (ProductConfigurations != null && ProductConfigurations.Count > 0)
                {
                    if (wereClauses)
                        query += "AND ";
                    else
                    {
                        query += "WHERE ";
                        wereClauses = true;
                    }
                    query += "(";
                    // A configuration value of 0 also matches rows whose ProductConfigurationID is
                    // NULL. The whole test sits in brackets so the OR stays inside this filter.
                    // For example, [0,2] gives "(ProductConfigurationID IS NULL OR
                    // ProductConfigurationID IN (0,2))".
                    if (ProductConfigurations.Contains((ProductConfigurations)0))
                    {
                        query += "ProductConfigurationID IS NULL OR ";
                    }
                    bool firstProductConfig = false;
                    query += "ProductConfigurationID IN (";
                    foreach (ProductConfigurations config in ProductConfigurations)
                    {
                        if (firstProductConfig)
                        {
                            query += ",";
                        }
                        else
                        {
                            firstProductConfig = true;
                        }
                        query += ((int)config).ToString();
                    }
                    query += ")) ";
                }

                if (BaseProductTypes != null && BaseProductTypes.Count > 0)
                {
                    if (wereClauses)
                        query += "AND ";
                    else
                    {
                        query += "WHERE ";
                        wereClauses = true;
                    }

                    bool firstType = false;
                    query += "BaseProductTypeID IN (";
                    foreach (ProductTypes type in BaseProductTypes)
                    {
                        if (firstType)
                        {
                            query += ",";
                        }
                        else
                        {
                            firstType = true;
                        }
                        query += ((int)type).ToString();
                    }
                    query += ") ";
                }

                if (Series != null && Series.Count > 0)
                {
                    if (wereClauses)
                        query += "AND ";
                    else
                    {
                        query += "WHERE ";
                        wereClauses = true;
                    }

                    bool firstSeries = false;
                    query += "SeriesID IN (";
                    foreach (int seriesID in Series)
                    {
                        if (firstSeries)
                        {
                            query += ",";
                        }
                        else
                        {
                            firstSeries = true;
                        }
                        query += seriesID.ToString();
                    }
                    query += ") ";
                }

                using (IDbCommand command = Connection.CreateCommand())
                {
                    command.CommandText = query;
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Only the first column, WindowSetID, is read, and the IDs are
                            // returned in the order the database delivers them.
                            result.Add(Convert.ToInt32(reader[0]));
                        }
                    }
                }
            }
            return result;
        }

        internal static List<int> GetWindowSetIDsForPKAttributeRecords(IDbConnection pplusConnection, bool remoteMode, DBSchemaVersions schemaVersion, HashSet<ZALRINEXProductTypeToPKAttributeRecord> pkAttributes)
        {
            List<int> result = new List<int>();
            if (schemaVersion >= DBSchemaVersions.EL)//Introduced with ZALRINEXProductTypeToPKAttribute table, not actually schema EL
            {
                var queryBuilder = new System.Text.StringBuilder();
                queryBuilder.Append("SELECT WindowSetID FROM Windowsets ");
                if (remoteMode)
                {
                    queryBuilder.Append("WITH (NOLOCK) ");
                }
                // WHERE 1=0 matches nothing on its own, so each record can simply append an OR
                // group. With an empty set, or with records that add no condition, the query
                // returns no rows.
                queryBuilder.AppendLine("WHERE 1=0 ");

                // Each record becomes one OR group whose non-null fields are joined by AND. For
                // example, BasePKProductTypeID 2 plus ShapeID 4 with ShapeIsExclusion set gives "
                // OR (BaseProductTypeID = 2 AND ShapeID <>4)".
                foreach (var pkAttributeRecord in pkAttributes)
                {
                    var recordWhereClause = new System.Text.StringBuilder();
                    bool clausesAdded = false;
                    recordWhereClause.Append(" OR (");
                    if (pkAttributeRecord.BasePKProductTypeID.HasValue)
                    {
                        recordWhereClause.Append("BaseProductTypeID = " + pkAttributeRecord.BasePKProductTypeID);
                        clausesAdded = true;
                    }
                    if (pkAttributeRecord.PKProductTypeID.HasValue)
                    {
                        if (clausesAdded)
                        {
                            recordWhereClause.Append(" AND ");
                        }
                        recordWhereClause.Append("ProductTypeID = " + pkAttributeRecord.PKProductTypeID);
                        clausesAdded = true;
                    }
                    if (pkAttributeRecord.ProductConfigurationID.HasValue)
                    {
                        if (clausesAdded)
                        {
                            recordWhereClause.Append(" AND ");
                        }
                        // The configuration test gets its own brackets, so the optional IS NULL
                        // alternative cannot spill into the surrounding AND chain.
                        recordWhereClause.Append("(");
                        if (pkAttributeRecord.ProductConfigurationID == 0)//unknown
                        {
                            recordWhereClause.Append("ProductConfigurationID IS NULL OR ");
                        }
                        recordWhereClause.Append("ProductConfigurationID = " + pkAttributeRecord.ProductConfigurationID + ")");
                        clausesAdded = true;
                    }
                    if (pkAttributeRecord.ShapeID.HasValue)
                    {
                        if (clausesAdded)
                        {
                            recordWhereClause.Append(" AND ");
                        }
                        recordWhereClause.Append("ShapeID ");
                        // ShapeIsExclusion turns the test into "not equal", so the record matches
                        // every shape except this one.
                        if (pkAttributeRecord.ShapeIsExclusion)
                        {
                            recordWhereClause.Append("<>");
                        }
                        else
                        {
                            recordWhereClause.Append("=");
                        }
                        recordWhereClause.Append(pkAttributeRecord.ShapeID);
                        clausesAdded = true;
                    }
                    recordWhereClause.Append(")");
                    // A record with all four fields null would produce an empty "OR ()" group, so
                    // its text is dropped. AppendLine puts each kept group on its own line.
                    if (clausesAdded)
                    {
                        queryBuilder.AppendLine(recordWhereClause.ToString());
                    }
                }

                using (IDbCommand command = pplusConnection.CreateCommand())
                {
                    command.CommandText = queryBuilder.ToString();
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(Convert.ToInt32(reader[0]));
                        }
                    }
                }
            }
            return result;
        }
    }
}
