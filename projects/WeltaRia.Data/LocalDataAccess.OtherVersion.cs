using System;
using System.Data;
using System.Data.Common;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text;
using System.Xml.Serialization;

using WeltaRia;
using WeltaRia.Data;
using WeltaRia.Data.Cache;
using ZALDETIA.WebServicesCommon;
using ZALDETIA.User;
using TormeVex.Extensions;
using TormeVex.NameValue;
using TormeVex;
using ZALDETIA.TraceTool;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;
using ZALDETIA.LocalDataAccess;
using FENMERO.SqlRetry;
using FENMERO.ParadigmSqlRetry;

namespace WeltaRia.Data
{
    /// <summary>
    /// Locked access to a local version of the data model.
    /// </summary>
    public partial class LocalDataAccess : IInternalDataAccess
    {
        #region IDataAccess Interface Members
        /// <summary>
        /// Gets the Allowed WID's for the given WID
        /// </summary>
        /// <param name="WID">WindowID to get allowed ids</param>
        /// <returns>ArrayList of WindowInfo</returns>
        public ArrayList GetAllowedWIDs(int WID)
        {
            // All queries share one connection and command builder, so the lock serialises access
            // to them.
            lock(m_oLocker)
            {
                //Thread on commandbuilder is not 100% safe.  Big shortcomings.

                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllowedWIDs");
                WindowInfo oWindow;
                ArrayList arrWindowsIDs = new ArrayList();
                // Only windows that also exist in the windows table are returned, ordered by their
                // own ID.
                string query = "select CustomUnitInclusions.WindowIncluded, windows.name from CustomUnitInclusions inner " +
                               "join windows on windows.windowid = CustomUnitInclusions.WindowIncluded where CustomUnitInclusions.windowid = " +
                               WID.ToString() + " order by windows.windowid";

                using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (DbDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            oWindow = new WindowInfo();
                            oWindow.WindowID = dr.GetInt32(0);
                            oWindow.WindowName = dr.GetString(1);
                            arrWindowsIDs.Add(oWindow);
                        }
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return arrWindowsIDs;
            }
        }

        /// <summary>
        /// Gets the custom inclusions for a windowset at the given location.
        /// </summary>
        /// <param name="windowSetID">ID of the windowset for the current window.</param>
        /// <param name="location">Location of the custom inclusions.</param>
        /// <returns>Custom inclusions for the windowset at the given location.</returns>
        public ArrayList GetCustomInclusions(int windowSetID, CustomLocation location)
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetCustomInclusions");
            // Runs without taking the instance lock; access to the shared connection is left to
            // the static helper.
            ArrayList inclusions = DataAccessStatic.GetCustomInclusions(windowSetID, location, this, this.pplusConn);
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return inclusions;
        }

