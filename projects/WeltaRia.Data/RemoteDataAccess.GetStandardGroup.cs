/*
 * Reads window-configuration data from SQL Server for a RemoteDataAccess instance: standard groups
 * with their question, dimension, wrap and grille lists, allowed window sets and windows, the
 * window-set tree, quick code XML and drawings, lead-time values, inclusion counts and audit
 * writes. Most query methods take the shared m_sLocker lock and open a connection through
 * GetSQLConnection. Many of them then choose a stored procedure when m_eCurrentSchemaVersion is at
 * least Schema_4400, or inline SQL with NOLOCK hints for older schemas. Display names pass through
 * DataAccessStatic.Translate or alternate descriptions, using the translator flag, translator,
 * cache and client fields held on the instance. Audit records and lead-time codes use a separate
 * Braberen connection that may be null.
 */
namespace WeltaRia.Data
{
    #region Using Statements

    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Preferences;
    using WeltaRia;
    using TranslationTables = WeltaRia.TranslationTables;
    using WeltaRia.Data.Cache;
    using ZALDETIA.User;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;

    using System.Linq;

    #endregion

    #region RemoteDataAccess

    public partial class RemoteDataAccess : IAppDataAccess
    {
        #region Public Methods

        #region Grille Methods
        
        /// <summary>
        /// Builds a StandardGroupQuestions for one group by running five queries in a row on the
        /// same connection, all keyed by GroupID. Three give flat Guid lists (questions,
        /// dimensions, wrap questions) and two give lists of numbered grille groups. The result is
        /// typed as object, so callers must cast it back.
        /// </summary>
        public object GetStandardGroup(Guid GroupID)
        {
            // The whole build runs under m_sLocker, so other locked methods on this instance wait
            // until all five queries have finished.
            lock (this.m_sLocker)
            {
                // The object is created before the connection opens, so the method returns a
                // result with GroupID set and empty lists even when no rows are found.
                StandardGroupQuestions oSG = new StandardGroupQuestions();
                oSG.GroupID = GroupID;
                using (var conn = this.GetSQLConnection())
                {
                    {
                        // These three variables are reused for every query below, but each query
                        // assigns a fresh command, adapter and DataSet, so no rows carry over from
                        // one query to the next.
                        SqlCommand oCommand;
                        SqlDataAdapter adapter;
                        DataSet oDS;

                        // No ORDER BY is given, so the order of Questions follows whatever order
                        // the server returns the rows in.
                        oCommand = new SqlCommand("select questionid from WindowStandardGroupToQuestion  with (NOLOCK) where groupid = @GroupID", conn);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@GroupID", GroupID);
                        adapter = new SqlDataAdapter(oCommand);
                        oDS = new DataSet();
                        // Every Fill names its table "Questions", even for dimensions and wraps;
                        // this does no harm because each Fill gets a new DataSet and the code
                        // reads Tables[0].
                        adapter.Fill(oDS, "Questions");

                        // The row-count check only skips the loop; an empty result leaves the list
                        // empty rather than null.
                        if (oDS.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in oDS.Tables[0].Rows)
                            {
                                // The cast needs a non-null uniqueidentifier in column 0; a DBNull
                                // value throws InvalidCastException and the whole method fails.
                                oSG.Questions.Add((Guid)dr[0]);
                            }
                        }

                        // Second query: dimension IDs linked to the group, added to Dimensions in
                        // the same way as the questions.
                        oCommand = new SqlCommand("select DimensionID from WindowStandardGroupToDimension  with (NOLOCK) where groupid = @GroupID", conn);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@GroupID", GroupID);
                        adapter = new SqlDataAdapter(oCommand);
                        oDS = new DataSet();
                        adapter.Fill(oDS, "Questions");

                        if (oDS.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in oDS.Tables[0].Rows)
                            {
                                oSG.Dimensions.Add((Guid)dr[0]);
                            }
                        }

                        // Third query: wrap-question IDs for the group, collected into
                        // WrapQuestions.
                        oCommand = new SqlCommand("select QuestionID from WindowStandardGroupToWrapQuestion  with (NOLOCK) where groupid = @GroupID", conn);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@GroupID", GroupID);
                        adapter = new SqlDataAdapter(oCommand);
                        oDS = new DataSet();
                        adapter.Fill(oDS, "Questions");

                        if (oDS.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in oDS.Tables[0].Rows)
                            {
                                oSG.WrapQuestions.Add((Guid)dr[0]);
                            }
                        }

