/*
 * Part of RemoteDataAccess: most methods open a SQL or on-demand connection in a using block and
 * pass it to DataAccessStatic with the current schema version, brand and translator settings. The
 * connection closes once the result returns. Some loads are gated by schema version or
 * configuration and return null or an empty result when unavailable. Series families are read once
 * into a dictionary field shared by two methods. A/B testing callbacks are stored by
 * SetABTestCodeEvaluator and consulted later, and product-list tiles are filtered after loading by
 * the window sets that GetFilteredWindowSetIDs reports.
 */
using TormeVex;
using WeltaRia.Data.Cache;
using WeltaRia.DoorModels;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Runtime.Caching;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {

        #region Properties, Enums and delegates

        enum SQLConnectionTypes
        {
            ParadigmPlus, Braberen, FENMEROSchema, Scheduler, Inventory
        }

        #endregion

        #region Methods

        /// <summary>
        /// The connection is disposed before returning; the result is whatever DataAccessStatic
        /// built, null included.
        /// </summary>
        public AvailableStepSetInformation GetStepSetInformation(int stepSetID)
        {
            AvailableStepSetInformation ssInfo = null;
            using (System.Data.SqlClient.SqlConnection oConnection = GetSQLConnection())
            {
                ssInfo = DataAccessStatic.GetStepSetInformation(stepSetID, oConnection, CurrentBrandID, m_bEnableTranslator, m_oTranslator);
            }

            return ssInfo;
        }

        public bool GetNFRCValues(Dictionary<NFRCFields, string> dFields, out float UFactor, out float CR, out float SHGC, out float VT, out string extraFields, out string CPD)
        {
            using (OnDemandConnection conn = CreateOnDemandConnection())
            {
                // The column list field is passed by ref so the static method can set or update it
                // and later calls reuse it; NFRC_Cache and m_iPKVersion are passed along for the
                // cache-first lookup.
                return DataAccessStatic.GetNFRCRatingsValuesUsingCacheFirstImplementation(conn, dFields, NFRC_Cache, ref m_oNFRCRatingsDynamicTableColumnList, true,
                                                                                            out UFactor, out CR, out SHGC, out VT, out extraFields, out CPD, m_iPKVersion);
            }
        }


        /// <summary>
        /// Gets a set of headers for the call size grids from the database.
        /// </summary>
        public Dictionary<TipToTipTypes, string> GetCallSizeGridHeaders()
        {
            using (SqlConnection oConnection = GetSQLConnection())
            {
                // Header text depends on the schema version and, when enabled, on the translator.
                return DataAccessStatic.GetCallSizeGridHeaders(m_eCurrentSchemaVersion, oConnection, m_bEnableTranslator, m_oTranslator);
            }
        }

        /// <summary>
        /// Determines if a given shortDescription is for a window served by the call size grid system or not.
        /// </summary>
        public bool UsesCallSizeGridForWindow(string shortDescription)
        {
            // Opens a fresh connection on each call; nothing is kept between calls.
            using (SqlConnection oConnection = GetSQLConnection())
            {
                return DataAccessStatic.UsesCallSizeGridForWindow(null, m_eCurrentSchemaVersion, oConnection, shortDescription);
            }
        }

        /// <summary>
        /// Determines if the given window set identifier is a window set needing to be server with call size grid system.
        /// </summary>
        public bool UsesCallSizeGridForWindowset(string shortDescription)
        {
            // Same as UsesCallSizeGridForWindow but checks a window set identifier.
            using (SqlConnection oConnection = GetSQLConnection())
            {
                return DataAccessStatic.UsesCallSizeGridForWindowset(null, m_eCurrentSchemaVersion, oConnection, shortDescription);
            }
        }

        public ALook<ABaseLook, IStandardSizeRecommendation, IStandardSizeRecommendationAward, IStandardSizeRecommendationCollection> LoadLook(Guid layoutAnswerID)
        {
            // Looks need schema Version_78 or later and AllowLooks; otherwise null is returned
            // without touching the database. Comparing the enum as int relies on later versions
            // having larger values.
            if ((int)m_eCurrentSchemaVersion < (int)DBSchemaVersions.Version_78 || m_oAppConfig.AllowLooks == false)
            {
                return null;
            }
            using (SqlConnection connection = GetSQLConnection())
            {
                return DataAccessStatic.LoadLook(layoutAnswerID, connection, GetLibraryClass());
            }
        }

        public List<IStandardSizeRecommendationAward> LoadAwards()
        {
            // Same gate as LoadLook but from Version_81, so a schema at Version_78 but below
            // Version_81 loads looks yet returns null here.
            if ((int)m_eCurrentSchemaVersion < (int)DBSchemaVersions.Version_81 || m_oAppConfig.AllowLooks == false)
            {
                return null;
            }
            using (SqlConnection connection = GetSQLConnection())
            {
                return DataAccessStatic.LoadAwards(connection, ConfiguratorImagesPath, m_bEnableTranslator, m_oTranslator);
            }
        }

        public List<NFRCAnswerValues> GetNFRCValues(Dictionary<NFRCFields, NFRCFieldInfo> dFields, int ReturnAmbiguousEntriesLimit, out bool Ambiguous)
        {
            using (OnDemandConnection conn = CreateOnDemandConnection())
            {
                // Unlike the out-parameter overload, this returns a list of matches and reports
                // ambiguity through Ambiguous, using the same cache and column list.
                return DataAccessStatic.GetNFRCRatingsValuesUsingCacheCurrentImplementation(conn, dFields, NFRC_Cache, ref m_oNFRCRatingsDynamicTableColumnList, true,
                                                                                                    ReturnAmbiguousEntriesLimit, out Ambiguous, m_iPKVersion);
            }
        }

        /// <summary>
        /// The false argument gives callers a compiler warning, not an error.
        /// </summary>
        [Obsolete("You\u00A0should\u00A0use\u00A0the\u00A0overloaded\u00A0method\u00A0which\u00A0requires\u00A0to\u00A0pass\u00A0in\u00A0key column and translate column\u00A0parameters", false)]
        public string TranslateMessage(string keyColumnValue, TranslationTables translationTable)
        {
            if (m_oTranslator != null)
            {
                List<string> translationColumns = Translator.GetTranslationColumnsForTable(translationTable);
                // Translation runs only when the table has exactly one translatable column, and
                // the key value doubles as the default text; with no translator, or with zero or
                // several columns, the key comes back unchanged.
                if (translationColumns != null && translationColumns.Count == 1)
                {
                    string translateColumnName = translationColumns[0];
                    return DataAccessStatic.Translate(keyColumnValue, translationTable, keyColumnValue, translateColumnName, m_bEnableTranslator, m_oTranslator);
                }
            }

            return keyColumnValue;
        }

        public string TranslateMessage(string defaultValue, string keyColumnValue, TranslationTables translationTable, string toTranslateColumnName)
        {
            if (m_oTranslator != null)
            {
                return DataAccessStatic.Translate(defaultValue, translationTable, keyColumnValue, toTranslateColumnName, m_bEnableTranslator, m_oTranslator);
            }

            return defaultValue;
        }

        /// <summary>
        /// This method can be used if you don't want to translate the text, and pass in an English string.
        /// In which case, the English text would be returned.
        /// </summary>
        /// <param name="messageId"></param>
        /// <param name="defaultValue"></param>
        public string GetStandardPKMessageTranslation(int messageId, string defaultValue)
        {
            // For example, message 42 is looked up by key "42" in the DisplayMessage column of
            // StandardPKMessagesRef, falling back to defaultValue.
            return this.TranslateMessage(defaultValue, messageId.ToString(), TranslationTables.StandardPKMessagesRef, "DisplayMessage");
        }

        /// <summary>
        /// Returns, as a string, the ID of the first StandardPKMessages row whose DisplayMessage
        /// equals displayName. It returns an empty string when the schema is older than Version_74,
        /// when no row matches, or when every matching ID is null.
        /// </summary>
        public string GetLayerIDByName(string displayName)
        {
            String layerID = string.Empty;

            if ((int)m_eCurrentSchemaVersion >= (int)DBSchemaVersions.Version_74)
            {
                SqlCommand oCmd = new SqlCommand();
                using (SqlConnection oConnection = GetSQLConnection())
                {
                    oCmd = new SqlCommand("SELECT ID FROM StandardPKMessages WHERE DisplayMessage = @DisplayMsssage", oConnection)
                    {
                        CommandType = CommandType.Text
                    };

                    // The name is sent as a parameter, not spliced into the SQL text; with the
                    // size fixed at 255, a longer value is cut to 255 characters.
                    SqlParameter displayNameParam = new SqlParameter("@DisplayMsssage", SqlDbType.NVarChar, 255)
                    {
                        Value = displayName
                    };

                    oCmd.Parameters.Add(displayNameParam);

                    using (SqlDataReader oReader = oCmd.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            if (oReader["ID"] != DBNull.Value)
                            {
                                // Returning here disposes the reader and the connection through
                                // the enclosing using blocks.
                                return oReader["ID"].ToString();
                            }
                        }
                    }
                }
            }

            return layerID;
        }

        public string GetSeriesImage(int iWindowsetID, out int iSeriesID)
        {
            using (SqlConnection oConnection = GetSQLConnection())
            {
                // iSeriesID is set by DataAccessStatic alongside the returned image.
                return DataAccessStatic.GetSeriesImage(oConnection, iWindowsetID, out iSeriesID, m_eCurrentSchemaVersion);
            }
        }


        public Template GetSeriesFamily(int seriesFamilyID)
        {
            // The first call to this method or GetAllSeriesFamilies loads every series family into
            // the dictionary field; later calls read it without a database round trip.
            if (m_oSeriesFamilyCache == null)
            {
                using (SqlConnection oConnection = GetSQLConnection())
                {
                    m_oSeriesFamilyCache = DataAccessStatic.GetSeriesFamilyCache(oConnection, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);
                }

            }

            Template series = null;
            // An unknown ID leaves series null, so callers get null instead of an exception.
            m_oSeriesFamilyCache.TryGetValue(seriesFamilyID, out series);

            return series;
        }

        public IEnumerable<Template> GetAllSeriesFamilies()
        {
            if (m_oSeriesFamilyCache == null)
            {
                using (SqlConnection oConnection = GetSQLConnection())
                {
                    m_oSeriesFamilyCache = DataAccessStatic.GetSeriesFamilyCache(oConnection, m_eCurrentSchemaVersion, m_bEnableTranslator, m_oTranslator);
                }

            }

            return m_oSeriesFamilyCache.Values;
        }

        public int GetSeriesFamilyIDForWindowSet(int windowsetID)
        {
            using (SqlConnection oConnection = GetSQLConnection())
            {
                return DataAccessStatic.GetSeriesFamilyIDForWindowSet(oConnection, m_eCurrentSchemaVersion, windowsetID);
            }
        }

        public String GetLocalSqlToAccessDBFullPath(String sqlToAccessDbRelativePath)
        {
            return DataAccessStatic.GetLocalSqlToAccessDBFullPath(sqlToAccessDbRelativePath, m_oAppConfig, m_sAppMDBPath);
        }

        public System.Data.IDbConnection GetLocalSQLToAccessDBConnection(String sqlToAccessDbRelativePath, String sqlToAccessPasswordAccessKey)
        {
            return DataAccessStatic.GetLocalSQLToAccessDBConnection(sqlToAccessDbRelativePath, sqlToAccessPasswordAccessKey, m_oAppConfig, m_sAppMDBPath);
        }

        #region A/B Testing

        /// <summary>
        /// State and callbacks stored by SetABTestCodeEvaluator; until it is called they are null
        /// and both checks below return false.
        /// </summary>
        private Object ABTestingEvalutatorState { get; set; }
        private IsTestCodeActiveHandler ABTestingTestCodeHandler { get; set; }
        private IsActionCodeActiveHandler ABTestingActionCodeHandler { get; set; }

        /// <summary>
        /// Sets the container and methods which is used to determine the status of A/B Testing test codes and action codes.
        /// </summary>
        /// <param name="evalutatorState">The container which has the state of the active test codes and action codes.</param>
        /// <param name="testCodeHandler">The callback method used to determine if a test code is enabled.</param>
        /// <param name="actionCodeHandler">The callback method used to determine if an action code is enabled.</param>
        public void SetABTestCodeEvaluator(Object evalutatorState, IsTestCodeActiveHandler testCodeHandler, IsActionCodeActiveHandler actionCodeHandler)
        {
            ABTestingEvalutatorState = evalutatorState;
            ABTestingTestCodeHandler = testCodeHandler;
            ABTestingActionCodeHandler = actionCodeHandler;
        }

        /// <summary>
        /// Determines if a test code is active or not for the given window product definition.
        /// </summary>
        /// <param name="windowset">The window set product definition.</param>
        /// <param name="window">The window definition.</param>
        /// <param name="testCode">The A/B Testing test code.</param>
        public bool IsTestCodeActive(IProductDefinition windowset, IProductDefinition window, String testCode)
        {
            // The null check short-circuits, so with no handler the code is reported inactive and
            // Invoke is never reached; the stored state is handed to the handler on every call.
            return ABTestingTestCodeHandler != null && ABTestingTestCodeHandler.Invoke(ABTestingEvalutatorState, windowset, window, testCode);
        }

        /// <summary>
        /// Determines if a action code is active or not for the given window product definition.
        /// </summary>
        /// <param name="windowset">The window set product definition.</param>
        /// <param name="window">The window definition.</param>
        /// <param name="actionCode">The A/B Testing action code.</param>
        public bool IsActionCodeActive(IProductDefinition windowset, IProductDefinition window, String actionCode)
        {
            // Same rule as IsTestCodeActive, using the action-code handler.
            return ABTestingActionCodeHandler != null && ABTestingActionCodeHandler.Invoke(ABTestingEvalutatorState, windowset, window, actionCode);
        }

        #endregion

        public DoorModel GetDoorModel(String backendName, bool loadPresets)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                // The cast gives null the nullable DataProviderType type so the argument binds to
                // that parameter.
                return DataAccessStatic.GetDoorModel(conn, (DataProviderType?)null, m_eCurrentSchemaVersion, backendName, loadPresets, m_bEnableTranslator, m_oTranslator);
            }
        }

        public List<ProductListInfo> GetProductLists()
        {
            using (var conn = CreateOnDemandConnection())
            {
                // The shared cache, cache settings, client and user information and web context
                // are passed along with the brand and image path.
                return DataAccessStatic.GetProductLists(conn, CurrentBrandID, m_bEnableTranslator, m_oTranslator, ConfiguratorImagesRelativePath, 
                                                        m_eCurrentSchemaVersion, null, m_oCache, m_oCacheSettings, oClientInfo, oUser, m_eWebContext);
            }
        }

        public void LoadProductList(int productListID, String productListTileBackendName, out List<ProductListTile> tiles, out List<ProductListQuestion> questions)
        {
            using (var conn = CreateOnDemandConnection())
            {
                // Tiles are first loaded without regard to filtering, then trimmed below.
                DataAccessStatic.LoadProductListUnfiltered(productListID, productListTileBackendName, out tiles, out questions, conn, null, m_eCurrentSchemaVersion,
                                                                m_oCache, m_oCacheSettings, m_bEnableTranslator, m_oTranslator, 
                                                                m_iCurrentBrandID, m_sConfiguratorImagesRelativePath);
                // handle filter
                if (tiles.Count > 0)
                {
                    // A null or empty result means no window sets are filtered, and every tile is
                    // kept.
                    var filteredWindowsets = this.GetFilteredWindowSetIDs();

                    // A tile survives when at least one of its window sets is not filtered. With
                    // filtered set {1}, a tile on {1, 2} stays and a tile on {1} is removed. A
                    // tile with no window sets is also removed, since Any is false on an empty
                    // list.
                    if (filteredWindowsets != null && filteredWindowsets.Count > 0)
                    {
                        // remove all tiles where all of its windowsets are filtered
                        tiles.RemoveAll(t => !t.WindowSetIds.Any(w => !(filteredWindowsets.Contains(w))));
                    }
                }
            }
        }

        public HashSet<int> GetProductListTilesMatchingKeywordText(int productListId, string textToMatch)
        {
            using (var conn = CreateOnDemandConnection())
            {
                // Passes the shared cache and its settings to DataAccessStatic along with the
                // schema version and translator flag.
                return DataAccessStatic.GetProductListTilesMatchingKeywordText(productListId, textToMatch, conn, null, m_eCurrentSchemaVersion, m_bEnableTranslator,
                                                                                m_oCache, m_oCacheSettings);
            }
        }


        #endregion
    }
}
