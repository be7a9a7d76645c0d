/*
 * Reads window, window set and window group configuration from SQL Server into domain objects:
 * dimensions with their answers, system settings, layout questions, token node names and IDs, and
 * horizontal or vertical mull definitions with filtered mull answers. Most public methods open a
 * connection for the length of the call and hand off to a private overload or a DataAccessStatic
 * helper. The choice between stored procedures and inline SQL is made by comparing
 * m_eCurrentSchemaVersion with schema version thresholds. LoadDimensionReader turns one reader row
 * into a Dimension and reads newer columns only when the schema version has them. Mull definitions
 * are built under m_sLocker, cached per window set ID in a per-orientation cache, and returned as
 * clones with a fresh MullID.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using WeltaRia;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using SchemaVersionEnum = WeltaRia.DBSchemaVersions;

namespace WeltaRia.Data
{
    public partial class RemoteDataAccess : IAppDataAccess
    {
        /// <summary>
        /// Hands this instance's session state to the window set and marks it as remote, so code
        /// working on the window set sees the same user, security XML, configuration, cnvList, ppl,
        /// property bag and client info, and calls back into this object for data.
        /// </summary>
        private void FillWindowSetProperties(AWindowset windowset)
        {
            windowset.DataAccess = this;
            windowset.LibraryObject = this.GetLibraryClass();
            windowset.RemoteMode = true;
            windowset.DebugMode = this.debugmode;
            windowset.ConfigNameValues = this.cnvList;
            windowset.UserSecurityXML = this.sSecurityXML;
            windowset.UserObject = this.oUser;
            windowset.clientInfo = this.oClientInfo;
            windowset.paradigmPerformanceList = this.ppl;
            windowset.PropertyBag = this.m_ahPropertyBag;
            windowset.ParadigmPlusAppConfig = this.m_oAppConfig;
        }

        /// <summary>
        /// Resolves a token node ID to its name through DataAccessStatic. It passes the current
        /// schema version, this instance's cache and cache settings, and a null argument as it
        /// stands; the on-demand connection is disposed when the call returns.
        /// </summary>
        public string GetTokenNodeName(int tokenNodeID)
        {
            using (OnDemandConnection conn = this.CreateOnDemandConnection())
            {
                return DataAccessStatic.GetTokenNodeName(tokenNodeID, conn, this.m_eCurrentSchemaVersion, null, this.m_oCache, this.m_oCacheSettings);
            }
        }

        /// <summary>
        /// Reverse of GetTokenNodeName, mapping a name to its ID with the same connection, schema
        /// version and cache arguments.
        /// </summary>
        public int GetTokenNodeID(string tokenNodeName)
        {
            using (OnDemandConnection conn = this.CreateOnDemandConnection())
            {
                return DataAccessStatic.GetTokenNodeID(tokenNodeName, conn, this.m_eCurrentSchemaVersion, null, this.m_oCache, this.m_oCacheSettings);
            }
        }
        /// <summary>
        /// Opens a connection that lives only for this call and delegates to the private overload
        /// that takes the connection.
        /// </summary>
        public DimensionList GetWindowDimensions(int WID, int WSID)
        {
            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                return this.GetWindowDimensions(WID, WSID, pplusConn);
            }
        }

        /// <summary>
        /// Loads the dimensions linked to window WID in DimensionOrder. From schema 2_0_0_24 onward
        /// this is the GetWindowDimensions stored procedure; before that it is an inline join of
        /// WindowDimensions and WindowsToDimensions. Each row goes through LoadDimensionReader with
        /// RequireAllUnits loading turned on, and then the answers are loaded on the same
        /// connection.
        /// </summary>
        private DimensionList GetWindowDimensions(int WID, int WSID, SqlConnection pplusConn)
        {
            // get the dimension
            string sqlStr;
            DimensionList dl = new DimensionList();

            // The same version test is repeated when the command type is set below, so both tests
            // must use the same threshold or the text and its command type will not match.
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_24)
            {
                sqlStr = "GetWindowDimensions";
            }
            else
            {
                sqlStr = "select WindowDimensions.*, WindowsToDimensions.DefinesStandard ";
                sqlStr += "FROM WindowDimensions with (NOLOCK)  INNER JOIN WindowsToDimensions  with (NOLOCK)  ON WindowDimensions.DimensionID = WindowsToDimensions.DimensionID ";
                sqlStr += "where WindowsToDimensions.WindowID = " + WID.ToString() + " ";
                sqlStr += "order by DimensionOrder";
            }

            SqlCommand cmd = new SqlCommand(sqlStr, pplusConn);
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_24)
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@WID", WID);
            }
            else
            {
                cmd.CommandType = CommandType.Text;
            }
            // The reader has to be closed before LoadDimensionAnswers reuses pplusConn, because a
            // SqlConnection without MARS allows only one open reader; the finally block closes it
            // even when a row fails to map.
            SqlDataReader rd = cmd.ExecuteReader();

            try
            {
                while (rd.Read())
                {
                    Dimension d = this.LoadDimensionReader(rd, TranslationTables.WindowDimensions, true);
                    // DefinesStandard is unboxed as an int, so the column must hold a non-null
                    // int; 1 gives true and any other value gives false.
                    d.DefinesStandard = ((int)rd["DefinesStandard"] == 1);
                    dl.Add(d);
                }
            }
            finally
            {
                rd.Close();
            }

            //Load all of the standard dimension answers if applicable
            DataAccessStatic.LoadDimensionAnswers(WID, dl, TranslationTables.Window_Dimensions, true, pplusConn, this.m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oTranslator);

            // The list is empty, not null, when the window has no dimension rows.
            return dl;

        }

        /// <summary>
        /// Opens a connection for the call and delegates to the private overload.
        /// </summary>
        public DimensionList GetWindowSetDimensions(int WSID)
        {
            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                return this.GetWindowSetDimensions(WSID, pplusConn);
            }
        }

        /// <summary>
        /// Loads the dimensions of window set WSID in DimensionOrder. Display names are translated
        /// through DimensionDisplayNames, answers through Dimensions, and
        /// RequireAllUnitsInWindowSetSelected is not read, because false is passed to
        /// LoadDimensionReader.
        /// </summary>
        private DimensionList GetWindowSetDimensions(int WSID, SqlConnection pplusConn)
        {
            // get the dimension
            DimensionList dl = new DimensionList();

            SqlCommand cmd = null;
            // Before schema 2_0_0_24 the inline query relies on the SqlCommand default of
            // CommandType.Text.
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_24)
            {
                cmd = new SqlCommand("GetWindowSetDimensions", pplusConn);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.Parameters.AddWithValue("@WSID", WSID);
            }
            else
            {
                cmd = new SqlCommand("select Dimensions.* FROM Dimensions with (NOLOCK) INNER JOIN WindowSetsToDimensions"
                            + " as wstd with (NOLOCK) ON Dimensions.DimensionID = wstd.DimensionID WHERE wstd.WindowSetID = " + WSID.ToString() + " order by DimensionOrder", pplusConn);
            }
            // Closed in the finally block before LoadDimensionAnswers runs on the same connection.
            SqlDataReader rd = cmd.ExecuteReader();

            try
            {
                while (rd.Read())
                {
                    dl.Add(LoadDimensionReader(rd, TranslationTables.DimensionDisplayNames, false));
                }
            }
            finally
            {
                rd.Close();
            }

            // Answers are keyed by the window set ID here, while the window path keys them by
            // window ID.
            DataAccessStatic.LoadDimensionAnswers(WSID, dl, TranslationTables.Dimensions, true, pplusConn, this.m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oTranslator);

            return dl;
        }

        /// <summary>
        /// Maps the current reader row to a Dimension. DimensionID, uomConvert, DisplayName,
        /// locked, MeasurementType, QuestionType, DimensionValue, Visible and DimensionOrder are
        /// read without checks, so they must be present and non-null. Newer columns are read only
        /// when the schema version has them and they are not DBNull. eTranslationTable picks the
        /// translation table for the display name and the info links.
        /// </summary>
        private Dimension LoadDimensionReader(SqlDataReader reader, WeltaRia.TranslationTables eTranslationTable, bool LoadRequireAllUnits)
        {
            Dimension d = new Dimension();
            d.DimensionID = (Guid)reader["DimensionID"];
            // uomConvert is stored as an int; Convert.ToBoolean turns 0 into false and any other
            // value into true.
            d.ConvertUOM = Convert.ToBoolean((int)reader["uomConvert"]);
            // The translation is keyed by the dimension ID string and the field name
            // "DisplayName", so DimensionID must be assigned first.
            d.DisplayName = DataAccessStatic.Translate(reader["DisplayName"].ToString(), eTranslationTable, d.DimensionID.ToString(), "DisplayName", this.m_bEnableTranslator, m_oTranslator);
            d.Locked = Convert.ToBoolean((int)reader["locked"]);
            d.MeasurementKind = (WeltaRia.MeasurementTypes)reader["MeasurementType"];
            d.QuestionType = (WeltaRia.QuestionTypes)reader["QuestionType"];
            // When CommonLogicValue is DBNull the property keeps its default.
            if (reader["CommonLogicValue"] != DBNull.Value)
            {
                d.CommonLogicValue = ((CommonLogicValues)reader["CommonLogicValue"]);
            }
            // The version test comes first and short-circuits, because the reader indexer throws
            // IndexOutOfRangeException for a column that older schemas do not return.
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_3 && reader["IncludeInAttributeDisplay"] != DBNull.Value)
            {
                d.IncludeInAttributeDisplay = Convert.ToBoolean(reader["IncludeInAttributeDisplay"]);
            }
            // Both consistency-check columns exist only from schema 2_0_1_0 onward, and each null
            // value leaves its property unchanged.
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_1_0)
            {
                if (reader["ConsistencyCheck"] != DBNull.Value)
                {
                    d.CheckConsistency = Convert.ToBoolean(reader["ConsistencyCheck"]);
                }
                
                if (reader["ConsistencyCheckLockedForExternal"] != DBNull.Value)
                {
                    d.InconsistencyCheckLocked = Convert.ToBoolean(reader["ConsistencyCheckLockedForExternal"]);
                }
            }

            // Only GetWindowDimensions passes true, so this column is read only for window
            // dimensions.
            if (LoadRequireAllUnits)
            {
                if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_10)
                {
                    if (reader["RequireAllUnitsInWindowSetSelected"] != DBNull.Value)
                    {
                        d.RequireAllUnitsInWindowSetSelected = Convert.ToBoolean(reader["RequireAllUnitsInWindowSetSelected"]);
                    }
                }
            }
            // BackendName falls back to the raw, untranslated DisplayName column in two cases:
            // when the value is null, and when reading it throws, for example when the column is
            // absent from the result set.
            try
            {
                if (reader["BackendName"] != DBNull.Value)
                {
                    d.BackendName = (string)reader["BackendName"];
                }
                else
                {
                    d.BackendName = reader["DisplayName"].ToString();
                }
            }
            catch
            {
                d.BackendName = reader["DisplayName"].ToString();
            }

            // UnansweredStopType is unboxed as an int and then cast to StopTypeEnum, so the column
            // must be an int.
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_14)
            {
                if (reader["UnansweredStopType"] != DBNull.Value)
                {
                    d.UnansweredStopType = (StopTypeEnum)(int)reader["UnansweredStopType"];
                }
            }

            if(this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_25)
            {
                if (reader["ShowAlternateUOM"] != DBNull.Value)
                {
                    d.ShowAlternateUOM = Convert.ToBoolean(reader["ShowAlternateUOM"]);
                }
            }

            // From schema 3_0_0_0 onward, info links are read from the same row, using the same
            // translation table and the same dimension ID key.
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_3_0_0_0)
            {
                DataAccessStatic.AddInfoLinks(
                    (IInfoLinkEntity)d
                    , (IDataReader)reader
                    , eTranslationTable
                    , d.DimensionID.ToString()
                    , this.m_bEnableTranslator
                    , this.m_oTranslator);

            }

            // DimensionValue must be a SQL float, which comes back as a double. It is narrowed to
            // float and recorded as answered by the database; for example, 0.1 becomes the nearest
            // float, 0.1f.
            double val = (double)reader["DimensionValue"];
            d.SetValueAndAnsweredBy((float)val, AnsweredBy.Database);
            d.Visible = Convert.ToBoolean((int)reader["Visible"]);
            // Order comes from DimensionOrder, the same column the queries sort by.
            d.Order = (int)reader["DimensionOrder"];

            return d;

        }

        /// <summary>
        /// Loads the dimensions of window group WGID. Before schema 2_0_0_12 no query runs and an
        /// empty list is returned. From 2_0_0_24 onward the stored procedure is used; between those
        /// versions the inline join is used.
        /// </summary>
        public DimensionList GetWindowGroupDimensions(int WGID)
        {
            // get the dimension

            DimensionList dl = new DimensionList();
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_12)
            {
                using (SqlConnection pplusConn = this.GetSQLConnection())
                {
                    SqlCommand cmd = null;
                    if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_24)
                    {
                        cmd = new SqlCommand("GetWindowGroupDimensions", pplusConn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@WGID", WGID);
                    }
                    else
                    {
                        cmd = new SqlCommand("select wgd.* FROM WindowGroupDimensions wgd with (NOLOCK) INNER JOIN WindowGroupsToDimensions" +
                                " wgtd with (NOLOCK) ON wgd.DimensionID = wgtd.DimensionID WHERE wgtd.WindowGroupID = " + WGID.ToString() + " order by DimensionOrder", pplusConn);
                    }
                    // Closed in the finally block before the answers are loaded on the same
                    // connection.
                    SqlDataReader rd = cmd.ExecuteReader();

                    try
                    {
                        while (rd.Read())
                        {
                            // Display names are translated through WindowGroups and answers
                            // through WindowGroupDimensionAnswers, and RequireAllUnits loading is
                            // off.
                            dl.Add(LoadDimensionReader(rd, TranslationTables.WindowGroups, false));
                        }
                    }
                    finally
                    {
                        rd.Close();
                    }

                    DataAccessStatic.LoadDimensionAnswers(WGID, dl, TranslationTables.WindowGroupDimensionAnswers, true, pplusConn, this.m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oTranslator);
                }
            }

            return dl;
        }                              

        /// <summary>
        /// Loads the layout questions of window set WSID through DataAccessStatic; the true and
        /// null arguments are passed as they stand.
        /// </summary>
        public QuestionList GetWindowSetLayoutQuestions(int WSID)
        {
            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                return DataAccessStatic.GetWindowSetLayoutQuestions(WSID, this.m_eCurrentSchemaVersion, true, null, this.m_bEnableTranslator, this.m_oTranslator, pplusConn, this.m_oAppConfig);
            }
        }

        /// <summary>
        /// Looks up a global setting by name through RunCachedLookup under the GlobalSystemSetting
        /// cache type. The delegate that queries the database takes m_sLocker and opens its own
        /// connection for that query.
        /// </summary>
        public float GetGlobalSystemSetting(string Name)
        {
            return DataAccessStatic.RunCachedLookup<float>(m_oCache, m_oCacheSettings, DataAccessCacheTimeToLiveSettings.CacheTypes.GlobalSystemSetting, Name, () =>
            {
                lock (m_sLocker)
                {
                    using (SqlConnection pplusConn = this.GetSQLConnection())
                    {
                        return DataAccessStatic.GetGlobalSystemSetting(Name, pplusConn);
                    }
                }
            });
        }

        /// <summary>
        /// Opens a connection for the call and delegates to the private overload.
        /// </summary>
        public SystemSettingList GetWindowSystemSettings(int WID)
        {
            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                return this.GetWindowSystemSettings(WID, pplusConn);
            }
        }

        /// <summary>
        /// Loads the settings of window WID through a stored procedure whose name depends on the
        /// schema: GetWindowSystemSettings from 2_0_0_16 onward, sp_GetWindowSystemSettings before
        /// that. The result is null, not an empty list, when no rows come back, so callers must
        /// check for null.
        /// </summary>
        private SystemSettingList GetWindowSystemSettings(int WID, SqlConnection pplusConn)
        {
            string sqlStr;
            DataSet ds;
            SystemSetting sa;
            SystemSettingList sl = null;
            if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_16)
            {
                sqlStr = "GetWindowSystemSettings";
            }
            else
            {
                sqlStr = "sp_GetWindowSystemSettings";
            }

            SqlCommand sqlCmd = new SqlCommand(sqlStr, pplusConn);
            sqlCmd.CommandType = CommandType.StoredProcedure;
            // The window ID is sent as a typed int parameter for both procedure names.
            sqlCmd.Parameters.Add("@WID", SqlDbType.Int).Value = WID;

            SqlDataAdapter da = new SqlDataAdapter(sqlCmd);
            ds = new DataSet();
            da.Fill(ds, "Settings");

            // Tables[0] is the "Settings" table filled just above.
            if (ds.Tables[0].Rows.Count > 0)
            {
                sl = new SystemSettingList();
                foreach (DataRow dr in ds.Tables[0].Rows)
                {
                    sa = new SystemSetting();
                    sa.ID = (Guid)dr["ID"];
                    sa.Name = (string)dr["Name"];
                    // SysValue must be a non-null double; it is narrowed to float.
                    double tmp = (double)dr["SysValue"];
                    sa.Value = (float)tmp;
                    sl.Add(sa);
                }
            }
            return sl;
        }
        public SystemSettingList GetWindowSetSystemSettings(int WSID)
        {
            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                return this.GetWindowSetSystemSettings(WSID, pplusConn);
            }
        }

        /// <summary>
        /// Delegates to DataAccessStatic with the current schema version; the true argument is
        /// passed as it stands.
        /// </summary>
        private SystemSettingList GetWindowSetSystemSettings(int WSID, SqlConnection pplusConn)
        {
            return DataAccessStatic.GetWindowSetSystemSettings(WSID, this.m_eCurrentSchemaVersion, true, pplusConn);            
        }

        /// <summary>
        /// Builds the vertical mulls for a grid of NumberWide by NumberHigh units, one for each gap
        /// between columns in each row: NumberHigh * (NumberWide - 1). For example, 3 wide and 2
        /// high gives 2 * 2 = 4 mulls, and 0 wide gives a negative count that is clamped to 0.
        /// m_sLocker is held for the whole loop, and GetWindowSetMullByOrientation takes it again;
        /// a C# lock allows this re-entry on the same thread.
        /// </summary>
        public object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh)
        {
            lock (m_sLocker)
            {
                int iVMullCnt = NumberHigh * (NumberWide - 1);
                if (iVMullCnt < 0)
                    iVMullCnt = 0;

                MullList ml = new MullList(NumberWide * NumberHigh);
                for (int i = 0; i < iVMullCnt; i++)
                {
                    // Each call returns its own clone with a new MullID, so the list holds
                    // distinct objects. A null result, meaning no window set row, is skipped.
                    Mull vMull = (Mull)this.GetWindowSetVMull(WSID);
                    if (vMull != null)
                        ml.Add(vMull);
                }

                return ml;
            }
        }

        /// <summary>
        /// Gets the child product groups for the mull options, and determines which of the mull options will be displayed based on the productGroupKey combined with the filter rules.
        /// </summary>
        /// <param name="mull">The <see cref="Mull"/> object</param>
        /// <param name="WSID">The WindowSetID</param>
        /// <param name="type">The mull orientation</param>
        /// <param name="bUseProductGroups">Set to true to use filter types to hide/show mull options</param>
        /// <param name="oProductGroupKey">A product group key containing all the information needed to filter</param>
        private void LoadExtensibleMullAnswers(Mull mull, int WSID, WeltaRia.MullOrientations type, bool bUseProductGroups, ProductGroupKey oProductGroupKey)
        {
            // Loads the extensible mull options on a connection of their own, passing the product
            // group state and the centralized filter rules to DataAccessStatic.
            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                DataAccessStatic.LoadExtensibleMullOptions(mull, WSID, type, bUseProductGroups, oProductGroupKey, pplusConn, this.UsedProductGroupObjectFilterTypes, m_eCurrentSchemaVersion, m_gClientID, m_sBizSegmentCode, m_oProductGroupHelper, this.ProductGroups, m_bEnableTranslator, m_oTranslator, this.CentralizedProductFilterRules);
            }
        }

        /// <summary>
        /// Load the mull answers, using the appropriate technique for the schema in use.
        /// </summary>
        /// <param name="oMull">The mull definition</param>
        /// <param name="eType">The mull orientation</param>
        /// <param name="WSID">The current WindowSetID</param>
        /// <param name="bUseProductGroups">Determines filter types to apply to mull answers</param>
        /// <param name="oProductGroupKey">Product groups used to determine how to filter mulls</param>
        private void LoadMullAnswers(Mull oMull, int WSID, WeltaRia.MullOrientations eType, bool bUseProductGroups, ProductGroupKey oProductGroupKey)
        {
            // Extensible options are loaded only when the app config enables the extended
            // structure and the schema is at least 2_0_0_13. The standard query below runs in
            // every case and assigns oMull.Answers.
            if (this.m_oAppConfig.UseExtendedMullDatabaseStructure && this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_13)
            {
                this.LoadExtensibleMullAnswers(oMull, WSID, eType, bUseProductGroups, oProductGroupKey);
            }

            SqlCommand cmd;
            MullAnswer ma;
            AnswerList al;
            SqlDataReader rd;
            double mtmpDouble;

            using (SqlConnection pplusConn = this.GetSQLConnection())
            {
                // From schema 2_0_0_44 onward, the LoadMullAnswers procedure takes the orientation
                // as an int @Type. Older schemas use an inline join filtered by window set and
                // orientation and ordered by mullorder.
                if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_44)
                {
                    cmd = new SqlCommand("LoadMullAnswers", pplusConn);
                    cmd.CommandType = CommandType.StoredProcedure;
                    SqlParameter orientationParam = new SqlParameter("@Type", SqlDbType.Int);
                    orientationParam.Value = (int)eType;
                    cmd.Parameters.Add(orientationParam);
                }
                else
                {
                    cmd = new SqlCommand("SELECT mullvalues.* " +
                                            "FROM MullValues with (NOLOCK)  INNER JOIN (WindowSets  with (NOLOCK)  INNER JOIN WindowSetsToMulls  with (NOLOCK)  ON WindowSets.WindowSetID = WindowSetsToMulls.WindowSetID) ON MullValues.MullID = WindowSetsToMulls.MullID " +
                                            "where WindowSetsToMulls.WindowSetID = @WindowSetID and " +
                                                "Mullvalues.MullOrientation = " + Convert.ToInt32(eType).ToString() + " " +
                                            "order by mullorder"
                                            , pplusConn);
                    cmd.CommandType = CommandType.Text;
                }

                // @WindowSetID is added to whichever command was built above.
                SqlParameter WindowSetIDParameter = new SqlParameter("@WindowSetID", SqlDbType.Int);
                WindowSetIDParameter.Value = WSID;
                cmd.Parameters.Add(WindowSetIDParameter);
                // CommandBehavior.CloseConnection closes pplusConn when the reader is disposed;
                // the outer using disposes the connection as well.
                using (rd = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    LinkedObjectsForProductGroups productGroupFilterObjectType = (eType == MullOrientations.Horizontal) ? LinkedObjectsForProductGroups.HorizontalMullOption : LinkedObjectsForProductGroups.VerticalMullOption;
                    // The default rule applies only when product groups are enabled and the Mull
                    // filter type appears in UsedProductGroupObjectFilterTypes. The conditional
                    // rule needs the flag for the current orientation's mull option.
                    bool defaultFilteringRuleExists = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Mull, this.UsedProductGroupObjectFilterTypes));
                    bool conditionalFilteringRuleExists = (bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed((eType == MullOrientations.Horizontal) ? LinkedObjectsForProductGroupsFlags.HorizontalMullOption : LinkedObjectsForProductGroupsFlags.VerticalMullOption, this.UsedProductGroupObjectFilterTypes));
                    bool centralizedMullRulesExist = false;
                    bool centralizedMullOptionRulesExist = false;
                    CentralizedProductFilterRuleSet laRuleSet = null;

                    // Centralized rules are considered only when the rule set is non-null and
                    // non-empty. The orientation decides which mull-level flag and which
                    // option-level flag are checked.
                    if (this.CentralizedProductFilterRules != null && this.CentralizedProductFilterRules.Count > 0)
                    {
                        laRuleSet = this.CentralizedProductFilterRules;
                        if (eType == MullOrientations.Horizontal)
                        {
                            centralizedMullRulesExist = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Mull_HorizMull, this.CentralizedProductFilterRules.UsedFilterTypes);
                            centralizedMullOptionRulesExist = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.HorizMullOption, this.CentralizedProductFilterRules.UsedFilterTypes);
                        }
                        else
                        {
                            centralizedMullRulesExist = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.Mull_VertMull, this.CentralizedProductFilterRules.UsedFilterTypes);
                            centralizedMullOptionRulesExist = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.VertMullOption, this.CentralizedProductFilterRules.UsedFilterTypes);
                        }
                        if (centralizedMullRulesExist || centralizedMullOptionRulesExist)
                        {
                            // The hash is built only when one of the centralized flags is in use.
                            // Both variables are passed by ref, so laRuleSet and oProductGroupKey
                            // may be replaced.
                            DataAccessStatic.BuildProductFilterRulesHash(ref laRuleSet, ref oProductGroupKey);
                        }
                    }

                    al = new AnswerList();

                    // Each row starts as Show and goes through a chain of rules. The default rule
                    // runs first. The conditional rule runs only if the result is still Show. The
                    // centralized mull rule then overrides whatever came before. The centralized
                    // option rule runs last if the result is Show or Hide. For example, if the
                    // default rule gives Hide, the conditional rule is skipped, but the
                    // centralized mull rule can still return Show.
                    while (rd.Read())
                    {
                        ma = new MullAnswer();

                        // When MullID is null, ma.ID stays at the default Guid, and that value is
                        // what the translation and filter keys then use.
                        if (rd["MullID"] != DBNull.Value) { ma.ID = (Guid)rd["MullID"]; }
                        if (rd["DisplayName"] != DBNull.Value)
                            ma.DisplayName = DataAccessStatic.Translate(rd["DisplayName"].ToString(), TranslationTables.MullAnswers, ma.ID.ToString(), "DisplayName", this.m_bEnableTranslator, m_oTranslator);
                        if (rd["MullValue"] != DBNull.Value) 
                        { 
                            mtmpDouble = (double)rd["MullValue"]; 
                            ma.FloatValue = (float)mtmpDouble; 
                        }
                        FilteringTypes productGroupFilteringType = FilteringTypes.Show;
                        // Cleared before the helper calls, which receive ma.
                        ma.ActiveProductGroup = null;
                        if (defaultFilteringRuleExists)
                        {
                            // The key for the default rule carries only the object type and the
                            // answer ID.
                            oProductGroupKey.SetData(LinkedObjectsForProductGroups.Mull, ma.ID);
                            productGroupFilteringType = this.m_oProductGroupHelper.GetObjectFilterType(this.ProductGroups, oProductGroupKey, m_gClientID, m_sBizSegmentCode, ma); //determine whether to use the default filter rule
                        }
                        if (conditionalFilteringRuleExists && productGroupFilteringType == FilteringTypes.Show)
                        {
                            // The key for the conditional rule also carries the window set ID, so
                            // rules can differ per window set.
                            oProductGroupKey.SetData(productGroupFilterObjectType, WSID, ma.ID);
                            productGroupFilteringType = this.m_oProductGroupHelper.GetObjectFilterType(this.ProductGroups, oProductGroupKey, m_gClientID, m_sBizSegmentCode, ma); //get the conditional rule data
                        }
                        LinkedObjectsForProductGroups? eCentralizedFilterObjectType = null;
                        if (centralizedMullRulesExist)
                        {
                            eCentralizedFilterObjectType = (eType == MullOrientations.Horizontal) ? LinkedObjectsForProductGroups.Mull_HorizMull : LinkedObjectsForProductGroups.Mull_VertMull;
                            // The centralized mull-level key carries only the orientation's object
                            // type.
                            oProductGroupKey.SetData(eCentralizedFilterObjectType.Value, null, null, null, null);
                            productGroupFilteringType = laRuleSet.DetermineObjectRuleFilterType(oProductGroupKey);
                        }
                        // The option-level rule is skipped for any result other than Show or Hide,
                        // so those results are kept as they are.
                        if ((productGroupFilteringType == FilteringTypes.Show || productGroupFilteringType == FilteringTypes.Hide) && centralizedMullOptionRulesExist)
                        {
                            eCentralizedFilterObjectType = (eType == MullOrientations.Horizontal) ? LinkedObjectsForProductGroups.HorizMullOption : LinkedObjectsForProductGroups.VertMullOption;
                            // The option-level key adds the answer ID, so each answer can be
                            // filtered on its own.
                            oProductGroupKey.SetData(eCentralizedFilterObjectType.Value, null, ma.ID, null, null);
                            productGroupFilteringType = laRuleSet.DetermineObjectRuleFilterType(oProductGroupKey);
                        }
                        ma.FilterType = productGroupFilteringType;
                        // Visible is unboxed as an int and must be non-null.
                        ma.Visible = Convert.ToBoolean((int)rd["Visible"]);

                        // A null MullType becomes MullTypes.Standard.
                        if (rd["MullType"] != DBNull.Value)
                        {
                            ma.mullType = (MullTypes)Convert.ToInt32(rd["MullType"]);
                        }
                        else
                        {
                            ma.mullType = MullTypes.Standard;
                        }

                        // BackendName falls back to the translated DisplayName, both when the
                        // value is null and when reading the column throws. A DisplayName that was
                        // null is never assigned, so the fallback is the MullAnswer default.
                        try
                        {
                            if (rd["BackendName"] != DBNull.Value)
                            {
                                ma.BackendName = (string)rd["BackendName"];
                            }
                            else
                            {
                                ma.BackendName = ma.DisplayName;
                            }
                        }
                        catch
                        {
                            ma.BackendName = ma.DisplayName;
                        }

                        // The help columns exist only from schema 2_0_0_48 onward. HelpDescription
                        // is translated with the answer ID as its key and "HelpDescription" as the
                        // field name.
                        if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_48)
                        {
                            if (rd["HelpImage"] != DBNull.Value)
                            {
                                ma.HelpImage = (string)rd["HelpImage"];
                            }

                            if (rd["HelpDescription"] != DBNull.Value)
                            {
                                ma.HelpDescription = DataAccessStatic.Translate(rd["HelpDescription"].ToString(), TranslationTables.MullAnswers, ma.ID.ToString(), "HelpDescription", this.m_bEnableTranslator, m_oTranslator);
                            }
                        }

                        al.Add(ma);
                    }
                    // The answers keep the query's row order; when no rows come back, the mull
                    // gets an empty list.
                    oMull.Answers = al;
                }
            }            
        }

        /// <summary>
        /// Under m_sLocker, looks for WSID in the cache for the requested orientation. On a miss it
        /// queries the window set's maximum, minimum and question type, builds a Mull, loads its
        /// answers, sets a starting value and caches the result. It returns a clone with a new
        /// MullID, or null when the query returns no row.
        /// </summary>
        private Mull GetWindowSetMullByOrientation(int WSID, WeltaRia.MullOrientations eOrientation)
        {
            lock (m_sLocker)
            {
                ZALDETIACacheGeneric<int, Mull> oCacheDomain = eOrientation == MullOrientations.Horizontal ? this.m_HMullCache : this.m_VMullCache;
                Mull oCacheMull = oCacheDomain.GetData(WSID);
                if (oCacheMull == null)
                {
                    SqlCommand cmd;
                    using (SqlConnection pplusConn = this.GetSQLConnection())
                    {
                        if (this.m_eCurrentSchemaVersion >= SchemaVersionEnum.Version_2_0_0_44)
                        {
                            // The stored procedure receives the orientation as "H" or "V" in a
                            // VarChar(2) parameter.
                            string sOrientation = (MullOrientations.Horizontal) == eOrientation ? "H" : "V";
                            
                            cmd = new SqlCommand("GetWindowSetMullByOrientation", pplusConn);
                            cmd.CommandType = CommandType.StoredProcedure;
                            SqlParameter orientationParam = new SqlParameter("@Orientation", SqlDbType.VarChar, 2);
                            orientationParam.Value = sOrientation;
                            cmd.Parameters.Add(orientationParam);
                        }
                        else
                        {
                            // The inline query selects maximum, minimum and type in that order,
                            // because the rows are read by position as rd[0], rd[1] and rd[2]. The
                            // stored procedure must return the same order.
                            cmd = new SqlCommand("select " +
                                (eOrientation == MullOrientations.Horizontal ? "MaximumHMull,MinimumHMull,HMullType" : "MaximumVMull,MinimumVMull,VMullType") +
                                " from windowsets where windowsetID = @WindowSetID" +
                                "", pplusConn);
                            cmd.CommandType = CommandType.Text;
                        }
                        SqlParameter WindowSetIDParameter = new SqlParameter("@WindowSetID", SqlDbType.Int);
                        WindowSetIDParameter.Value = WSID;
                        cmd.Parameters.Add(WindowSetIDParameter);
                        using (SqlDataReader rd = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Every row rebuilds oCacheMull and calls AddData; the mull from the
                            // last row read is the one returned.
                            while (rd.Read())
                            {
                                // Product group filtering of the answers is turned on only when
                                // the app config sets UseProductGroupDates, and only then is a
                                // fresh ProductGroupKey created.
                                bool useProductGroupDates = (this.m_oAppConfig != null && this.m_oAppConfig.UseProductGroupDates);
                                ProductGroupKey oProductGroupKey = (useProductGroupDates) ? new ProductGroupKey() : null;

                                oCacheMull = new Mull(eOrientation);
                                oCacheMull.MaxValue = (float)Convert.ToDouble(rd[0]);
                                oCacheMull.MinValue = (float)Convert.ToDouble(rd[1]);
                                oCacheMull.DisplayName = "Mull";
                                oCacheMull.ConvertUOM = true;
                                oCacheMull.Locked = false;
                                oCacheMull.MullType = MullTypes.Standard;
                                oCacheMull.MullTypeAnsweredBy = AnsweredBy.Database;

                                // rd[2] is unboxed straight to MullQuestionTypes, so the type
                                // column must be an int.
                                oCacheMull.QuestionType = (MullQuestionTypes)rd[2];

                                oCacheMull.WSID = WSID;
                                // The answers are loaded before the starting value is set, because
                                // an MCHoriz mull takes its value from the first answer.
                                this.LoadMullAnswers(oCacheMull, WSID, eOrientation, useProductGroupDates, oProductGroupKey);

                                // A Float mull starts at MinValue. An MCHoriz mull takes its first
                                // answer's value. Any other question type gets no starting value.
                                if (oCacheMull.QuestionType == MullQuestionTypes.Float)
                                {
                                    oCacheMull.Value = oCacheMull.MinValue;
                                }
                                else if (oCacheMull.QuestionType == MullQuestionTypes.MCHoriz)
                                {
                                    if (oCacheMull.Answers.Count > 0)
                                    {
                                        oCacheMull.CurrentAnswer = oCacheMull.Answers[0];
                                        oCacheMull.Value = oCacheMull.CurrentAnswer.FloatValue;
                                        oCacheMull.AnsweredBy = AnsweredBy.Database;
                                        oCacheMull.MullValueAnsweredBy = AnsweredBy.Database;
                                    }
                                    else if (eOrientation == MullOrientations.Vertical)
                                    {
                                        if (this.m_oAppConfig.ShowAlignedWithMull)
                                        {
                                            oCacheMull.MullType = MullTypes.Aligned;
                                            oCacheMull.MullTypeAnsweredBy = AnsweredBy.Database;
                                            oCacheMull.AnsweredBy = AnsweredBy.Database;
                                        }
                                        else
                                        {
                                            // The using blocks dispose the reader and the
                                            // connection as this exception leaves the method, and
                                            // nothing is cached for WSID, so the next call queries
                                            // again.
                                            throw new Exception("There are no available Mull Answers in this Windowset.");
                                        }
                                    }
                                }
                                
                                // The fully built mull, with answers and starting value, is what
                                // gets stored as the cache entry.
                                oCacheDomain.AddData(oCacheMull, WSID);
                            }
                        }
                    }
                }
                // Callers get a clone rather than the cached instance, and each copy gets its own
                // MullID so that mulls placed in one window set can be told apart.
                if (oCacheMull != null)
                {
                    oCacheMull = (Mull)oCacheMull.Clone();
                    oCacheMull.MullID = Guid.NewGuid();
                }
                return oCacheMull;
            }
        }
        /// <summary>
        /// Returns the horizontal mull template of the window set, or null when the window set row
        /// is missing.
        /// </summary>
        public object GetWindowSetHMull(int WSID)
        {
            return this.GetWindowSetMullByOrientation(WSID, MullOrientations.Horizontal);
        }

        /// <summary>
        /// Returns the vertical mull template of the window set, or null; GetWindowSetVMulls calls
        /// this once for each vertical mull it builds.
        /// </summary>
        public object GetWindowSetVMull(int WSID)
        {
            return this.GetWindowSetMullByOrientation(WSID, MullOrientations.Vertical);
        }
       
    }
}