        /// <summary>
        /// Gets custom inclusions for the current Windoset ID.
        /// </summary>
        /// <param name="windowSetID">ID of the current windowset.</param>
        /// <returns>Custom inclusions for passed in windowset ID.</returns>
        public ArrayList GetAllowedWISDs(int windowSetID)
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllowedWISDs");
            // Runs without taking the instance lock; access to the shared connection is left to
            // the static helper.
            ArrayList inclusions = DataAccessStatic.GetAllowedWISDs(windowSetID, this, this.pplusConn);
            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
            return inclusions;
        }


        /// <summary>
        /// Holds the lock for the whole recursive walk, so the tree is read as one consistent pass
        /// on the shared connection.
        /// </summary>
        public NameIDList GetAllWindowsetsInTree()
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllWindowsetsInTree");

                NameIDList windowsets = new NameIDList();

                // Starting at parent 0 takes the whole tree; window sets with TreeID 0 are added
                // last, after every branch.
                this.BuildWindowSetList(0, windowsets);

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                return windowsets;
            }
        }

        /// <summary>
        /// Walks the tree depth first: all child branches are added before the window sets that
        /// hang directly on this branch, so deeper window sets come earlier in the list.
        /// </summary>
        private void BuildWindowSetList(int parentID, NameIDList windowsets)
        {
            // Child IDs are collected and the reader closed before recursing, because each
            // recursive call opens its own reader on the same connection.
            List<int> treeIDs = new List<int>();

            string query = "select ID from tree where parent = " + parentID.ToString() + " order by TreeOrder";
            using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
            {
                using (DbDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        treeIDs.Add(rdr.GetInt32(0));
                    }
                }
            }
            foreach (int id in treeIDs)
            {
                this.BuildWindowSetList(id, windowsets);
            }
            query = "select WindowSetID, Name from WindowSets where TreeID = " + parentID.ToString() + " order by fldOrder";
            using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
            {
                using (DbDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        windowsets.Add(new NameID()
                        {
                            ID = rdr.GetInt32(0),
                            Name = rdr.GetString(1)
                        });
                    }
                }
            }
        }

        public ArrayList GetAllWindowsets()
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllWindowsets");

                // The connection is wrapped so the static helper can open it only when needed.
                ArrayList windowsets = DataAccessStatic.GetAllWindowsets(this, new OnDemandConnection(this.pplusConn));

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                return windowsets;
            }
        }

        /// <summary>
        /// Gets a list of all available windows for the given dataset
        /// </summary>
        /// <returns>Arraylist containing WindowInfo objects</returns>
        public ArrayList GetAllWindows()
        {
            lock (m_oLocker)
            {
                //Thread on commandbuilder is not 100% safe.  Big shortcomings.

                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllWindows");

                WindowInfo oWindow;
                ArrayList arrWindows = new ArrayList();
                string query = "select windowid, name from windows order by windowid";
                using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (DbDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            oWindow = new WindowInfo();
                            oWindow.WindowID = dr.GetInt32(0);
                            // Each name is passed through the translator keyed by the window ID
                            // and the Name field, so a translation replaces the stored name when
                            // translation is enabled.
                            oWindow.WindowName = DataAccessStatic.Translate(dr.GetString(1),
                                TranslationTables.Windows,
                                oWindow.WindowID.ToString(),
                                "Name",
                                m_bEnableTranslator,
                                m_oTranslator);
                            arrWindows.Add(oWindow);
                        }
                    }
                }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return arrWindows;
            }
        }

        /// <summary>
        /// Gets a quickcode with the specified information from the database.
        /// </summary>
        /// <param name="QuickCode">The quickocde to find.</param>
        /// <returns>Null or QuickCode object.</returns>
        public QuickCode GetQuickCode(string QuickCode)
        {
            lock (m_oLocker)
            {
                //Thread on commandbuilder is not 100% safe.  Big shortcomings.

                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetQuickCode");

                QuickCode quickCode = null;

                // Only the first matching row is read; duplicate quick codes in the table are
                // ignored after the first.
                string query = "select standardid, quickcode, WSID from WindowsetStandards where quickcode ='" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (DbDataReader dr = cmd.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            quickCode = new QuickCode();
                            quickCode.Code = (string)dr["QuickCode"];
                            // StandardID is read through its string form and parsed into a Guid,
                            // which works whether the provider returns a Guid or text; a value
                            // that is not a Guid text throws here.
                            quickCode.ID = new Guid(dr["StandardID"].ToString());
                            quickCode.QuickCodeType = QuickCodeTypes.Windowset;
                            quickCode.StopAtLayout = false;
                            quickCode.WSID = Convert.ToInt32(dr["WSID"]);
                        }
                    }
                }

                // A miss in WindowsetStandards falls through to WindowsetStandards2, then
                // QuickCode, then FullyConfiguredQuickCodes; the first table with a matching row
                // wins, so a code present in two tables always resolves to the earlier one.
                if (quickCode == null && QuickCode != null)
                {
                    query = "select standardid, quickcode, WSID, Height, Width, numberwide from WindowsetStandards2 where quickcode = '" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                quickCode = new QuickCode();
                                quickCode.Code = (string)dr["QuickCode"];
                                quickCode.ID = new Guid(dr["StandardID"].ToString());
                                quickCode.QuickCodeType = QuickCodeTypes.Windowset2;
                                quickCode.StopAtLayout = false;
                                quickCode.WSID = Convert.ToInt32(dr["WSID"]);
                                quickCode.Height = Convert.ToSingle(dr["Height"]);
                                quickCode.Width = Convert.ToSingle(dr["Width"]);
                                quickCode.NumberWide = Convert.ToInt32(dr["NumberWide"]);
                            }
                        }
                    }
                }

                if (quickCode == null && QuickCode != null)
                {
                    query = "select id, code, stopatlayout, Windowsetid, numberwide from QuickCode where code = '" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                quickCode = new QuickCode();
                                quickCode.Code = (string)dr["Code"];
                                quickCode.ID = new Guid(dr["ID"].ToString());
                                quickCode.QuickCodeType = QuickCodeTypes.PassThrough;
                                quickCode.StopAtLayout = Convert.ToBoolean(dr["StopAtLayout"]);
                                quickCode.WSID = Convert.ToInt32(dr["WindowSetID"]);
                                quickCode.NumberWide = Convert.ToInt32(dr["NumberWide"]);
                            }
                        }
                    }
                }

                // FullyConfiguredQuickCodes is only read when the schema version is at least
                // FullyConfiguredQuickCodes, so older databases never reach this query.
                if (quickCode == null && QuickCode != null && m_eCurrentSchemaVersion >= DBSchemaVersions.FullyConfiguredQuickCodes)
                {
                    query = "select id from FullyConfiguredQuickCodes where QuickCode = '" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                    using (DbCommand cmd = DBFactory.GetCommand(m_ProviderType, query, this.pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader dr = cmd.ExecuteReader())
                        {
                            if (dr.Read())
                            {
                                quickCode = new QuickCode();
                                quickCode.Code = QuickCode;
                                quickCode.ID = new Guid(dr["ID"].ToString());
                                quickCode.QuickCodeType = QuickCodeTypes.FullyConfigured;
                                quickCode.StopAtLayout = false;
                            }
                        }
                    }
                }


                // The brand is stamped on every found code before filtering, whichever table it
                // came from.
                if (quickCode != null)
                {
                    quickCode.BrandID = m_iCurrentBrandID;
                }

                // Fully configured codes carry no WSID, so they skip the window set filter; every
                // other type is dropped to null when its window set is in the filtered set, and
                // the caller then sees the same result as an unknown code.
                if (quickCode != null && quickCode.QuickCodeType != QuickCodeTypes.FullyConfigured)
                {
                    HashSet<int> filteredWindowSetIDs = GetFilteredWindowSetIDs();
                    if (filteredWindowSetIDs.Contains(quickCode.WSID))
                    {
                        quickCode = null;
                    }
                }

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

                return quickCode;
            }
        }

        /// <summary>
        /// Gets all quickcodes in the specified dataset
        /// </summary>
        /// <returns>An ArrayList of all the quickcodes in the database.</returns>
        public ZALDETIAArrayList3 GetAllQuickCodes()
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetAllQuickCodes");

            // Runs outside the instance lock and relies on the static helper for access to the
            // connection.
            QuickCodeList quickCodes = DataAccessStatic.GetAllQuickCodes(this, new OnDemandConnection(this.pplusConn));

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return quickCodes;
        }


        /// <summary>
        /// Gets a list of vertical mulls for the specified window layout parameters. This method allows a
        /// generic windowset to be passed in and then the appropriate vertical mulle configuration will be returned.
        /// </summary>
        /// <param name="WSID">Windowset from which to get the vertical mulls.</param>
        /// <param name="NumberWide">The desired width of the layout.</param>
        /// <param name="NumberHigh">The desired height of the layout.</param>
        /// <returns>An object containing an array of <c>Mull</c> objects. If there are no mulls or an error occurs an
        /// empty array will be provided. It is safe to cast this result to <c>MullList</c> but might not be safe to
        /// cast to other object types.</returns>
        public object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh)
        {
            lock (m_oLocker)
            {
                //Thread on commandbuilder is not 100% safe.  Big shortcomings.

                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetVMulls");

                // One vertical mull sits between each pair of adjacent units in a row, so a layout
                // 3 wide and 2 high needs 2 * (3 - 1) = 4 mulls.
                int xMullCount = NumberHigh * (NumberWide - 1);
                // A NumberWide of zero makes the product negative, so the count is clamped and an
                // empty list is returned.
                if (xMullCount < 0)
                    xMullCount = 0;
                // The initial capacity is only a size hint and is larger than the mull count; it
                // does not limit the list.
                MullList mulls = new MullList(NumberWide * NumberHigh);
                for (int i = 0; i < xMullCount; i++)
                {
                    // The same window set mull is fetched once per position, and positions where
                    // it returns null are skipped, so the list can be shorter than the computed
                    // count.
                    var mull = (Mull) GetWindowSetVMull(WSID);
                    if (mull != null)
                        mulls.Add(mull);
                }

            DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);

            return mulls;
            }
        }

        public KeyValuePair<string, string>[] GetQuestionExtraFields(Guid questionID, QuestionExtraFieldType questionType)
        {
            KeyValuePair<string, string>[] extraFields = null;
            // On schemas older than QuestionExtraFields this returns null rather than an empty
            // array, so callers must check for null.
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.QuestionExtraFields)
            {
                // Results are cached per question ID and type; the separator joins the two parts
                // so different IDs and types cannot build the same key.
                extraFields = DataAccessStatic.RunCachedLookup(
                    this.m_oCache,
                    this.m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.QuestionExtraFields,
                    string.Join("\0||\0", questionID, questionType),
                    () => DataAccessStatic.GetQuestionExtraFields(
                        null, questionID, questionType, this.m_ProviderType, this.pplusConn));
            }
            return extraFields;
        }

        /// <summary>
        /// Same lookup keyed by the integer question ID; it shares the cache type with the Guid
        /// overload, and the key text differs only by the ID form.
        /// </summary>
        public KeyValuePair<string, string>[] GetQuestionExtraFields(int questionIntID, QuestionExtraFieldType questionType)
        {
            KeyValuePair<string, string>[] extraFields = null;
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.QuestionExtraFields)
            {
                extraFields = DataAccessStatic.RunCachedLookup(
                    this.m_oCache,
                    this.m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.QuestionExtraFields,
                    string.Join("\0||\0", questionIntID, questionType),
                    () => DataAccessStatic.GetQuestionExtraFields(
                        questionIntID, null, questionType, this.m_ProviderType, this.pplusConn));
            }
            return extraFields;
        }


        #region obsolate methods
        /// <summary>
        /// Returns a list of all of the possible values for the specified extra field name.
        /// </summary>
        /// <param name="FieldName">Name of the Extra Field</param>
        /// <returns>All possible values for this Extra Field Name</returns>
        public List<string> GetExtraFieldValues(string FieldName)
        {
            return new List<string>();
        }
        #endregion
        #endregion

        #region ILocalDataAccess Interface Members
        /// <summary>
        /// Locked so the base path is read and written consistently with the queries that use it.
        /// </summary>
        public string WorkingPath
        {
            get
            {
                lock (m_oLocker)
                {
                    return sBasePath;
                }
            }
            set
            {
                lock (m_oLocker)
                {
                    sBasePath = value;
                }
            }
        }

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
        /// Gets the current connection string to the database.
        /// </summary>
        public string ConnectionString
        {
            get { return m_sPPConnectionString; }
        }

        public clsUser UserObject
        {
            get
            {
                return oUser;
            }
        }

        #endregion

        #region NonConfiguredItems

        /// <summary>
        /// Gets all nonconfiguredItems.
        /// </summary>
        /// <returns>A DataSet with the nonconfigured items.</returns>
        public DataSet GetAllNonConfiguredItems()
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            lock (m_oLocker)
            {
                DataSet dstNonConfigureItems;

                string oCommandString = "select nonconfigid, name, price, icon from nonconfigureditems";
                using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                {
                    oCommand.CommandType = CommandType.Text;

                    using (DbDataAdapter oAdapter = DBFactory.GetDataAdapter(m_ProviderType, oCommand))
                    {
                        dstNonConfigureItems = new DataSet();
                        // The whole table is loaded into memory; an empty table gives a DataSet
                        // with one empty table.
                        oAdapter.Fill(dstNonConfigureItems);
                    }
                }
                return dstNonConfigureItems;
            }
        }

        #endregion

        #region Future

        /// <summary>
        /// Adds an EDI Windowset entry.
        /// </summary>
        /// <param name="ID">Unique ID of the EDI Windowset.</param>
        /// <param name="Desc">Description of the EDI Windowset.</param>
        /// <param name="Serialization">The windowset serialization XML.</param>
        /// <param name="WSID">The Windowset ID of the parent windowset.</param>
        /// <param name="EDICode">The EDI Code overriden by any customer code.</param>
        /// <param name="IntegrationDBConnectionString">A connection string to the EDI database.</param>
        /// <param name="CustomerItemNumber">The EDI Code to be used for this windowset</param>
        /// <param name="ConfiguratorVersion">The version of the configurator that is needed for this parent windowset.</param>
        /// <returns>The ID of the EDI Windowset.</returns>
        public Guid AddEDIWindowset(Guid ID, string Desc, string Serialization, int WSID, string EDICode, string IntegrationDBConnectionString, string CustomerItemNumber, Guid ConfiguratorVersion)
        {
            lock (m_oLocker)
            {
                // Throws while holding the lock; the lock is released as the exception leaves the
                // block.
                throw new NotImplementedException("AddEDIWindowset");
            }
        }
        #endregion //Future


        #region Windowset Standard Groups

        /// <summary>
        /// Gets the name of a windowset standard group from the database.
        /// </summary>
        /// <param name="GroupID">ID of the standard group.</param>
        /// <returns>The group name, or an empty string.</returns>
        public string GetWindowsetStandardGroupName(Guid GroupID)
        {
            // Like its neighbours, this method takes the lock before using the shared connection.
            lock (m_oLocker)
            {
            string Name = "";

            string oCommandString = "select groupname from WindowSetStandardGroup where GroupID = '" + GroupID.ToString() + "'";

            using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
            {
                using (DbDataReader reader = oCommand.ExecuteReader())
                {
                    // Every row is read and the last non-null name wins; with no row or only nulls
                    // the empty string is returned.
                    while (reader.Read())
                    {
                        if (!reader.IsDBNull(0))
                        {
                            Name = reader.GetString(0);
                        }
                    }
                }
            }
            return Name;
            }
        }

        /// <summary>
        /// Gets all of the standard groups on windowset.
        /// </summary>
        /// <param name="WindowSetID"></param>
        /// <returns></returns>
        public ArrayList GetWindowSetStandardGroups(int WindowSetID)
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetStandardGroups");

                ArrayList Groups = new ArrayList();
                // A failing query yields an empty list instead of an exception.
                try
                {
                    string oCommandString = "select GroupID from WindowSetStandardGroup where WindowSetID = " + WindowSetID.ToString();

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                Groups.Add(reader.GetGuid(0));
                            }
                        }
                    }
                }
                catch
                {
                    //This will only occur on first run as the tables dont exist yet.
                }

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return Groups;
            }
        }

        /// <summary>
        /// gets the standard groups the window is on.
        /// </summary>
        /// <param name="WindowID"></param>
        /// <returns></returns>
        public ArrayList GetStandardGroups(int WindowID)
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetStandardGroups");

                ArrayList Groups = new ArrayList();
                // A failing query yields an empty list instead of an exception.
                try
                {
                    string oCommandString = "select GroupID from WindowStandardGroups where WindowID = " + WindowID.ToString();
                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                Groups.Add(reader.GetGuid(0));
                            }
                        }
                    }
                }
                catch
                {
                    //This will only occur on first run as the tables dont exist yet.
                }

                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return Groups;
            }
        }

        /// <summary>
        /// Gets the standard group information for the given standard group id.
        /// </summary>
        /// <param name="GroupID">ID of the standard group.</param>
        /// <returns>The standard group data.</returns>
        public object GetWindowSetStandardGroup(Guid GroupID)
        {
            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetWindowSetStandardGroup");

                StandardGroupQuestions StandardGroup = new StandardGroupQuestions();
                StandardGroup.GroupID = GroupID;
                // Errors are swallowed and the group is returned with only its ID and whatever
                // dimensions were read.
                try
                {
                    // Get the dimension answers for the standard group
                    string oCommandString = "select DimensionID from WindowSetStandardGroupToDimension where groupid = " + DBFactory.GetGuidSyntax(m_ProviderType, GroupID);
                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                StandardGroup.Dimensions.Add(reader.GetGuid(0));
                            }
                        }
                    }
                }
                catch
                {
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return StandardGroup;
            }
        }

        /// <summary>
        /// Gets the standard group information for the given standard group id.
        /// </summary>
        /// <param name="GroupID">ID of the standard group.</param>
        /// <returns>The standard group data.</returns>
        public object GetStandardGroup(Guid GroupID)
        {
            //Thread on commandbuilder is not 100% safe.  Big shortcomings.

            lock (m_oLocker)
            {
                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetStandardGroup");

                StandardGroupQuestions StandardGroup = new StandardGroupQuestions();
                StandardGroup.GroupID = GroupID;
                // Any failure in the sequence stops the remaining queries, so the returned group
                // can be partly filled; lists already read are kept.
                try
                {
                    string oCommandString = "select questionid from WindowStandardGroupToQuestion where groupid = '" + GroupID.ToString() + "'";

                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                StandardGroup.Questions.Add(reader.GetGuid(0));
                            }
                        }
                    }

                    // Get the dimension answers for the standard group
                    oCommandString = "select DimensionID from WindowStandardGroupToDimension where groupid = '" + GroupID.ToString() + "'";
                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                StandardGroup.Dimensions.Add(reader.GetGuid(0));
                            }
                        }
                    }

                    //Thread on commandbuilder is not 100% safe.  Big shortcomings.
                    // Get the wrap answers for the standard group
                    oCommandString = "select QuestionID from WindowStandardGroupToWrapQuestion where groupid = '" + GroupID.ToString() + "'";
                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                StandardGroup.WrapQuestions.Add(reader.GetGuid(0));
                            }
                        }
                    }

                    // Grille App stuff...
                    StandardGrilleQuestion question = null;
                    // -1 is used as the starting marker so the first row always opens a new group.
                    int ID = -1;

                    //Thread on commandbuilder is not 100% safe.  Big shortcomings.
                    // Get the Grille Answer for the standard group
                    oCommandString = "select QuestionID, GAI from WindowStandardGroupToGAQuestion where groupid = '" + GroupID.ToString() + "' order by GAI";
                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Rows are ordered by GAI, so all questions of one grille
                                // application arrive together; a new group object is started each
                                // time GAI changes.
                                if (ID != Convert.ToInt32(reader["GAI"]))
                                {
                                    question = new StandardGrilleQuestion();
                                    question.ID = Convert.ToInt32(reader["GAI"]);
                                    StandardGroup.GrilleAppQuestions.Add(question);
                                    ID = question.ID;
                                }
                                question.Questions.Add(new Guid(reader["QuestionID"].ToString()));
                            }
                        }
                    }

                    //Thread on commandbuilder is not 100% safe.  Big shortcomings.
                    // Get the Grille Pattern for the standard group
                    oCommandString = "select QuestionID, GPI from WindowStandardGroupToGPQuestion where groupid = '" + GroupID.ToString() + "' order by GPI";
                    using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                    {
                        oCommand.CommandType = CommandType.Text;
                        using (DbDataReader reader = oCommand.ExecuteReader())
                        {
                            // The group state is reset before the pattern rows, otherwise the
                            // first pattern question could be added to the last application group.
                            question = null;
                            ID = -1;
                            while (reader.Read())
                            {
                                // Rows are ordered by GPI, so each change of GPI starts a new
                                // grille pattern group.
                                if (ID != Convert.ToInt32(reader["GPI"]))
                                {
                                    question = new StandardGrilleQuestion();
                                    question.ID = Convert.ToInt32(reader["GPI"]);
                                    StandardGroup.GrillePatternQuestions.Add(question);
                                    ID = question.ID;
                                }
                                question.Questions.Add(new Guid(reader["QuestionID"].ToString()));
                            }
                        }
                    }
                }
                catch
                {
                    //This will only occur on first run as the tables dont exist yet.
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return StandardGroup;
            }
        }
        #endregion

        /// <summary>
        /// Retreives a list of available windowsets for the specified tree.
        /// </summary>
        /// <param name="TreeID">ID of the Tree branch to retreive</param>
        /// <returns>List of windowsets.</returns>
        [Obsolete]
        public ArrayList GetWindowSets(int TreeID, int WSID)
        {
            // Converts the images list to the older ArrayList form for existing callers.
            return GetWindowSetImages(TreeID, WSID).ToArrayList();
        }

        public WindowSetImagesList GetWindowSetImages(int treeID, int wsid)
        {
            lock (m_oLocker)
            {
                // Inclusions for the window set are resolved through the cache first and then
                // restrict which window sets the tree branch shows.
                var inclusions = DataAccessStatic.RunInclusionsQuery(
                    this.GetInclusionsQuery(wsid),
                    new OnDemandConnection(this.pplusConn),
                    this.m_oCache,
                    this.m_oCacheSettings);

                // Passes the filtered window set cache by reference, so the shared cached filter
                // result on this instance can be replaced by the call.
                return DataAccessStatic.GetWindowSetImages(
                                                    treeID,
                                                    inclusions,
                                                    true,
                                                    sSecurityXML,
                                                    this.m_ProviderType,
                                                    new OnDemandConnection(this.pplusConn),
                                                    this.m_oAppConfig,
                                                    this.UsedProductGroupObjectFilterTypes,
                                                    this.m_oProductGroupHelper,
                                                    this.ProductGroups,
                                                    this.oClientInfo,
                                                    this.oUser,
                                                    this.m_eWebContext,
                                                    this.m_sBizSegmentCode,
                                                    this.m_iCurrentBrandID,
                                                    this.m_bEnableTranslator,
                                                    this.m_oTranslator,
                                                    this.CurrentSchemaVersion,
                                                    ref this.m_FilteredWindowSetsCache,
                                                    this.CentralizedProductFilterRules,
                                                    this.m_oCache,
                                                    this.m_oCacheSettings);
            }
        }

        /// <summary>
        /// Retreives a list of available windowsets for the specified tree, properly formatted
        /// for the custom inclusions.
        /// </summary>
        /// <param name="TreeID">ID of the Tree branch to retreive</param>
        /// <param name="location">
        /// Location being used for custom inclusions (valid values: 0 - above, 1 - below, 2 - left, 3 - right)
        /// </param>
        /// <returns>List of windowsets.</returns>
        public WindowSetImagesList GetWindowSetImages(int treeID, int wsid,
            CustomLocation location, bool opp)
        {
            lock (m_oLocker)
            {
                // The location and opposite flag select the inclusions for one side of the window
                // set before the images are built.
                var inclusions = DataAccessStatic.RunInclusionsQuery(
                    this.GetInclusionsQuery(wsid, location, opp),
                    new OnDemandConnection(this.pplusConn),
                    this.m_oCache,
                    this.m_oCacheSettings);

                return DataAccessStatic.GetWindowSetImages(
                                                    treeID,
                                                    inclusions,
                                                    true,
                                                    sSecurityXML,
                                                    this.m_ProviderType,
                                                    new OnDemandConnection(this.pplusConn),
                                                    this.m_oAppConfig,
                                                    this.UsedProductGroupObjectFilterTypes,
                                                    this.m_oProductGroupHelper,
                                                    this.ProductGroups,
                                                    this.oClientInfo,
                                                    this.oUser,
                                                    this.m_eWebContext,
                                                    this.m_sBizSegmentCode,
                                                    this.m_iCurrentBrandID,
                                                    this.m_bEnableTranslator,
                                                    this.m_oTranslator,
                                                    this.CurrentSchemaVersion,
                                                    ref this.m_FilteredWindowSetsCache,
                                                    this.CentralizedProductFilterRules,
                                                    this.m_oCache,
                                                    this.m_oCacheSettings);
            }
        }

        public WindowSetImagesList GetWindowSetImages(int treeID, StackingInclusionFilterList filters)
        {
            lock (m_oLocker)
            {
                // The stacking filters build the inclusions query, which then limits the images of
                // the branch.
                var inclusions = DataAccessStatic.RunInclusionsQuery(
                    this.GetInclusionsQuery(filters),
                    new OnDemandConnection(this.pplusConn),
                    this.m_oCache,
                    this.m_oCacheSettings);

                return DataAccessStatic.GetWindowSetImages(
                                                        treeID,
                                                        inclusions,
                                                        true,
                                                        sSecurityXML,
                                                        this.m_ProviderType,
                                                        new OnDemandConnection(this.pplusConn),
                                                        this.m_oAppConfig,
                                                        this.UsedProductGroupObjectFilterTypes,
                                                        this.m_oProductGroupHelper,
                                                        this.ProductGroups,
                                                        this.oClientInfo,
                                                        this.oUser,
                                                        this.m_eWebContext,
                                                        this.m_sBizSegmentCode,
                                                        this.m_iCurrentBrandID,
                                                        this.m_bEnableTranslator,
                                                        this.m_oTranslator,
                                                        this.CurrentSchemaVersion,
                                                        ref this.m_FilteredWindowSetsCache,
                                                        this.CentralizedProductFilterRules,
                                                        this.m_oCache,
                                                        this.m_oCacheSettings);
            }
        }

        /// <summary>
        /// Gets the latest version number of the database.
        /// </summary>
        /// <returns>Version number.</returns>
        [Obsolete]
        public int GetLatestPKVersionNumber()
        {
            lock (m_oLocker)
            {
                //Thread on commandbuilder is not 100% safe.  Big shortcomings.

                DataAccessTraceHelper.AddDebugTrace(m_oAppConfig, m_cTracePrefix, "GetLatestPKVersionNumber");

                // Defaults to 1 when the version table has no row.
                int iVersion = 1;
                string oCommandString = "select currentversion from version";
                using (DbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oCommandString, this.pplusConn))
                {
                    oCommand.CommandType = CommandType.Text;
                    using (DbDataReader reader = oCommand.ExecuteReader())
                    {
                        if (reader.Read())
                            iVersion = reader.GetInt32(0);
                    }
                }
                DataAccessTraceHelper.EndDebugTrace(m_oAppConfig);
                return iVersion;
            }
        }

        /// <summary>
        /// Retreives a list of windowsets, available for the specified tree.
        /// </summary>
        /// <param name="TreeID">ID of the Tree branch to retreive</param>
        /// <returns>List of windowsets.</returns>
        [Obsolete]
        public ArrayList GetWindowSets(int TreeID)
        {
            lock (m_oLocker)
            {
                // The call below also takes the lock; the lock is reentrant on the same thread, so
                // nesting does not deadlock.
                return GetWindowSetImages(TreeID).ToArrayList();
            }
        }

        public WindowSetImagesList GetWindowSetImages(int TreeID)
        {
            lock (m_oLocker)
            {
                // No inclusions are passed, so only tree, security, product group and pricing
                // filters apply to the branch.
                return DataAccessStatic.GetWindowSetImages(
                                                        TreeID,
                                                        null,
                                                        true,
                                                        sSecurityXML,
                                                        this.m_ProviderType,
                                                        new OnDemandConnection(this.pplusConn),
                                                        this.m_oAppConfig,
                                                        this.UsedProductGroupObjectFilterTypes,
                                                        this.m_oProductGroupHelper,
                                                        this.ProductGroups,
                                                        this.oClientInfo,
                                                        this.oUser,
                                                        this.m_eWebContext,
                                                        this.m_sBizSegmentCode,
                                                        this.m_iCurrentBrandID,
                                                        this.m_bEnableTranslator,
                                                        this.m_oTranslator,
                                                        this.CurrentSchemaVersion,
                                                        ref this.m_FilteredWindowSetsCache,
                                                        this.CentralizedProductFilterRules,
                                                        this.m_oCache,
                                                        this.m_oCacheSettings);
            }
        }

        /// <summary>
        /// Gets the image for the specified windowset ID.
        /// </summary>
        /// <param name="WSID">The unique identifier for the windowset to review.</param>
        /// <returns>Null or byte array.</returns>
        public byte[] GetWindowSetImage(int WSID)
        {
            lock (m_oLocker)
            {
                // The final flag is passed as false here, as in the root check and category calls
                // below.
                return DataAccessStatic.GetWindowSetImage(this.pplusConn, WSID, false);
            }
        }

        /// <summary>
        /// Determines if there are windowsets or quickcodes at the root level of the application.
        /// </summary>
        /// <returns>True or False to indicate whether or not there are windowsets/quickcodes.</returns>
        public bool IsWindowSetsQuickcodesAtRoot()
        {
            lock (m_oLocker)
            {
                return DataAccessStatic.IsWindowSetsQuickcodesAtRoot(
                    this.pplusConn,
                    false,
                    this.m_eCurrentSchemaVersion,
                    this.oClientInfo,
                    this.oUser,
                    this.m_eWebContext,
                    ref this.m_FilteredWindowSetsCache,
                    this.CentralizedProductFilterRules,
                    this.m_ProviderType,
                    this.m_oCache,
                    this.m_oCacheSettings);
            }
        }

        /// <summary>
        /// Retrieves the list of TreeNode objects for the application. A list of these objects is constructed during
        /// the principal initialization step and it is used to setup the application menu.
        /// </summary>
        public TreeNodeList GetProductCategoryNodes()
        {
            lock (m_oLocker)
            {
                // Category nodes are built with the current brand and translator so the menu shows
                // translated names for that brand.
                return DataAccessStatic.GetProductCategoryNodes(
                    this.pplusConn,
                    false,
                    this.m_eCurrentSchemaVersion,
                    this.m_bEnableTranslator,
                    this.m_oTranslator,
                    this.ConfiguratorImagesPath,
                    this.CurrentBrandID);
            }
        }

    }
}
