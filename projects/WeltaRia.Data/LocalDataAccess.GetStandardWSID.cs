/*
 * Reads window-standard and mull data from the application database connection and result data
 * from a separate design-point database opened through OLE DB. GetStandardWSID maps a standard
 * GUID to its integer WSID. LoadMullAnswers uses such a WSID to build a mull's answer list,
 * passing each answer through product-group and centralized filter rules. GetResults turns the
 * result IDs for a WSID and size into Result objects. Each Result gets its window and windowset
 * questions and dimensions from one shared connection, while every nested answer query opens and
 * closes its own connection. Each loader is wrapped in a pair of AddDebugTrace/EndDebugTrace
 * calls.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Data.SqlServerCe;
using System.Data.SQLite;
using System.Runtime.Caching;
using System.Xml.Serialization;
using System.Xml.Schema;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using ZALDETIA.LocalDataAccess;
using WeltaRia;

namespace WeltaRia.Data
{
    public partial class LocalDataAccess : IAppDataAccess
    {
        #region "Standards"
        /// <summary>
        /// Gets the standard unit set ID in the WindowStandards table based on the StandardID guid
        /// </summary>
        /// <param name="StandardID"></param>
        /// <returns></returns>
        public int GetStandardWSID(Guid StandardID)
        {
            // Holds m_oLocker for the whole lookup, so it runs one at a time with the other
            // members of this class that take the same lock on the shared pplusConn connection.
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetStandardWSID");

                DataSet ds;

                int rtn = 0;
                // The GUID is written in its default hyphenated text form inside single quotes, so
                // the lookup compares against StandardID as a string literal.
                string sSQL = "select WSID from WindowStandards where StandardID = '" + StandardID.ToString() + "'";

                using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
                {
                    cmd.CommandType = CommandType.Text;

                    using (DbDataAdapter da = DBFactory.GetDataAdapter(m_ProviderType, cmd))
                    {
                        ds = new DataSet();
                        // Fill puts the query result into the first table of a new DataSet, and
                        // the code then reads Tables[0] from it.
                        da.Fill(ds);
                        // When no row matches, rtn keeps its initial 0, so callers get 0 for an
                        // unknown standard rather than an exception.
                        if (ds.Tables[0].Rows.Count > 0)
                        {
                            // Only the first row's WSID is used, even if more than one row shares
                            // the StandardID.
                            rtn = Convert.ToInt32(ds.Tables[0].Rows[0][0]);
                        }
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return rtn;
            }
        }

        public void DeleteWindowStandard(Guid StandardID)
        {
            lock (m_oLocker)
            {
                throw new NotImplementedException("deletewindowstandard is not implemented in local data access");
            }
        }

        #endregion

        #region "mull answers"
        /// <summary>
        /// Passes all connection, schema, client, product-group, translator and filter-rule state
        /// to the shared static loader, so this instance keeps no logic of its own for extended
        /// mull options.
        /// </summary>
        private void LoadExtensibleMullOptions(Mull mull, int WSID, MullOrientations type, bool bUseProductGroups, ProductGroupKey oProductGroupKey)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadExtensibleMullOptions");
            DataAccessStatic.LoadExtensibleMullOptions(mull, WSID, type, bUseProductGroups, oProductGroupKey, pplusConn, UsedProductGroupObjectFilterTypes, m_eCurrentSchemaVersion, m_gClientID, m_sBizSegmentCode, m_oProductGroupHelper, ProductGroups, m_bEnableTranslator, m_oTranslator, CentralizedProductFilterRules);
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
        }

        /// <summary>
        /// Builds mull.Answers for one window set and one orientation: it queries the mull values
        /// linked to the WSID, then makes one MullAnswer per row with translated names, a filter
        /// type, a visibility flag, a mull type, a backend name and optional help text.
        /// </summary>
        private void LoadMullAnswers(Mull mull, int WSID, MullOrientations type, bool bUseProductGroups, ProductGroupKey oProductGroupKey)
        {
            // The extended options are loaded only when the configuration asks for the extended
            // structure and the schema is at least that version. The standard query below still
            // runs in both cases.
            if (m_oAppConfig.UseExtendedMullDatabaseStructure && m_eCurrentSchemaVersion >= DBSchemaVersions.MullTableExtension_3080)
            {
                LoadExtensibleMullOptions(mull, WSID, type, bUseProductGroups, oProductGroupKey);
            }

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadMullAnswers");

            DataSet ds;

            MullAnswer ma;
            AnswerList Answers;
            double tmp;

            string sSQL = "SELECT mullvalues.* FROM ";
            // SQL Server gets a flat chain of joins. Other providers get the nested, parenthesized
            // join form that Access-style SQL requires when a query has more than one join.
            if (m_ProviderType == DataProviderType.SqlServer)
            {
                sSQL = sSQL + "MullValues INNER JOIN WindowSetsToMulls ON MullValues.MullID = WindowSetsToMulls.MullID INNER JOIN WindowSets ON WindowSets.WindowSetID = WindowSetsToMulls.WindowSetID";
            }
            else
            {
                sSQL = sSQL + "MullValues INNER JOIN (WindowSets INNER JOIN WindowSetsToMulls ON WindowSets.WindowSetID = WindowSetsToMulls.WindowSetID) ON MullValues.MullID = WindowSetsToMulls.MullID";
            }
            // WSID and the orientation's integer value go straight into the filter, and the rows
            // are ordered by mullorder, so the answer list keeps that order.
            sSQL = sSQL + " where WindowSetsToMulls.WindowSetID = " + WSID + " and Mullvalues.MullOrientation = " + Convert.ToInt32(type) + " order by mullorder";

            using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
            {
                cmd.CommandType = CommandType.Text;

                using (DbDataAdapter da = DBFactory.GetDataAdapter(m_ProviderType, cmd))
                {
                    ds = new DataSet();
                    da.Fill(ds);
                    // When the query returns no rows, mull.Answers is left as it was and is not
                    // replaced with an empty list.
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        // Picks the product-group link kind that matches the orientation. The
                        // per-row orientation check keys on it together with the WSID.
                        LinkedObjectsForProductGroups oMullOption = type == MullOrientations.Vertical ? LinkedObjectsForProductGroups.MullVerticalOption : LinkedObjectsForProductGroups.MullHorizontalOption;
                        // Both product-group checks are worked out once per call and are false
                        // whenever bUseProductGroups is false, so no per-row product-group lookup
                        // happens in that case.
                        bool bWindowMullOptionUsed = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.WindowMullOption, UsedProductGroupObjectFilterTypes);
                        bool bOrientationMullOptionUsed = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(type == MullOrientations.Vertical ? LinkedObjectsForProductGroupsFlags.WindowMullVerticalOption : LinkedObjectsForProductGroupsFlags.WindowMullHorizontalOption, UsedProductGroupObjectFilterTypes);

                        bool bAllObjectQuestionsUsed = false;
                        bool bAllObjectAnswersUsed = false;

                        CentralizedProductFilterRuleSet oCentralizedProductFilterRuleSet = null;
                        // The centralized rule set is used only when it exists and holds at least
                        // one rule. Otherwise both all-object flags stay false and
                        // oCentralizedProductFilterRuleSet stays null.
                        if (CentralizedProductFilterRules != null && CentralizedProductFilterRules.Count > 0)
                        {
                            oCentralizedProductFilterRuleSet = CentralizedProductFilterRules;
                            // The vertical and horizontal orientations each have their own "all
                            // objects" and "all answers" filter flags, checked against the rule
                            // set's used filter types.
                            if (type == MullOrientations.Vertical)
                            {
                                bAllObjectQuestionsUsed = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullVerticalAllObjects, oCentralizedProductFilterRuleSet.UsedFilterTypes);
                                bAllObjectAnswersUsed = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullVerticalAllAnswers, oCentralizedProductFilterRuleSet.UsedFilterTypes);
                            }
                            else
                            {
                                bAllObjectQuestionsUsed = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullHorizontalAllObjects, oCentralizedProductFilterRuleSet.UsedFilterTypes);
                                bAllObjectAnswersUsed = LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.MullHorizontalAllAnswers, oCentralizedProductFilterRuleSet.UsedFilterTypes);
                            }
                            if (bAllObjectQuestionsUsed || bAllObjectAnswersUsed)
                            {
                                // The rule hash is built only when one of the all-object checks
                                // will run. The rule set and key are passed by reference, so both
                                // may be updated before the row loop uses them.
                                DataAccessStatic.BuildProductFilterRulesHash(ref oCentralizedProductFilterRuleSet, ref oProductGroupKey);
                            }
                        }

                        Answers = new AnswerList();
                        foreach (DataRow dr in ds.Tables[0].Rows)
                        {
                            ma = new MullAnswer();
                            // MullID becomes the answer ID. The same ID, as a string, is the key
                            // for translating the display name and help description.
                            ma.ID = new Guid(dr["MullID"].ToString());
                            ma.DisplayName = DataAccessStatic.Translate(dr["DisplayName"].ToString(), TranslationTables.MullOptions, ma.ID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator);
                            // The value is read as a double and narrowed to float, so very precise
                            // database values lose digits.
                            tmp = Convert.ToDouble(dr["MullValue"]);
                            ma.FloatValue = (float)tmp;

                            // product group filtering...
                            var eFilterType = FilteringTypes.Visible;
                            ma.ActiveProductGroup = null;
                            // Filtering starts at Visible and runs as a chain. The window-level
                            // product-group check can change it. The orientation check runs only
                            // if the result is still Visible. For example, if the window-level
                            // check returns anything other than Visible, the orientation check is
                            // skipped.
                            if (bWindowMullOptionUsed)
                            {
                                // The same oProductGroupKey object is reused for every row and
                                // every check. Each SetData call resets it to describe the current
                                // object before the helper or rule set reads it.
                                oProductGroupKey.SetData(LinkedObjectsForProductGroups.MullOption, ma.ID);
                                eFilterType = m_oProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, m_gClientID, m_sBizSegmentCode, ma);
                            }
                            if (bOrientationMullOptionUsed && eFilterType == FilteringTypes.Visible)
                            {
                                oProductGroupKey.SetData(oMullOption, WSID, ma.ID);
                                eFilterType = m_oProductGroupHelper.GetObjectFilterType(ProductGroups, oProductGroupKey, m_gClientID, m_sBizSegmentCode, ma);
                            }
                            // When the centralized "all objects" rule is in use, its result
                            // replaces whatever the product-group checks produced, whether or not
                            // that result was Visible.
                            if (bAllObjectQuestionsUsed)
                            {
                                var eTemp = type == MullOrientations.Vertical ? LinkedObjectsForProductGroups.VerticalMullObject : LinkedObjectsForProductGroups.HorizontalMullObject;
                                oProductGroupKey.SetData(eTemp);
                                eFilterType = oCentralizedProductFilterRuleSet.DetermineObjectRuleFilterType(oProductGroupKey);
                            }
                            // The "all answers" rule applies only to answers that are still
                            // Visible or ReadOnlyValue. Its key holds the orientation's option
                            // kind, no WSID, and the answer ID.
                            if ((eFilterType == FilteringTypes.Visible || eFilterType == FilteringTypes.ReadOnlyValue) && bAllObjectAnswersUsed)
                            {
                                var eTemp = type == MullOrientations.Vertical ? LinkedObjectsForProductGroups.VerticalMullOption : LinkedObjectsForProductGroups.HorizontalMullOption;
                                oProductGroupKey.SetData(eTemp, null, ma.ID);
                                eFilterType = oCentralizedProductFilterRuleSet.DetermineObjectRuleFilterType(oProductGroupKey);
                            }
                            // FilterType holds the combined filter result, while Visible comes
                            // separately from the row's own Visible column: any nonzero integer
                            // becomes true and 0 becomes false.
                            ma.FilterType = eFilterType;
                            ma.Visible = Convert.ToBoolean(Convert.ToInt32(dr["Visible"]));
                            // eof product group filtering...

                            try
                            {
                                // A null MullType defaults to InstalledWithAccessories. The
                                // integer is cast directly to the enum, and the catch sets the
                                // same default when the read or conversion throws, for example
                                // when the column is absent.
                                if (dr.IsNull("MullType"))
                                {
                                    ma.mullType = MullTypes.InstalledWithAccessories;
                                }
                                else
                                {
                                    ma.mullType = (MullTypes)Convert.ToInt32(dr["MullType"]);
                                }
                            }
                            catch
                            {
                                ma.mullType = MullTypes.InstalledWithAccessories;
                            }
                            try
                            {
                                // BackendName falls back to the already-translated DisplayName
                                // when the column is null, holds only whitespace, or cannot be
                                // read. For example, a value of "  " trims to length 0 and is
                                // replaced.
                                if (dr["BackendName"] != DBNull.Value)
                                {
                                    ma.BackendName = (string)dr["BackendName"];
                                    if (ma.BackendName.Trim().Length == 0)
                                    {
                                        ma.BackendName = ma.DisplayName;
                                    }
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

                            // The help columns are read only when the schema version is at least
                            // the mull-help version, so older databases are never asked for them.
                            // Null values leave HelpImage and HelpDescription unset.
                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.MullModelHelp_3560)
                            {
                                if( dr["HelpImage"] != DBNull.Value )
                                {
                                    ma.HelpImage = (string)dr["HelpImage"];
                                }
                                if( dr["HelpDescription"] != DBNull.Value )
                                {
                                    ma.HelpDescription = DataAccessStatic.Translate(dr["HelpDescription"].ToString(), TranslationTables.MullOptions, ma.ID.ToString(), "HelpDescription", m_bEnableTranslator, m_oTranslator);
                                }
                            }
                            Answers.Add(ma);
                        }
                        // The new list replaces mull.Answers only after every row has been turned
                        // into an answer, so an exception partway through leaves the earlier
                        // answers in place.
                        mull.Answers = Answers;
                    }
                }
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
        }

        #endregion

        #region "Pricing items"

        public object GetWorkstation(string name)
        {
            lock (m_oLocker)
            {
                throw new NotImplementedException("GetWorkCenter is not implemented in local data access");
            }
        }

        #endregion

        #region "Barcode Information manipulation"

        public object GetWorkstationForMultiLevelBom(string WorkstationName)
        {
            lock (m_oLocker)
            {
                return null;
            }
        }

        public object GetWorkstationForMultiLevelBom(string DeptName, string WorkstationName)
        {
            return null;
        }

        public object GetWorkstationForMultiLevelBom(string BranchName, string DeptName, string WorkstationName)
        {
            return null;
        }

        public object GetMachineAndGroup(string MachineName, string MachineGroupName)
        {
            return null;
        }

        public object GetMachine(string MachineName)
        {
            throw new NotImplementedException();
        }

        public object GetMachine(string WorkstationName, string MachineName)
        {
            throw new NotImplementedException();
        }

        public object GetMachine(string DeptName, string WorkstationName, string MachineName)
        {
            throw new NotImplementedException();
        }

        public object GetMachine(string BranchName, string DeptName, string WorkstationName, string MachineName)
        {
            throw new NotImplementedException();
        }

        public object GetMachineGroup(string GroupName)
        {
            return null;
        }

        public double GetItemMasterPartLeadTime(string Code)
        {
            return 0;
        }

        public double GetItemMasterPartQtyOnHand(string Code)
        {
            return 0;
        }

        public double GetItemMasterPartQtyOnHand(string Code, string LocationCode)
        {
            return 0;
        }

        public string GetItemMasterPartNextSize(string Code, double StartingSize)
        {
            return "";
        }

        public string GetItemMasterPartNextSize(string Code, double StartingSize, string LocationCode)
        {
            return "";
        }

        public double GetItemMasterPartWeight(string Code)
        {
            return 0;
        }

        public double GetItemMasterPartCost(string Code)
        {
            return 0;
        }

        public string GetItemMasterPartDescription(string Code)
        {
            return "";
        }

        public double GetItemMasterPartVolume(string Code)
        {
            return 0;
        }

        public string GetItemMasterAdditionalField1(string Code)
        {
            return "";
        }

        public string GetItemMasterAdditionalField2(string Code)
        {
            return "";
        }

        public bool GetItemMasterSpecialOrder(string Code)
        {
            return false;
        }

        #endregion

        #region "Routing Methods"
        public ArrayList GetRouting(string RouteCode)
        {
            return new ArrayList();
        }

        #endregion

        #region "IDataAccess, IPricingDataAccess Interface Implementations"
        /// <summary>
        /// Returns an empty list when no design-point connection string is set. Otherwise it loads
        /// one full Result for each ID that GetResultIDs returns for the WSID, width and height,
        /// and asks each one for selected questions and answers only.
        /// </summary>
        public ResultList GetResults(int WSID, float Width, float Height)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetResults");
            var rtn = new ResultList();
            if (sDesignPointConnectionString != null)
            {
                var tmp = GetResultIDs(WSID, Width, Height);

                foreach (Guid id in tmp)
                {
                    rtn.Add(GetResult(id, true));
                }
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        /// <summary>
        /// Opens a fresh OLE DB connection to the design-point database, reads the result header,
        /// then fills the four question and dimension lists over that same connection. The finally
        /// block closes the connection even when a query throws.
        /// </summary>
        private Result GetResult(Guid ID, bool SelectedQuestionsOnly)
        {
            // returns a result OBJECT from the design point database based on a result ID guid
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetResult");
            IDbConnection myCon = new OleDbConnection();
            myCon.ConnectionString = sDesignPointConnectionString;
            myCon.Open();
            try
            {

            var rtn = new Result();
            // The columns are selected in the order ID, DPPositive, DPNegative, reportid. The
            // ordinal reads below depend on that order, which is why index 2 is DPNegative and
            // index 1 is DPPositive.
            string sSQL = "select ID, DPPositive, DPNegative, results.reportid from Results inner join reports on reports.reportid = results.reportid where id = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID);

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, myCon))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    // Only the first matching row is read. If none is found, the header fields
                    // keep their default values.
                    if (dr.Read())
                    {
                        rtn.ID = dr.GetGuid(0);
                        rtn.DPNegative = Convert.ToSingle(dr[2]);
                        rtn.DPPositive = Convert.ToSingle(dr[1]);
                        rtn.ReportID = Convert.ToInt32(dr[3]);
                    }
                }
            }

            // The header reader is disposed by this point, so the four child loaders can run their
            // own commands on myCon one after another.
            rtn.WindowQuestions = LoadResultWindowQuestions(rtn.ID, myCon, SelectedQuestionsOnly);
            rtn.WindowsetQuestions = LoadResultWindowsetQuestions(rtn.ID, myCon, SelectedQuestionsOnly);
            rtn.WindowDimensions = LoadResultWindowDimensions(rtn.ID, myCon, SelectedQuestionsOnly);
            rtn.WindowsetDimensions = LoadResultWindowsetDimensions(rtn.ID, myCon, SelectedQuestionsOnly);
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return rtn;
            }
            finally
            {
                myCon.Close();
            }
        }

        /// <summary>
        /// Lists the result's window dimensions, each with its current value marked as answered by
        /// Initial, and loads each dimension's answers while the reader is still open.
        /// </summary>
        private DimensionList LoadResultWindowDimensions(Guid ID, IDbConnection conn, bool SelectedQuestionsOnly)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadResultWindowDimensions");
            var rtn = new DimensionList();

            string sSQL = "select * from ResultWindowDimensions where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID);
            // With SelectedQuestionsOnly set, only rows where selected equals 1 are returned.
            // Either way, the ordering puts selected rows first and sorts by display name within
            // each group.
            if (SelectedQuestionsOnly)
            {
                sSQL = sSQL + " and selected = 1";
            }
            sSQL = sSQL + " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, conn))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Dimension d = new Dimension();
                        d.SetValueAndAnsweredBy(Convert.ToSingle(dr["CurrentFloatValue"]), AnsweredBy.Initial);
                        d.DisplayName = (string)dr["DisplayName"];
                        d.DimensionID = new Guid(dr["DimensionID"].ToString());
                        d.MeasurementKind = (MeasurementTypes)Convert.ToInt32(dr["MeasurementTypes"]);
                        // The answers come from a separate call that opens its own connection, so
                        // that query does not share conn with the reader still open here.
                        d.Answers = LoadResultWindowDimensionAnswers(ID, d.DimensionID, SelectedQuestionsOnly);
                        rtn.Add(d);
                    }
                }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        /// <summary>
        /// Reads the answers for one dimension of one result over a new design-point connection,
        /// which is closed in finally. The selected filter and ordering work the same way as for
        /// dimensions.
        /// </summary>
        private AnswerList LoadResultWindowDimensionAnswers(Guid ID, Guid DimensionID, bool SelectedAnswersOnly)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadResultWindowDimensionAnswers");

            var rtn = new AnswerList();

            IDbConnection myCon = new OleDbConnection();
            myCon.ConnectionString = sDesignPointConnectionString;
            myCon.Open();
            try
            {

            string sSQL = "select * from ResultWindowDimensionAnswers where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID) + " and DimensionID = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, DimensionID);
            if (SelectedAnswersOnly)
            {
                sSQL = sSQL + " and selected = 1";
            }
            sSQL = sSQL + " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, myCon))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Answer a = new Answer();
                        a.ID = new Guid(dr["AnswerID"].ToString());
                        // Dimension answers take their number from the FloatValue column, while
                        // question answers use CurrentFloatValue. StringValue is set to null
                        // explicitly because this table provides no string value.
                        a.FloatValue = Convert.ToSingle(dr["FloatValue"]);
                        a.StringValue = null;
                        a.DisplayName = (string)dr["DisplayName"];
                        a.BackendName = (string)dr["BackendName"];
                        rtn.Add(a);
                    }
                }
            }
            }
            finally
            {
                myCon.Close();
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        /// <summary>
        /// Lists the result's window-level questions with their current float and optional string
        /// values. Each question's answers are loaded from ResultWindowQuestionAnswers while this
        /// reader is still open.
        /// </summary>
        private QuestionList LoadResultWindowQuestions(Guid ID, IDbConnection conn, bool SelectedQuestionsOnly)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadResultWindowQuestions");
            var rtn = new QuestionList();

            string sSQL = "select * from ResultWindowQuestions where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID);
            if (SelectedQuestionsOnly)
            {
                sSQL = sSQL + " and selected = 1";
            }
            sSQL = sSQL + " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, conn))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Question q = new Question();
                        q.CurrentFloatValue = Convert.ToSingle(dr["CurrentFloatValue"]);
                        if (dr["CurrentStringValue"] != DBNull.Value)
                        {
                            q.CurrentStringValue = (string)dr["CurrentStringValue"];
                        }
                        q.DisplayName = (string)dr["DisplayName"];
                        q.QuestionID = new Guid(dr["QuestionID"].ToString());
                        // AnsweredBy is set to Initial after the answers are attached, marking
                        // these values as loaded rather than entered.
                        q.Answers = LoadResultWindowQuestionAnswers(ID, q.QuestionID, SelectedQuestionsOnly);
                        q.AnsweredBy = AnsweredBy.Initial;
                        rtn.Add(q);
                    }
                }
            }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        /// <summary>
        /// Windowset counterpart of the window question answer loader. It reads
        /// ResultWindowsetQuestionAnswers for one result and question over its own connection,
        /// which is closed in finally. A null CurrentStringValue leaves StringValue unset.
        /// </summary>
        private AnswerList LoadResultWindowsetQuestionAnswers(Guid ID, Guid QuestionID, bool SelectedAnswersOnly)
        {
            AnswerList rtn = new AnswerList();

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadResultWindowsetQuestionAnswers");

            IDbConnection myCon = new OleDbConnection();
            myCon.ConnectionString = sDesignPointConnectionString;
            myCon.Open();
            try
            {

            // Both GUIDs are formatted with the ODBC GUID syntax helper, matching the syntax used
            // by the parent queries on the same database.
            string sSQL = "select * from ResultWindowsetQuestionAnswers where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID) + " and QuestionID = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, QuestionID);
            if (SelectedAnswersOnly)
            {
                sSQL = sSQL + " and selected = 1";
            }
            sSQL = sSQL + " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, myCon))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Answer a = new Answer();
                        a.ID = new Guid(dr["AnswerID"].ToString());
                        if (dr["CurrentStringValue"] != DBNull.Value)
                        {
                            a.StringValue = (string)dr["CurrentStringValue"];
                        }
                        a.FloatValue = Convert.ToSingle(dr["CurrentFloatValue"]);
                        a.DisplayName = (string)dr["DisplayName"];
                        a.BackendName = (string)dr["BackendName"];
                        rtn.Add(a);
                    }
                }
            }
            }
            finally
            {
                myCon.Close();
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        /// <summary>
        /// Reads the answers for one window question of one result from ResultWindowQuestionAnswers
        /// over a new design-point connection. It applies the same selected filter and ordering as
        /// the other loaders.
        /// </summary>
        private AnswerList LoadResultWindowQuestionAnswers(Guid ID, Guid QuestionID, bool SelectedAnswersOnly)
        {
            AnswerList rtn = new AnswerList();

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadResultWindowQuestionAnswers");

            IDbConnection myCon = new OleDbConnection();
            myCon.ConnectionString = sDesignPointConnectionString;
            myCon.Open();
            try
            {

            string sSQL = "select * from ResultWindowQuestionAnswers where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID) + " and QuestionID = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, QuestionID);
            if (SelectedAnswersOnly)
            {
                sSQL = sSQL + " and selected = 1";
            }
            sSQL = sSQL + " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, myCon))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Answer a = new Answer();
                        a.ID = new Guid(dr["AnswerID"].ToString());
                        if (dr["CurrentStringValue"] != DBNull.Value)
                        {
                            a.StringValue = (string)dr["CurrentStringValue"];
                        }
                        a.FloatValue = Convert.ToSingle(dr["CurrentFloatValue"]);
                        a.DisplayName = (string)dr["DisplayName"];
                        a.BackendName = (string)dr["BackendName"];
                        rtn.Add(a);
                    }
                }
            }
            }
            finally
            {
                myCon.Close();
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        /// <summary>
        /// Lists the result's windowset-level questions the same way as the window questions, but
        /// from ResultWindowSetQuestions. Each question's answers are loaded from the windowset
        /// answer table.
        /// </summary>
        private QuestionList LoadResultWindowsetQuestions(Guid ID, IDbConnection conn, bool SelectedQuestionsOnly)
        {
            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "LoadResultWindowsetQuestions");

            QuestionList rtn = new QuestionList();

            string sSQL = "select * from ResultWindowSetQuestions where resultid = " + DBFactory.GetGuidSyntax(DataProviderType.ODBC, ID);
            if (SelectedQuestionsOnly)
            {
                sSQL = sSQL + " and selected = 1";
            }
            sSQL = sSQL + " order by selected desc, displayname";

            using (DbCommand cmd = DBFactory.GetCommand(DataProviderType.ODBC, sSQL, conn))
            {
                using (DbDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        Question q = new Question();
                        q.CurrentFloatValue = Convert.ToSingle(dr["CurrentFloatValue"]);
                        if (dr["CurrentStringValue"] != DBNull.Value)
                        {
                            q.CurrentStringValue = (string)dr["CurrentStringValue"];
                        }
                        q.DisplayName = (string)dr["DisplayName"];
                        q.QuestionID = new Guid(dr["QuestionID"].ToString());
                        // Answers for windowset questions come from the windowset answer loader
                        // and not the window one, even though both share the same column layout.
                        q.Answers = LoadResultWindowsetQuestionAnswers(ID, q.QuestionID, SelectedQuestionsOnly);
                        q.AnsweredBy = AnsweredBy.Initial;
                        rtn.Add(q);
                    }
                }
            }
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return rtn;
        }

        #endregion

    }
}