                        // ORDER BY GAI is required because the loop below starts a new group only
                        // when GAI differs from the previous row. Without the ordering, one GAI
                        // value split across the result would produce several groups with the same
                        // ID.
                        oCommand = new SqlCommand("select QuestionID, GAI from WindowStandardGroupToGAQuestion  with (NOLOCK) where groupid = @GroupID order by GAI", conn);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@GroupID", GroupID);
                        adapter = new SqlDataAdapter(oCommand);
                        oDS = new DataSet();
                        adapter.Fill(oDS, "Questions");
                        StandardGrilleQuestion oGrille = null;
                        // The value -1 is a sentinel meaning no group has started yet. The first
                        // row's GAI must differ from it, or oGrille stays null when that row's
                        // question is added.
                        int i = -1;

                        if (oDS.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in oDS.Tables[0].Rows)
                            {
                                // Example: rows (q1, 1), (q2, 1), (q3, 3) give two
                                // StandardGrilleQuestion entries: ID 1 holding q1 and q2, then ID
                                // 3 holding q3.
                                if (i != (int)dr["GAI"])
                                {
                                    oGrille = new StandardGrilleQuestion();
                                    oGrille.ID = (int)dr["GAI"];
                                    oSG.GrilleAppQuestions.Add(oGrille);
                                    i = oGrille.ID;
                                }
                                // Each row's question goes into the group opened most recently,
                                // which is the group for the current GAI.
                                oGrille.Questions.Add((Guid)dr["QuestionID"]);
                            }
                        }

                        // Grille-pattern questions are grouped by GPI with the same ordered
                        // run-detection method used for GAI above.
                        oCommand = new SqlCommand("select QuestionID, GPI from WindowStandardGroupToGPQuestion  with (NOLOCK) where groupid = @GroupID order by GPI", conn);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@GroupID", GroupID);
                        adapter = new SqlDataAdapter(oCommand);
                        oDS = new DataSet();
                        adapter.Fill(oDS, "Questions");
                        StandardGrilleQuestion oGrill = null;
                        // The sentinel is reset so the first GPI row always opens a new group,
                        // even when its value equals the last GAI seen.
                        i = -1;

                        if (oDS.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in oDS.Tables[0].Rows)
                            {
                                if (i != (int)dr["GPI"])
                                {
                                    oGrill = new StandardGrilleQuestion();
                                    oGrill.ID = (int)dr["GPI"];
                                    oSG.GrillePatternQuestions.Add(oGrill);
                                    i = oGrill.ID;
                                }
                                oGrill.Questions.Add((Guid)dr["QuestionID"]);
                            }
                        }
                    }
                }
                // The connection is disposed by the using block before the result is returned; the
                // returned object holds only Guids and ints.
                return oSG;
            }
        }

        #endregion Grille Methods

        #region ParadigmPlus Methods

        /// <summary>
        /// Returns an ArrayList of WindowSetInfo for the window sets included by WindowSetID. Each
        /// name comes from the client's alternate description when one exists, otherwise from the
        /// translated database name.
        /// </summary>
        public ArrayList GetAllowedWISDs(int WindowSetID)
        {
            lock (this.m_sLocker)
            {
                ArrayList wisdList = new ArrayList();
                using (SqlConnection conn = this.GetSQLConnection())
                {
                    // Alternate descriptions are loaded once per call, before the reader opens,
                    // over the same connection wrapped in OnDemandConnection. Loading them first
                    // keeps the connection free of a second command while the reader below is
                    // open.
                    var AlternateDescriptions = DataAccessStatic.GetAltDescriptions(m_gClientID, new OnDemandConnection(conn), m_eCurrentSchemaVersion, null, m_oCache, m_oCacheSettings);
                    SqlCommand commandone;

                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                    {
                        commandone = new SqlCommand("GetAllowedWISDs", conn);
                        commandone.CommandType = CommandType.StoredProcedure;
                        SqlParameter p2 = new SqlParameter("@WindowSetID", SqlDbType.Int);
                        p2.Value = WindowSetID;
                        commandone.Parameters.Add(p2);
                    }
                    else
                    {
                        // Inclusions links a parent set (WindowSetID) to an included set
                        // (WindowSetIncluded). Both branches are read by ordinal, so the stored
                        // procedure must also return the ID in column 0 and the name in column 1.
                        commandone = new SqlCommand("select WindowSets.WindowSetID, NAME from WindowSets  with (NOLOCK) inner join Inclusions  with (NOLOCK)  on Inclusions.WindowSetIncluded = WindowSets.WindowSetID where Inclusions.WindowSetID = @WindowSetID", conn);
                        commandone.CommandType = CommandType.Text;
                        commandone.Parameters.AddWithValue("@WindowSetID", WindowSetID);
                    }

                    // CommandBehavior.CloseConnection closes the connection when the reader is
                    // disposed; the outer using block then disposes the already closed connection.
                    using (SqlDataReader dr1 = commandone.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        WindowSetInfo oWindowsetInfo;
                        while(dr1.Read())
                        {
                            oWindowsetInfo = new WindowSetInfo();
                            oWindowsetInfo.WindowSetID = dr1.GetInt32(0);
                            // The alternate-description list is searched one row at a time, so the
                            // cost grows with the number of rows times the number of descriptions.
                            var WS = AlternateDescriptions.FirstOrDefault(x => x.WindowSetID == oWindowsetInfo.WindowSetID);
                            if (WS != null)
                            {
                                oWindowsetInfo.WindowSetName = WS.AlternateWSName;
                            }
                            else
                            {
                                // Translate is keyed by the tblWindowSet table, the window-set ID
                                // as a string and the "Name" field, and it receives the enable
                                // flag and translator held on the instance.
                                oWindowsetInfo.WindowSetName = DataAccessStatic.Translate(dr1.GetString(1), TranslationTables.tblWindowSet, oWindowsetInfo.WindowSetID.ToString(), "Name", m_bEnableTranslator, m_oTranslator);
                            }
                            wisdList.Add(oWindowsetInfo);
                        }
                    }
                }
                return wisdList;
            }
        }

        /// <summary>
        /// Returns an ArrayList of WindowInfo for the windows included by window WID. Names are
        /// taken from the database as they are, with no translation or alternate description.
        /// </summary>
        public ArrayList GetAllowedWIDs(int WID)
        {
            lock (this.m_sLocker)
            {
                ArrayList widList = new ArrayList();
                SqlCommand commandone;
                using (SqlConnection conn = GetSQLConnection())
                {
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                    {
                        commandone = new SqlCommand("GetAllowedWIDs", conn);
                        commandone.CommandType = CommandType.StoredProcedure;
                        SqlParameter p2 = new SqlParameter("@WindowID", SqlDbType.Int);
                        p2.Value = WID;
                        commandone.Parameters.Add(p2);
                    }
                    else
                    {
                        // The older-schema path orders results by window ID; the order returned by
                        // the stored-procedure path depends on that procedure.
                        commandone = new SqlCommand("select CustomUnitInclusions.WindowIncluded, windows.name from CustomUnitInclusions  with (NOLOCK)  inner join windows  with (NOLOCK)  on windows.windowid = CustomUnitInclusions.WindowIncluded where CustomUnitInclusions.windowid = @WindowID order by windows.windowid", conn);
                        commandone.CommandType = CommandType.Text;
                        commandone.Parameters.AddWithValue("@WindowID", WID);
                    }

                    using (SqlDataReader dr = commandone.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        WindowInfo oWindowInfo;
                        while (dr.Read())
                        {
                            oWindowInfo = new WindowInfo();
                            oWindowInfo.WindowID = dr.GetInt32(0);
                            // GetString throws on a null name, so every included window must have
                            // a name.
                            oWindowInfo.WindowName = dr.GetString(1);
                            widList.Add(oWindowInfo);
                        }
                    }
                }
                return widList;
            }
        }

        /// <summary>
        /// Collects every window set reachable from the tree, starting at parent 0, into one
        /// NameIDList, using a single connection for all the recursive queries.
        /// </summary>
        public NameIDList GetAllWindowsetsInTree()
        {
            lock (this.m_sLocker)
            {
                NameIDList windowsets = new NameIDList();
                using (SqlConnection conn = this.GetSQLConnection())
                {
                    BuildWindowSetList(conn, 0, windowsets);
                }
                return windowsets;
            }
        }

        /// <summary>
        /// Walks the tree depth first and adds window sets after visiting the children, so deeper
        /// nodes come first. Example: if node 5 sits under 0 and node 7 sits under 5, the sets of
        /// node 7 are added, then those of 5, then those with TreeID 0.
        /// </summary>
        private void BuildWindowSetList(SqlConnection pplusConn, int parentID, NameIDList windowsets)
        {
            // Child IDs are buffered and the reader is closed before any recursion, because each
            // recursive call runs new commands on the same connection, and those cannot run while
            // this reader is still open.
            List<int> childIDs = new List<int>();
            SqlCommand oCommand = new SqlCommand("select ID from tree with (NOLOCK) where Parent = @Parent order by TreeOrder", pplusConn);
            oCommand.Parameters.AddWithValue("@Parent", parentID);
            using (SqlDataReader dr = oCommand.ExecuteReader())
            {
                while (dr.Read())
                {
                    childIDs.Add(dr.GetInt32(0));
                }
            }

            // Each child must lead back only to the root; a Parent chain that loops round would
            // recurse without end and overflow the stack.
            foreach (int childID in childIDs)
            {
                BuildWindowSetList(pplusConn, childID, windowsets);
            }

            // The window sets attached to the current node are read after the children; on the
            // first call this picks up the sets whose TreeID is 0.
            oCommand = new SqlCommand("select WindowSetID, Name from WindowSets with (NOLOCK) where TreeID = @TreeID order by fldOrder", pplusConn);
            oCommand.Parameters.AddWithValue("@TreeID", parentID);
            using (SqlDataReader dr = oCommand.ExecuteReader())
            {
                while (dr.Read())
                {
                    windowsets.Add(new NameID { ID = dr.GetInt32(0), Name = dr.GetString(1) });
                }
            }
        }

        /// <summary>
        /// Unlike most methods here, this takes no lock. It hands an on-demand connection and the
        /// instance's schema, cache, client and translator settings to DataAccessStatic, and
        /// disposes the connection afterwards.
        /// </summary>
        public ArrayList GetAllWindowsets()
        {
            using (var conn = this.CreateOnDemandConnection())
            {
                return DataAccessStatic.GetAllWindowsets(m_eCurrentSchemaVersion, null, conn, m_oCache, m_oCacheSettings, m_gClientID, m_bEnableTranslator, m_oTranslator);
            }
        }

        /// <summary>
        /// Takes no lock; node building is passed to DataAccessStatic with the configurator images
        /// path and current brand ID.
        /// </summary>
        public TreeNodeList GetProductCategoryNodes()
        {
            using (SqlConnection conn = this.GetSQLConnection())
            {
                return DataAccessStatic.GetProductCategoryNodes(conn, true, m_eCurrentSchemaVersion, this.m_bEnableTranslator, this.m_oTranslator, this.ConfiguratorImagesPath, this.CurrentBrandID);
            }
        }

        /// <summary>
        /// Turns the cached retail category mappings into one flat TreeNodeList. Each mapping
        /// becomes a NormalTreeNode with Tag set to its WindowSetID, PartTreeNodeID set to its
        /// CategoryID and ID set to its TreeID. The dictionary keys are not used, and node order
        /// follows the dictionary's enumeration.
        /// </summary>
        public TreeNodeList GetWindowSetsToRetailProductCategories()
        {
            var mappings = this.GetRetailProductCategoryMappings();
            var toReturn = new TreeNodeList();
            foreach (var mappingList in mappings.Values)
            {
                toReturn.AddRange(mappingList.Select(x =>
                {
                    var node = new NormalTreeNode { Tag = x.WindowSetID, PartTreeNodeID = x.CategoryID };
                    ((TreeNode)node).ID = x.TreeID;
                    return node;
                }));
            }
            return toReturn;
        }

        /// <summary>
        /// Queries the mappings only on the first call and keeps the dictionary in
        /// m_oRetailProductCategoryCache. Later calls return that same instance with no database
        /// access, so later changes in the database are not seen for the life of the field. No lock
        /// is taken around the check and fill.
        /// </summary>
        public Dictionary<int, List<RetailProductCategoryMapping>> GetRetailProductCategoryMappings()
        {
            if (m_oRetailProductCategoryCache == null)
            {
                using (SqlConnection conn = this.GetSQLConnection())
                {
                    m_oRetailProductCategoryCache = DataAccessStatic.GetRetailProductCategoryMappings(conn, true, m_eCurrentSchemaVersion);
                }
            }
            return m_oRetailProductCategoryCache;
        }

        /// <summary>
        /// Returns WindowInfo for every window, ordered by ID on the older-schema path.
        /// </summary>
        public ArrayList GetAllWindows()
        {
            lock (this.m_sLocker)
            {
                ArrayList windowList = new ArrayList();
                using (SqlConnection conn = this.GetSQLConnection())
                {
                    SqlCommand commandone;
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                    {
                        commandone = new SqlCommand("GetAllWindows", conn);
                        commandone.CommandType = CommandType.StoredProcedure;
                    }
                    else
                    {
                        commandone = new SqlCommand("select windowid, name from windows  with (NOLOCK)  order by windowid", conn);
                        commandone.CommandType = CommandType.Text;
                    }

                    using (SqlDataReader dr = commandone.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        WindowInfo oWindowInfo;
                        while (dr.Read())
                        {
                            oWindowInfo = new WindowInfo();
                            oWindowInfo.WindowID = dr.GetInt32(0);
                            // Window names are translated through tblWindowWIS, keyed by the
                            // window ID as a string, unlike GetAllowedWIDs, which keeps the raw
                            // names.
                            oWindowInfo.WindowName = DataAccessStatic.Translate(dr.GetString(1), TranslationTables.tblWindowWIS, oWindowInfo.WindowID.ToString(), "Name", m_bEnableTranslator, m_oTranslator);
                            windowList.Add(oWindowInfo);
                        }
                    }
                }
                return windowList;
            }
        }

        /// <summary>
        /// Applies grille preferences from the manufacturers preference file 
        /// </summary>
        public void ApplyGrillePreferences(object oWindow)
        {
            // The usage code written through the ref argument is thrown away by this overload.
            int i = 0;
            // Passing the current UserType means the four-argument overload writes the same value
            // back, so the measurement type is left unchanged.
            this.ApplyGrillePreferences(oWindow, (int)this.UserType, ref i);
        }

        /// <summary>
        /// Applies grille preferences from the manufactureres preferences file and tells if it was used or not  if With ref = 0 there was none used, 
        /// if 1 then only  PP. if 2 then only CP and if 3 then both
        /// </summary>
        public void ApplyGrillePreferences(object oWindow, ref int GrillePrefsUsed)
        {
            // Keeps the current UserType and returns the usage code to the caller.
            this.ApplyGrillePreferences(oWindow, (int)this.UserType, ref GrillePrefsUsed);
        }

        /// <summary>
        /// Applies grille preferences from the manufacturers preference file 
        /// </summary>
        public void ApplyGrillePreferences(object oWindow, int measurementType)
        {
            // The usage code is discarded here, but measurementType still replaces UserType for
            // later calls.
            int i = 0;
            this.ApplyGrillePreferences(oWindow, measurementType, ref i);
        }

        /// <summary>
        /// Applies grille preferences from the manufactureres preferences file and tells if it was used or not  if With ref = 0 there was none used, 
        /// if 1 then only  PP. if 2 then only CP and if 3 then both
        /// </summary>
        public void ApplyGrillePreferences(object oWindow, int measurmentType, ref int GrillePrefsUsed)
        {
            lock (this.m_sLocker)
            {
                // This assignment lasts beyond the call: the overloads without a measurement type
                // read UserType back, so they reuse whatever value was set most recently.
                this.UserType = (ManufacturerMeasurementTypes)measurmentType;

                // The cast throws InvalidCastException unless oWindow is an AWindow.
                // GrillePrefsUsed is passed straight through, so its value after the call is
                // whatever DataAccessStatic writes to it.
                DataAccessStatic.ApplyGrillePreferences(this.preferences, (AWindow)oWindow, ref GrillePrefsUsed, true, this.UserType);
            }
        }

        #endregion ParadigmPlus Methods

        #region Properties

        /// <summary>
        /// Reads and writes go through m_sLocker, so a change waits for any locked database call
        /// that is running on this instance.
        /// </summary>
        public bool DebugMode
        {
            get
            {
                lock (this.m_sLocker)
                {
                    return debugmode;
                }
            }
            set
            {
                lock (this.m_sLocker)
                {
                    this.debugmode = value;
                }
            }
        }

        /// <summary>
        /// Backed by sAppPath, which is a different field from the m_sAppPath behind AppPath.
        /// </summary>
        public string OperatingPath
        {
            get
            {
                lock (this.m_sLocker)
                {
                    return this.sAppPath;
                }
            }
            set
            {
                lock (this.m_sLocker)
                {
                    this.sAppPath = value;
                }
            }
        }

        #endregion Properties

        /// <summary>
        /// Writes one audit row through the AddAuditRecordToAudit procedure. Each call creates a
        /// new random ID, and the user ID is always Guid.Empty.
        /// </summary>
        public void AddAuditRecord(string Message)
        {
            lock (this.m_sLocker)
            {
                // Audit records go to the Braberen database. When no connection is returned,
                // the message is dropped without an error.
                SqlConnection conn = GetSQLConnection(SQLConnectionTypes.Braberen);
                if (conn != null)
                {
                    using (conn)
                    {
                        SqlCommand cmd = new SqlCommand("AddAuditRecordToAudit", conn);
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@ID", Guid.NewGuid());
                        cmd.Parameters.AddWithValue("@UserID", Guid.Empty);
                        cmd.Parameters.AddWithValue("@Message", Message);
                        // Any failure in the procedure call reaches the caller as an exception;
                        // only a missing connection is passed over without one.
                        cmd.ExecuteNonQuery();
                    }
                }
            } // end lock
        }

        
        /// <summary>
        /// Looks up the lead time for a code through the GetLeadTimeCodeValue procedure and uses
        /// only the first row returned.
        /// </summary>
        public int GetLeadTimeCodeValue(string LeadTimeCode)
        {
            lock (this.m_sLocker)
            {
                DataSet dsLeadTimeCodes;
                int leadTimeCodeValue = 0;
                // When there is no Braberen connection, or no row matches, the method returns
                // 0.
                SqlConnection conn = GetSQLConnection(SQLConnectionTypes.Braberen);
                if (conn != null)
                {
                    using (conn)
                    {
                        SqlCommand command = new SqlCommand("GetLeadTimeCodeValue", conn);
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.Add("@LeadTimeCode", SqlDbType.VarChar).Value = LeadTimeCode;
                        SqlDataAdapter daCodes = new SqlDataAdapter(command);
                        dsLeadTimeCodes = new DataSet();
                        daCodes.Fill(dsLeadTimeCodes, "LeadTimeCodes");
                        if (dsLeadTimeCodes.Tables[0].Rows.Count > 0)
                        {
                            // The LeadTime column must hold a non-null int; a DBNull value or a
                            // different numeric type makes the unboxing cast throw.
                            leadTimeCodeValue = (int)dsLeadTimeCodes.Tables[0].Rows[0]["LeadTime"];
                        }
                    }
                }
                return leadTimeCodeValue;
            }
        }

        #endregion Public Methods

        #region QuickCode Methods

        /// <summary>
        /// Gets the XML Data associated with a GUID. Extended attributes are expected.
        /// </summary>
        public string GetQuickCodeXML(QuickCode code)
        {
            // Finds the stored XML for a quick code. Drop-down codes are looked up by their Guid
            // in the fully configured table; all other codes are looked up by their code string.
            lock (this.m_sLocker)
            {
                // An empty string is returned when no row or no value is found, so callers cannot
                // tell a missing code from empty XML.
                string xmlData = "";
                string sql;
                using (SqlConnection conn = GetSQLConnection())
                {
                    SqlCommand oCommand;
                    SqlDataReader dr;
                    if (code.QuickCodeType == QuickCodeTypes.QuickCodeDropDown)
                    {
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                        {
                            oCommand = new SqlCommand("GetQuickCodeXML", conn);
                            oCommand.CommandType = CommandType.StoredProcedure;
                            SqlParameter p2 = new SqlParameter("@QuickCodeID", SqlDbType.UniqueIdentifier);
                            p2.Value = code.ID;
                            oCommand.Parameters.Add(p2);
                        }
                        else
                        {

                            // From Schema_2800 on, the XML may be stored compressed in XMLComp, so
                            // that column is selected too.
                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_2800)
                            {
                                sql = "select XML, XMLComp from FullyConfiguredQuickCodes with(NOLOCK) where ID = @ID";
                            }
                            else
                            {
                                sql = "select XML from FullyConfiguredQuickCodes with(NOLOCK) where ID = @ID";
                            }
                            oCommand = new SqlCommand(sql, conn);
                            oCommand.CommandType = CommandType.Text;
                            oCommand.Parameters.AddWithValue("@ID", code.ID);
                        }

                        using (dr = oCommand.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // If several rows come back, each later row replaces the result, so
                            // the last row read wins. Plain XML is used in preference to the
                            // compressed copy.
                            while (dr.Read())
                            {
                                if (dr["XML"] != System.DBNull.Value)
                                {
                                    xmlData = (string)dr["XML"];
                                }
                                else if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_2800 && dr["XMLComp"] != System.DBNull.Value)
                                {
                                    xmlData = TormeVex.Zip.UnZipData((Byte[])dr["XMLComp"]);
                                }
                            }
                        }
                    }
                    else
                    {
                        object ot;
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                        {
                            oCommand = new SqlCommand("GetQuickCodeXMLNotFullyConfigured", conn);
                            oCommand.CommandType = CommandType.StoredProcedure;
                            SqlParameter p2 = new SqlParameter("@QuickCode", SqlDbType.VarChar, 50);
                            p2.Value = code.Code;
                            oCommand.Parameters.Add(p2);
                        }
                        else
                        {
                            sql = "select xml from WindowsetStandards  with (NOLOCK)  where QuickCode = @QuickCode";
                            oCommand = new SqlCommand(sql, conn);
                            oCommand.CommandType = CommandType.Text;
                            // On the inline path a null code becomes an empty string; the
                            // stored-procedure path passes code.Code as it is.
                            oCommand.Parameters.AddWithValue("@QuickCode", code.Code ?? string.Empty);
                        }
                        // ExecuteScalar returns null when there are no rows; a DBNull value passes
                        // the null check and Convert.ToString turns it into an empty string.
                        ot = oCommand.ExecuteScalar();
                        if (ot != null)
                        {
                            xmlData = Convert.ToString(ot);
                        }
                    }
                }
                return xmlData;
            }
        }

        /// <summary>
        /// Gets the PDF stored within for the quick code
        /// </summary>
        public Stream GetQuickCodeDrawing(QuickCode oQCode)
        {
            // Returns null unless the code is non-null, the schema is at least Schema_3500 and a
            // non-empty drawing is stored.
            Stream sr = null;

            // These checks run before the lock is taken, so a null code or an older schema returns
            // at once without waiting on m_sLocker.
            if (oQCode != null && m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_3500)
            {
                lock (this.m_sLocker)
                {
                    using (SqlConnection SQLConn = GetSQLConnection())
                    {
                        SqlCommand sqlComm;
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                        {
                            sqlComm = new SqlCommand("GetQuickCodeDrawing", SQLConn);
                            sqlComm.CommandType = CommandType.StoredProcedure;
                            SqlParameter p2 = new SqlParameter("@QickCodeID", SqlDbType.UniqueIdentifier);
                            p2.Value = oQCode.ID;
                            sqlComm.Parameters.Add(p2);
                        }
                        else
                        {
                            sqlComm = new SqlCommand("SELECT Drawing FROM FullyConfiguredQuickCodes WHERE ID = @ID", SQLConn);
                            sqlComm.CommandType = CommandType.Text;
                            sqlComm.Parameters.AddWithValue("@ID", oQCode.ID);
                        }

                        using (SqlDataReader dr = sqlComm.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Only the first row is read; a DBNull drawing leaves the result null.
                            if (dr.Read() && dr["Drawing"] != DBNull.Value)
                            {
                                byte[] cabFile = (byte[])dr["Drawing"];
                                if (cabFile != null && cabFile.Length > 0)
                                    sr = new MemoryStream(TormeVex.Zip.UnZipDataByte(cabFile));
                            }
                        }
                    }
                }
            }
            return sr;
        }

        #endregion QuickCode Methods

        #region Paths

        /// <summary>
        /// Backed by sBasePath, with locked reads and writes like the other locked properties.
        /// </summary>
        public string WorkingPath
        {
            get
            {
                lock (this.m_sLocker)
                {
                    return this.sBasePath;
                }
            }
            set
            {
                lock (this.m_sLocker)
                {
                    this.sBasePath = value;
                }
            }
        }

        /// <summary>
        /// The path properties from here down to PKMDBPath are plain field accessors with no lock.
        /// </summary>
        public string AppPath
        {
            get { return m_sAppPath; }
            set { m_sAppPath = value; }
        }

        public string AppMDBPath
        {
            get { return m_sAppMDBPath; }
            set { m_sAppMDBPath = value; }
        }

        public string ConfiguratorPath
        {
            get { return m_sConfiguratorPath; }
            set { m_sConfiguratorPath = value; }
        }

        public string AppImagesPath
        {
            get { return m_sAppImagesPath; }
            set { m_sAppImagesPath = value; }
        }

        public string ConfiguratorImagesPath
        {
            get { return m_sConfiguratorImagesPath; }
            set { m_sConfiguratorImagesPath = value; }
        }

        public string PKPath
        {
            get { return m_sPKPath; }
            set { m_sPKPath = value; }
        }

        public string PKMDBPath
        {
            get { return m_sPKMDBPath; }
            set { m_sPKMDBPath = value; }
        }

        /// <summary>
        /// Read-only; it returns sDataBaseLocation as it is stored.
        /// </summary>
        public string ConnectionString
        {
            get
            {
                return this.sDataBaseLocation;
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Read-only access to the user object held in oUser, with no lock.
        /// </summary>
        public ZALDETIA.User.clsUser UserObject
        {
            get
            {
                return this.oUser;
            }
        }

        /// <summary>
        /// Gets/Sets the PrivatePath of the AppDomain containing the DataAccessDLL. Setting this value will add the new path to the PrivateBinPath of the AppDomain.
        /// </summary>
        public string AppDomainPrivatePath
        {
            get
            {
                lock (this.m_sLocker)
                {
                    return privatepath;
                }
            }
            set
            {
                lock (this.m_sLocker)
                {
                    privatepath = value;
                    // Each assignment passes the new value to AddPrivateBinPath while the lock is
                    // still held.
                    TormeVex.PrivateBinPathManager.AddPrivateBinPath(privatepath);
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Opens a connection under the lock and hands it to the private overload, then disposes
        /// the connection once the count is read.
        /// </summary>
        public int GetWindowSetInclusionCount(int iWSID)
        {
            lock (this.m_sLocker)
            {
                using (SqlConnection conn = this.GetSQLConnection())
                {
                    return GetWindowSetInclusionCount(iWSID, conn);
                }
            }
        }

        /// <summary>
        /// Takes no lock of its own and uses the caller's connection; the public overload holds
        /// m_sLocker around the call.
        /// </summary>
        private int GetWindowSetInclusionCount(int iWSID, SqlConnection pplusConn)
        {
            int iWindowSetInclusions = 0;
            object objResult;
            using (SqlCommand commandone = new SqlCommand())
            {
                commandone.Connection = pplusConn;
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                {
                    commandone.CommandText = "GetWindowSetInclusionCount";
                    commandone.CommandType = CommandType.StoredProcedure;
                    SqlParameter p2 = new SqlParameter("@WindowSetID", SqlDbType.Int, 4);
                    p2.Value = iWSID;
                    commandone.Parameters.Add(p2);
                }
                else
                {
                    commandone.CommandText = "select count(windowsetid) from Inclusions  with (NOLOCK)  where windowsetid = @WindowSetID";
                    SqlParameter p = new SqlParameter("@WindowSetID", SqlDbType.Int);
                    p.Value = iWSID;
                    commandone.Parameters.Add(p);
                }
                // ExecuteScalar returns null only when there is no row, in which case the count
                // stays 0. Convert.ToInt32 accepts whatever numeric type the stored procedure
                // returns.
                objResult = commandone.ExecuteScalar();
                if (objResult != null)
                    iWindowSetInclusions = Convert.ToInt32(objResult);
            }
            return iWindowSetInclusions;
        }
        /// <summary>
        /// Returns the standard-group IDs linked to a window set as boxed Guids in an ArrayList,
        /// which is empty when nothing is found.
        /// </summary>
        public ArrayList GetWindowSetStandardGroups(int iWindowSetID)
        {
            lock (this.m_sLocker)
            {
                ArrayList glist = new ArrayList();
                using (SqlConnection conn = this.GetSQLConnection())
                {

                    SqlCommand oCommand;
                    SqlDataReader oResults;
                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                    {
                        oCommand = new SqlCommand("GetWindowSetStandardGroups", conn);
                        oCommand.CommandType = CommandType.StoredProcedure;
                        SqlParameter p2 = new SqlParameter("@WindowSetID", SqlDbType.Int);
                        p2.Value = iWindowSetID;
                        oCommand.Parameters.Add(p2);
                    }
                    else
                    {
                        oCommand = new SqlCommand("select GroupID from WindowSetStandardGroup  with (NOLOCK)  where WindowSetID = @WindowSetID", conn);
                        oCommand.CommandType = CommandType.Text;
                        oCommand.Parameters.AddWithValue("@WindowSetID", iWindowSetID);
                    }

                    using (oResults = oCommand.ExecuteReader(CommandBehavior.CloseConnection))
                    {

                        if (oResults.Read())
                        {
                            glist.Add((Guid)oResults[0]);
                        }
                    }
                }
                return glist;
            }
        }

        /// <summary>
        /// Returns every standard-group ID linked to one window, boxed as Guids in an ArrayList
        /// that is empty when the window has no groups.
        /// </summary>
        public ArrayList GetStandardGroups(int iWindowID)
        {
            lock (this.m_sLocker)
            {
                ArrayList glist = new System.Collections.ArrayList();
                {
                    using (SqlConnection conn = this.GetSQLConnection())
                    {
                        SqlCommand commandone;
                        SqlDataReader oResults;

                        // At Schema_4400 and above the GetWindowStandardGroups procedure is used;
                        // before that, an inline query on WindowStandardGroups filtered by
                        // WindowID.
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.Schema_4400)
                        {
                            commandone = new SqlCommand("GetWindowStandardGroups", conn);
                            commandone.CommandType = CommandType.StoredProcedure;
                            SqlParameter p2 = new SqlParameter("@WindowID", SqlDbType.Int);
                            p2.Value = iWindowID;
                            commandone.Parameters.Add(p2);
                        }
                        else
                        {
                            commandone = new SqlCommand("select GroupID from WindowStandardGroups  with (NOLOCK)  where WindowID = @WindowID", conn);
                            commandone.CommandType = CommandType.Text;
                            commandone.Parameters.AddWithValue("@WindowID", iWindowID);
                        }

                        using (oResults = commandone.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // A failure anywhere in this method is passed on to the caller as an
                            // exception.
                            if (oResults.HasRows)
                            {
                                while (oResults.Read())
                                {
                                    // Column 0 must be a non-null uniqueidentifier, or the cast
                                    // throws.
                                    glist.Add((Guid)oResults[0]);
                                }
                            }
                        }
                    }
                }
                return glist;
            }
        }
        #endregion
    }
    #endregion RemoteDataAccess
}
