/*
 * Reads window sets, windows, quick codes, standard groups and related lookups from the local
 * database for LocalDataAccess. Most methods build SQL text, run it through commands from
 * DBFactory on the shared pplusConn connection, and turn each row into a WeltaRia object or list.
 * Most query methods hold m_oLocker for their whole body, so only one of them uses the connection
 * at a time, and they bracket their work with AddDebugTrace and EndDebugTrace. Several queries are
 * shaped by m_eCurrentSchemaVersion, which adds columns or tables only from a given schema version
 * on. Quick codes are gathered from up to four tables and dropped when their window set ID is in
 * GetFilteredWindowSetIDs, except fully configured ones, which are never filtered; some methods
 * swallow every exception and return what was collected, while others let exceptions propagate.
 */
namespace WeltaRia.Data
{
    using TormeVex;
    using TormeVex.NameValue;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Data.SqlClient;
    using ZALDETIA.User;
    using System;
    using System.Collections;
    using System.Data;

    public partial class LocalDataAccess : WeltaRia.Data.IAppDataAccess, WeltaRia.Data.IDataAccess, ICloneable, IDisposable
    {
        /// <summary>
        /// Returns one WindowSetInfo for each Inclusions row whose WindowSetID is the argument, in
        /// whatever order the database yields, since the query has no order by. An ID with no
        /// inclusions gives an empty list, and an inclusion that points at a window set missing
        /// from WindowSets drops out through the inner join.
        /// </summary>
        public ArrayList GetAllowedWISDs(int WindowSetID)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetAllowedWISDs");
                //get only inclusion window sets
                WeltaRia.WindowSetInfo item;
                ArrayList list = new ArrayList();
                var sql =
                    $"select WindowSets.WindowSetID, NAME from WindowSets inner join Inclusions on Inclusions.WindowSetIncluded = WindowSets.WindowSetID where Inclusions.WindowSetID = {WindowSetID}";
                using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                    {
                        while (sqlDataReader.Read())
                        {
                            item = new WeltaRia.WindowSetInfo();
                            item.WindowSetID = sqlDataReader.GetInt32(0);
                            // GetString throws if NAME is NULL, so every included window set needs
                            // a name. The ID is assigned on the line before because Translate uses
                            // its text form as the lookup key, together with the WindowSetInfo
                            // translation table, the field "Name" and the translator settings.
                            item.WindowSetName = WeltaRia.Data.DataAccessStatic.Translate(sqlDataReader.GetString(1), WeltaRia.TranslationTables.WindowSetInfo, item.WindowSetID.ToString(), "Name", this.m_bEnableTranslator, this.m_oTranslator);
                            list.Add(item);
                        }
                    }
                }
                // EndDebugTrace is reached only on the normal return path, because no finally
                // block wraps the reads; the same holds for every traced method here.
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Flattens the whole tree, starting from root parent 0, into one NameIDList through
        /// BuildWindowSetList. The lock taken here also covers every recursive call, which takes no
        /// lock of its own. Names are returned raw, without the Translate step used by
        /// GetAllowedWISDs and GetAllWindows.
        /// </summary>
        public NameIDList GetAllWindowsetsInTree()
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetAllWindowsetsInTree");
                NameIDList windowsetList = new NameIDList();
                this.BuildWindowSetList(0, windowsetList);
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return windowsetList;
            }
        }


        /// <summary>
        /// Appends window sets depth first in post-order. Example: for root 0 with children A then
        /// B by TreeOrder, the list becomes A's subtree, A's own sets, B's subtree, B's own sets,
        /// and last the sets with TreeID 0, each group ordered by fldOrder. Each call recurses into
        /// every child it finds, so the parent links must form a tree without cycles.
        /// </summary>
        private void BuildWindowSetList(int parentID, NameIDList windowsets)
        {
            // Child IDs are buffered so this reader is disposed before recursing; each recursive
            // call then opens its own commands and readers on the same connection.
            List<int> childrenTreeNodeIDs = new List<int>();
            var sql = $"select ID from tree where parent = {parentID} order by TreeOrder";
            using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
            {
                using (var sqlDataReader = cmd.ExecuteReader())
                {
                    while (sqlDataReader.Read())
                    {
                        childrenTreeNodeIDs.Add(sqlDataReader.GetInt32(0));
                    }
                }
            }

            foreach (int treeID in childrenTreeNodeIDs)
            {
                this.BuildWindowSetList(treeID, windowsets);
            }

            // parentID is reused here as a TreeID, so a node's own window sets are read only after
            // all of its descendants have been added.
            sql = $"select WindowSetID, Name from WindowSets where TreeID = {parentID} order by fldOrder";
            using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
            {
                using (var sqlDataReader = cmd.ExecuteReader())
                {
                    while (sqlDataReader.Read())
                    {
                        // GetString throws on a NULL Name, and the ID comes straight from
                        // WindowSetID with no translation.
                        windowsets.Add(new TormeVex.NameValue.NameID
                        {
                            ID = sqlDataReader.GetInt32(0),
                            Name = sqlDataReader.GetString(1)
                        });
                    }
                }
            }
        }


        /// <summary>
        /// Hands all the work to DataAccessStatic.GetAllWindowsets: the schema version, the
        /// provider type, the connection wrapped in an OnDemandConnection, the cache and its
        /// settings, the client ID and the translator settings. Whatever list it returns goes back
        /// to the caller.
        /// </summary>
        public ArrayList GetAllWindowsets()
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetAllWindowsets");
                ArrayList registeredFiles = WeltaRia.Data.DataAccessStatic.GetAllWindowsets(this.m_eCurrentSchemaVersion, m_ProviderType, new OnDemandConnection(this.pplusConn), this.m_oCache, this.m_oCacheSettings, this.m_gClientID, m_bEnableTranslator, m_oTranslator);
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return registeredFiles;
            }
        }

        /// <summary>
        /// Returns one WindowInfo for every row of windows, ordered by windowid. Each name passes
        /// through Translate, keyed by the TranslationTables.WindowInfo table, the window ID as
        /// text and the field "Name".
        /// </summary>
        public ArrayList GetAllWindows()
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetAllWindows");
                WeltaRia.WindowInfo item;
                ArrayList list = new ArrayList();
                var sql = "select windowid, name from windows order by windowid";
                using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    using (IDataReader sqlDataReader = cmd.ExecuteReader())
                    {
                        while (sqlDataReader.Read())
                        {
                            item = new WeltaRia.WindowInfo();
                            item.WindowID = sqlDataReader.GetInt32(0);
                            item.WindowName = WeltaRia.Data.DataAccessStatic.Translate(sqlDataReader.GetString(1), WeltaRia.TranslationTables.WindowInfo, item.WindowID.ToString(), "Name", this.m_bEnableTranslator, this.m_oTranslator);
                            list.Add(item);
                        }
                    }
                }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Looks the code up in four tables in a fixed order and returns the first hit, or null.
        /// WindowsetStandards gives type Full, WindowsetStandards2 gives Full2 with height, width
        /// and number wide, and QuickCode gives Standard. FullyConfiguredQuickCodes gives
        /// FullyConfigured, but only from schema version AddedFullyConfiguredQuickCodes on. Each
        /// lookup reads at most one row, and with no order by it is up to the database which of
        /// several duplicate codes is read.
        /// </summary>
        public WeltaRia.QuickCode GetQuickCode(string QuickCode)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetQuickCode");
                WeltaRia.QuickCode quickCode = null;
                // Each query embeds the code as a quoted literal after passing it through
                // SQLHelper.MakeSQLStatementSafeQuotesAllowed. This first query runs even when
                // QuickCode is null, while the three later ones require it to be non-null.
                var sql = "select standardid, quickcode, WSID from WindowsetStandards where quickcode ='" + TormeVex.SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                {
                    com.CommandType = CommandType.Text;
                    using (IDataReader sqlDataReader = com.ExecuteReader())
                    {
                        if (sqlDataReader.Read())
                        {
                            quickCode = new WeltaRia.QuickCode();
                            quickCode.Code = (string)sqlDataReader["QuickCode"];
                            // Going through ToString and the Guid constructor accepts any column
                            // whose text parses as a GUID; other text, including the empty string
                            // that a DBNull gives, throws FormatException.
                            quickCode.ID = new Guid(sqlDataReader["StandardID"].ToString());
                            quickCode.QuickCodeType = WeltaRia.QuickCodeTypes.Full;
                            quickCode.StopAtLayout = false;
                            quickCode.WSID = Convert.ToInt32(sqlDataReader["WSID"]);
                        }
                    }
                }
                // A later table is tried only while nothing has been found, so the first table
                // with a match decides the QuickCodeType.
                if ((quickCode == null) && (QuickCode != null))
                {
                    sql = "select standardid, quickcode, WSID, Height, Width, numberwide from WindowsetStandards2 where quickcode = '" + TormeVex.SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                    using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        com.CommandType = CommandType.Text;
                        using (IDataReader sqlDataReader = com.ExecuteReader())
                        {
                            if (sqlDataReader.Read())
                            {
                                quickCode = new WeltaRia.QuickCode();
                                quickCode.Code = (string)sqlDataReader["QuickCode"];
                                quickCode.ID = new Guid(sqlDataReader["StandardID"].ToString());
                                quickCode.QuickCodeType = WeltaRia.QuickCodeTypes.Full2;
                                quickCode.StopAtLayout = false;
                                quickCode.WSID = Convert.ToInt32(sqlDataReader["WSID"]);
                                // Convert.ToSingle and Convert.ToInt32 throw InvalidCastException
                                // on a DBNull, so Height, Width and NumberWide must be filled for
                                // any matching row.
                                quickCode.Height = (float)Convert.ToSingle(sqlDataReader["Height"]);
                                quickCode.Width = (float)Convert.ToSingle(sqlDataReader["Width"]);
                                quickCode.NumberWide = Convert.ToInt32(sqlDataReader["NumberWide"]);
                            }
                        }
                    }
                }
                if ((quickCode == null) && (QuickCode != null))
                {
                    sql = "select id, code, stopatlayout, Windowsetid, numberwide from QuickCode where code = '" + TormeVex.SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                    using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        com.CommandType = CommandType.Text;
                        using (IDataReader sqlDataReader = com.ExecuteReader())
                        {
                            if (sqlDataReader.Read())
                            {
                                quickCode = new WeltaRia.QuickCode();
                                quickCode.Code = (string)sqlDataReader["Code"];
                                quickCode.ID = new Guid(sqlDataReader["ID"].ToString());
                                quickCode.QuickCodeType = WeltaRia.QuickCodeTypes.Standard;
                                // Of the four sources, only this one reads StopAtLayout from the
                                // row; the other three always set it to false.
                                quickCode.StopAtLayout = Convert.ToBoolean(sqlDataReader["StopAtLayout"]);
                                quickCode.WSID = Convert.ToInt32(sqlDataReader["WindowSetID"]);
                                quickCode.NumberWide = Convert.ToInt32(sqlDataReader["NumberWide"]);
                            }
                        }
                    }
                }
                // Only from schema version AddedFullyConfiguredQuickCodes on is this table
                // queried. On older schemas, a code found in none of the first three tables
                // returns null.
                if ((quickCode == null) && (QuickCode != null) && (this.m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.AddedFullyConfiguredQuickCodes))
                {
                    sql = "select id from FullyConfiguredQuickCodes where QuickCode = '" + TormeVex.SQLHelper.MakeSQLStatementSafeQuotesAllowed(QuickCode) + "'";
                    using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        com.CommandType = CommandType.Text;
                        using (IDataReader sqlDataReader = com.ExecuteReader())
                        {
                            if (sqlDataReader.Read())
                            {
                                quickCode = new WeltaRia.QuickCode();
                                // Code is taken from the argument rather than from the row, and
                                // WSID is never assigned, so it keeps QuickCode's default; the
                                // filter below does not look at WSID for this type.
                                quickCode.Code = QuickCode;
                                quickCode.ID = new Guid(sqlDataReader["ID"].ToString());
                                quickCode.QuickCodeType = WeltaRia.QuickCodeTypes.FullyConfigured;
                                quickCode.StopAtLayout = false;
                            }
                        }
                    }
                }
                if (quickCode != null)
                {
                    // BrandID is stamped from m_iCurrentBrandID whichever table matched.
                    quickCode.BrandID = m_iCurrentBrandID;
                }
                // A filtered match is discarded and null returned, with no fall-through to later
                // tables. For example, a code found in WindowsetStandards for a filtered window
                // set returns null even if QuickCode holds the same code for an unfiltered set.
                if ((quickCode != null) && ((quickCode.QuickCodeType != WeltaRia.QuickCodeTypes.FullyConfigured) && this.GetFilteredWindowSetIDs().Contains(quickCode.WSID)))
                {
                    quickCode = null;
                }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return quickCode;
            }
        }

        /// <summary>
        /// Builds the full quick code list from the same four tables as GetQuickCode and returns it
        /// as a QuickCodeList through the ZALDETIAArrayList3 return type. Entries that are not
        /// fully configured are left out when their WSID is in GetFilteredWindowSetIDs. A code
        /// stored in more than one table appears once per table, since nothing removes duplicates.
        /// The final sort with QuickCodeComparer sets the result order, so the per-query order by
        /// clauses only fix the order of insertion.
        /// </summary>
        public TormeVex.ZALDETIAArrayList3 GetAllQuickCodes()
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetAllQuickCodes");
                string sql;
                WeltaRia.QuickCode item;
                WeltaRia.QuickCodeList list = new WeltaRia.QuickCodeList();

                // Errors while reading WindowsetStandards are swallowed, and the rows added before
                // the failure stay in the list. The WindowsetStandards2 block that follows has no
                // such guard, so its errors reach the caller; the lock is still released by the
                // lock statement.
                try
                {
                    sql = "select standardid, quickcode, WSID from WindowsetStandards where quickcode is not null order by quickcode";
                    using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        com.CommandType = CommandType.Text;
                        using (IDataReader sqlDataReader = com.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                item = new WeltaRia.QuickCode();
                                item.BrandID = m_iCurrentBrandID;
                                item.Code = (string)sqlDataReader["QuickCode"];
                                item.ID = new Guid(sqlDataReader["StandardID"].ToString());
                                item.QuickCodeType = WeltaRia.QuickCodeTypes.Full;
                                item.StopAtLayout = false;
                                item.WSID = Convert.ToInt32(sqlDataReader["WSID"]);
                                // GetFilteredWindowSetIDs is called again for every row, here and
                                // in the QuickCode block below.
                                if (!this.GetFilteredWindowSetIDs().Contains(item.WSID))
                                {
                                    list.Add(item);
                                }
                            }
                        }
                    }
                }
                catch { }

                // The left join keeps standards that have no group. For those rows GroupName is
                // NULL, the check below skips it, and item.GroupName keeps its default.
                sql = "select standardid, quickcode, WSID, Height, Width, NumberWide, groupname from WindowsetStandards2 left join WindowSetStandardGroup on WindowSetStandardGroup.groupid = WindowsetStandards2.groupid where quickcode is not null order by quickcode";
                using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                {
                    com.CommandType = CommandType.Text;
                    using (IDataReader sqlDataReader = com.ExecuteReader())
                    {
                        while (sqlDataReader.Read())
                        {
                            item = new WeltaRia.QuickCode();
                            item.BrandID = m_iCurrentBrandID;
                            item.Code = (string)sqlDataReader["QuickCode"];
                            item.ID = new Guid(sqlDataReader["StandardID"].ToString());
                            item.QuickCodeType = WeltaRia.QuickCodeTypes.Full2;
                            item.StopAtLayout = false;
                            item.WSID = Convert.ToInt32(sqlDataReader["WSID"]);
                            item.Height = (float)Convert.ToSingle(sqlDataReader["Height"]);
                            item.Width = (float)Convert.ToSingle(sqlDataReader["Width"]);
                            item.NumberWide = Convert.ToInt32(sqlDataReader["NumberWide"]);
                            if (sqlDataReader["GroupName"] != DBNull.Value)
                            {
                                item.GroupName = (string)sqlDataReader["GroupName"];
                            }
                            if (!this.GetFilteredWindowSetIDs().Contains(item.WSID))
                            {
                                list.Add(item);
                            }
                        }
                    }
                }
                // Columns are added by schema version: Description from AddedQuickCodeDescription
                // on, and the four tree columns only when TreeTablesAddedToBoth is reached as
                // well. The read loop checks the same versions with the same nesting, so it never
                // asks the reader for a column this query left out.
                sql = "select id,code,stopatlayout,Windowsetid,numberwide";
                if (this.m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.AddedQuickCodeDescription)
                {
                    sql += ",Description";
                    if (this.m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.TreeTablesAddedToBoth)
                    {
                        sql += ",TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName";
                    }
                }
                sql += " from QuickCode order by code";
                // As with WindowsetStandards, any failure here is swallowed and the rows read so
                // far are kept.
                try
                {
                    using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        com.CommandType = CommandType.Text;
                        using (IDataReader sqlDataReader = com.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                item = new WeltaRia.QuickCode();
                                item.BrandID = m_iCurrentBrandID;
                                item.Code = (string)sqlDataReader["Code"];
                                item.ID = new Guid(sqlDataReader["ID"].ToString());
                                item.QuickCodeType = WeltaRia.QuickCodeTypes.Standard;
                                item.StopAtLayout = Convert.ToBoolean(sqlDataReader["StopAtLayout"]);
                                item.WSID = Convert.ToInt32(sqlDataReader["WindowSetID"]);
                                item.NumberWide = Convert.ToInt32(sqlDataReader["NumberWide"]);
                                if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.AddedQuickCodeDescription)
                                {
                                    if (sqlDataReader["Description"] != DBNull.Value)
                                    {
                                        item.Description = sqlDataReader["Description"].ToString();
                                    }
                                    if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.TreeTablesAddedToBoth)
                                    {
                                        if (sqlDataReader["TreeID"] != DBNull.Value)
                                        {
                                            // NULL tree columns leave the item's own defaults in
                                            // place rather than writing zero or an empty string.
                                            item.TreeID = Convert.ToInt32(sqlDataReader["TreeID"]);
                                        }
                                        if (sqlDataReader["TreeOrder"] != DBNull.Value)
                                        {
                                            item.TreeOrder = Convert.ToInt32(sqlDataReader["TreeOrder"]);
                                        }
                                        if (sqlDataReader["ProductTreeImageLocation"] != DBNull.Value)
                                        {
                                            item.ProductTreeImageRelativePath = sqlDataReader["ProductTreeImageLocation"].ToString();
                                        }
                                        if (sqlDataReader["ProductTreeDisplayName"] != DBNull.Value)
                                        {
                                            item.ProductTreeDisplayName = sqlDataReader["ProductTreeDisplayName"].ToString();
                                        }
                                    }
                                }
                                if (!this.GetFilteredWindowSetIDs().Contains(item.WSID))
                                {
                                    list.Add(item);
                                }
                            }
                        }
                    }
                }
                catch { }

                // The query always selects Description, and this block is gated on
                // AddedQuickCodeDescription rather than on the AddedFullyConfiguredQuickCodes
                // check that GetQuickCode uses. Only rows with QuickCodeType 1 are taken, so
                // GetQuickCode can return a fully configured code that this list never contains.
                if (this.m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.AddedQuickCodeDescription)
                {
                    sql = "select Id,QuickCode,Description";
                    if (this.m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.TreeTablesAddedToBoth)
                    {
                        sql += ",TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName";
                    }
                    sql += " from FullyConfiguredQuickCodes where QuickCodeType = 1";
                    using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        com.CommandType = CommandType.Text;
                        using (IDataReader sqlDataReader = com.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                item = new WeltaRia.QuickCode();
                                item.BrandID = m_iCurrentBrandID;
                                // ToString is used here instead of a cast, so a NULL QuickCode
                                // becomes an empty string instead of throwing.
                                item.Code = sqlDataReader["QuickCode"].ToString();
                                item.ID = new Guid(sqlDataReader["ID"].ToString());
                                item.QuickCodeType = WeltaRia.QuickCodeTypes.FullyConfigured;
                                item.StopAtLayout = false;
                                if (sqlDataReader["Description"] != DBNull.Value)
                                {
                                    item.Description = sqlDataReader["Description"].ToString();
                                }
                                if (m_eCurrentSchemaVersion >= WeltaRia.DBSchemaVersions.TreeTablesAddedToBoth)
                                {
                                    if (sqlDataReader["TreeID"] != DBNull.Value)
                                    {
                                        item.TreeID = Convert.ToInt32(sqlDataReader["TreeID"]);
                                    }
                                    if (sqlDataReader["TreeOrder"] != DBNull.Value)
                                    {
                                        item.TreeOrder = Convert.ToInt32(sqlDataReader["TreeOrder"]);
                                    }
                                    if (sqlDataReader["ProductTreeImageLocation"] != DBNull.Value)
                                    {
                                        item.ProductTreeImageRelativePath = sqlDataReader["ProductTreeImageLocation"].ToString();
                                    }
                                    if (sqlDataReader["ProductTreeDisplayName"] != DBNull.Value)
                                    {
                                        item.ProductTreeDisplayName = sqlDataReader["ProductTreeDisplayName"].ToString();
                                    }
                                }
                                // Added with no GetFilteredWindowSetIDs check, and with WSID left
                                // at its default.
                                list.Add(item);
                            }
                        }
                    }
                }
                // TrimToSize drops spare capacity before the sort. ArrayList.Sort is not stable,
                // so codes that the comparer ranks equal can end up in any order.
                list.TrimToSize();
                list.Sort(new WeltaRia.QuickCodeComparer());
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Calls GetWindowSetVMull(WSID) NumberHigh × (NumberWide − 1) times and collects the
        /// non-null results into a MullList whose capacity is NumberWide × NumberHigh. For example,
        /// 3 wide and 2 high gives 2 × 2 = 4 calls into a list with capacity 6. Any null result is
        /// skipped, so the list can hold fewer than the number of calls.
        /// </summary>
        public object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetWindowSetVMulls");
                int num = NumberHigh * (NumberWide - 1);
                // With NumberWide 0, the product is negative, for example 2 × (0 − 1) = −2. It is
                // clamped to 0, so no calls are made and the list stays empty; NumberWide 1 also
                // gives 0 calls.
                if (num < 0)
                {
                    num = 0;
                }
                WeltaRia.MullList list = new WeltaRia.MullList(NumberWide * NumberHigh);
                for (int i = 0; i < num; i++)
                {
                    // Every iteration passes the same WSID, so the list holds the results of
                    // repeated identical lookups.
                    WeltaRia.Mull item = (WeltaRia.Mull)this.GetWindowSetVMull(WSID);
                    if (item != null)
                    {
                        list.Add(item);
                    }
                }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Returns null when the schema predates AddedQuestionExtraFieldTables. Otherwise the
        /// result comes from RunCachedLookup under the QuestionExtraFields cache type, keyed by the
        /// GUID text, the separator \0||\0 and the question type's name. The lambda passes the GUID
        /// as the second argument and null for the integer ID.
        /// </summary>
        public KeyValuePair<string, string>[] GetQuestionExtraFields(Guid questionID, WeltaRia.QuestionExtraFieldType questionType)
        {
            // Unlike most readers here, this method and its integer overload take no lock.
            KeyValuePair<string, string>[] result = null;
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.AddedQuestionExtraFieldTables)
            {
                result = Data.DataAccessStatic.RunCachedLookup(
                    this.m_oCache,
                    this.m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.QuestionExtraFields,
                    string.Join("\0||\0", questionID, questionType),
                    () => Data.DataAccessStatic.GetQuestionExtraFields(null, questionID, questionType, this.m_ProviderType, this.pplusConn));
            }

            return result;
        }

        /// <summary>
        /// Integer overload of the lookup above. Its cache key starts with the decimal ID, which
        /// can never match the hyphenated 36-character GUID text, so the two overloads share one
        /// cache type without their keys colliding. The lambda puts the ID first and null in the
        /// GUID slot.
        /// </summary>
        public KeyValuePair<string, string>[] GetQuestionExtraFields(int questionIntID, WeltaRia.QuestionExtraFieldType questionType)
        {
            KeyValuePair<string, string>[] result = null;
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.AddedQuestionExtraFieldTables)
            {
                result = Data.DataAccessStatic.RunCachedLookup(
                    this.m_oCache,
                    this.m_oCacheSettings,
                    DataAccessCacheTimeToLiveSettings.CacheTypes.QuestionExtraFields,
                    string.Join("\0||\0", questionIntID, questionType),
                    () => Data.DataAccessStatic.GetQuestionExtraFields(questionIntID, null, questionType, this.m_ProviderType, this.pplusConn));
            }

            return result;
        }

        public List<string> GetExtraFieldValues(string FieldName)
        {
            return new List<string>();
        }

        /// <summary>
        /// Only this path property takes m_oLocker; the other path properties below read and write
        /// their fields without locking.
        /// </summary>
        public string WorkingPath
        {
            get
            {
                lock (this.m_oLocker)
                {
                    return this.sBasePath;
                }
            }
            set
            {
                lock (this.m_oLocker)
                {
                    this.sBasePath = value;
                }
            }
        }

        public string AppPath
        {
            get
            {
                return this.m_sAppPath;
            }
            set
            {
                this.m_sAppPath = value;
            }
        }

        public string AppMDBPath
        {
            get
            {
                return this.m_sAppMDBPath;
            }
            set
            {
                this.m_sAppMDBPath = value;
            }
        }

        public string ConfiguratorPath
        {
            get
            {
                return this.m_sConfiguratorPath;
            }
            set
            {
                this.m_sConfiguratorPath = value;
            }
        }

        public string AppImagesPath
        {
            get
            {
                return this.m_sAppImagesPath;
            }
            set
            {
                this.m_sAppImagesPath = value;
            }
        }

        public string ConfiguratorImagesPath
        {
            get
            {
                return this.m_sConfiguratorImagesPath;
            }
            set
            {
                this.m_sConfiguratorImagesPath = value;
            }
        }

        public string PKPath
        {
            get
            {
                return this.m_sPKPath;
            }
            set
            {
                this.m_sPKPath = value;
            }
        }

        public string PKMDBPath
        {
            get
            {
                return this.m_sPKMDBPath;
            }
            set
            {
                this.m_sPKMDBPath = value;
            }
        }

        public string ConnectionString
        {
            get
            {
                return this.m_sPPConnectionString;
            }
        }

        public ZALDETIA.User.clsUser UserObject
        {
            get
            {
                return this.oUser;
            }
        }

        /// <summary>
        /// Loads every row of nonconfigureditems into a new DataSet through a provider-specific
        /// adapter from DBFactory, and writes no debug trace. DbDataAdapter.Fill opens the
        /// connection if it is closed, closes it again afterwards, and names the table it creates
        /// "Table".
        /// </summary>
        public DataSet GetAllNonConfiguredItems()
        {
            lock (this.m_oLocker)
            {
                DataSet dataSet;
                var sql = "select nonconfigid, name, price, icon from nonconfigureditems";
                using (var com = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                {
                    com.CommandType = CommandType.Text;
                    using (DbDataAdapter adapter = ZALDETIA.LocalDataAccess.DBFactory.GetDataAdapter(m_ProviderType, com))
                    {
                        dataSet = new DataSet();
                        adapter.Fill(dataSet);
                    }
                }
                return dataSet;
            }
        }

        /// <summary>
        /// Takes the lock, like the other readers on this connection. Returns an empty string when
        /// no row matches or the name is NULL. If several rows matched, the last non-null name read
        /// would win.
        /// </summary>
        public string GetWindowsetStandardGroupName(Guid GroupID)
        {
            lock (this.m_oLocker)
            {
            string str = "";
            // The GUID is quoted in its default hyphenated text form, whereas
            // GetWindowSetStandardGroup builds the literal with DBFactory.GetGuidSyntax for the
            // provider.
            using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, "select groupname from WindowSetStandardGroup where GroupID = '" + GroupID.ToString() + "'", pplusConn))
            {
                using (DbDataReader dataReader = cmd.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        if (!dataReader.IsDBNull(0))
                        {
                            str = dataReader.GetString(0);
                        }
                    }
                }
            }
            return str;
            }
        }

        /// <summary>
        /// Returns the GroupID GUIDs of the standard groups attached to a window set, boxed in an
        /// ArrayList and in database order. Any exception is swallowed and the list built so far is
        /// returned, so an empty list can mean either no groups or a failed read.
        /// </summary>
        public ArrayList GetWindowSetStandardGroups(int WindowSetID)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetWindowSetStandardGroups");
                ArrayList list = new ArrayList();
                try
                {
                    var sql = "select GroupID from WindowSetStandardGroup where WindowSetID = " + WindowSetID.ToString();
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                // GetGuid needs the column to be of the provider's GUID type; any
                                // other type throws here and is absorbed by the catch below.
                                list.Add(sqlDataReader.GetGuid(0));
                            }
                        }
                    }
                }
                catch { }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Works the same way as GetWindowSetStandardGroups, but reads WindowStandardGroups by
        /// window ID and swallows errors in the same way.
        /// </summary>
        public ArrayList GetStandardGroups(int WindowID)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetStandardGroups");
                ArrayList list = new ArrayList();
                try
                {
                    var sql = "select GroupID from WindowStandardGroups where WindowID = " + WindowID.ToString();
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                list.Add(sqlDataReader.GetGuid(0));
                            }
                        }
                    }
                }
                catch { }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Returns a StandardGroupQuestions with GroupID set and only Dimensions filled, from
        /// WindowSetStandardGroupToDimension; the other collections stay as the constructor left
        /// them. The return type is object, so callers must cast. A failed query leaves Dimensions
        /// partial or empty instead of throwing.
        /// </summary>
        public object GetWindowSetStandardGroup(Guid GroupID)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetWindowSetStandardGroup");
                WeltaRia.StandardGroupQuestions list = new WeltaRia.StandardGroupQuestions();
                list.GroupID = GroupID;
                try
                {
                    // The literal comes from DBFactory.GetGuidSyntax for m_ProviderType and is
                    // inserted without added quotes, unlike the quoted ToString form in
                    // GetStandardGroup.
                    var sql = "select DimensionID from WindowSetStandardGroupToDimension where groupid = " + ZALDETIA.LocalDataAccess.DBFactory.GetGuidSyntax(m_ProviderType, GroupID);
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                list.Dimensions.Add(sqlDataReader.GetGuid(0));
                            }
                        }
                    }
                }
                catch { }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }

        /// <summary>
        /// Fills Questions, Dimensions, WrapQuestions, GrilleAppQuestions grouped by GAI, and
        /// GrillePatternQuestions grouped by GPI, each from its own link table and in that order.
        /// All five queries run inside one try, so an exception in any of them skips the ones after
        /// it. The object is then returned holding only the collections already read.
        /// </summary>
        public object GetStandardGroup(Guid GroupID)
        {
            lock (this.m_oLocker)
            {
                WeltaRia.Data.DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, "LDA - ", "GetStandardGroup");
                WeltaRia.StandardGroupQuestions list = new WeltaRia.StandardGroupQuestions();
                list.GroupID = GroupID;
                try
                {
                    var sql = "select questionid from WindowStandardGroupToQuestion where groupid = '" + GroupID.ToString() + "'";
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                list.Questions.Add(sqlDataReader.GetGuid(0));
                            }
                        }
                    }
                    // Dimensions and wrap questions follow the same pattern as the questions
                    // query, each filling its own collection from its own link table.
                    sql = "select DimensionID from WindowStandardGroupToDimension where groupid = '" + GroupID.ToString() + "'";
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                list.Dimensions.Add(sqlDataReader.GetGuid(0));
                            }
                        }
                    }
                    sql = "select QuestionID from WindowStandardGroupToWrapQuestion where groupid = '" + GroupID.ToString() + "'";
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                list.WrapQuestions.Add(sqlDataReader.GetGuid(0));
                            }
                        }
                    }
                    // item and integer track the current group. integer starts at -1 to mean no
                    // group yet, and a new StandardGrilleQuestion is started whenever GAI differs
                    // from it.
                    WeltaRia.StandardGrilleQuestion item = null;
                    int integer = -1;
                    // Ordering by GAI keeps the rows of one group together, which the change check
                    // below relies on. For example, rows with GAI 1, 1, 2 give two entries: ID 1
                    // with two questions and ID 2 with one. Without the order by, a group split
                    // across the result would be added more than once.
                    sql = "select QuestionID, GAI from WindowStandardGroupToGAQuestion where groupid = '" + GroupID.ToString() + "' order by GAI";
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                if (integer != Convert.ToInt32(sqlDataReader["GAI"]))
                                {
                                    item = new WeltaRia.StandardGrilleQuestion();
                                    item.ID = Convert.ToInt32(sqlDataReader["GAI"]);
                                    list.GrilleAppQuestions.Add(item);
                                    integer = item.ID;
                                }
                                // QuestionID is parsed from its text form here, unlike the GetGuid
                                // calls in the first three queries.
                                item.Questions.Add(new Guid(sqlDataReader["QuestionID"].ToString()));
                            }
                        }
                    }
                    sql = "select QuestionID, GPI from WindowStandardGroupToGPQuestion where groupid = '" + GroupID.ToString() + "' order by GPI";
                    using (var cmd = ZALDETIA.LocalDataAccess.DBFactory.GetCommand(m_ProviderType, sql, pplusConn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (DbDataReader sqlDataReader = cmd.ExecuteReader())
                        {
                            // Both trackers are reset before the GPI rows. Otherwise, if the first
                            // GPI equalled the last GAI, its questions would be appended to the
                            // last GrilleAppQuestions entry instead of starting a
                            // GrillePatternQuestions entry.
                            item = null;
                            integer = -1;
                            while (sqlDataReader.Read())
                            {
                                if (integer != Convert.ToInt32(sqlDataReader["GPI"]))
                                {
                                    item = new WeltaRia.StandardGrilleQuestion();
                                    item.ID = Convert.ToInt32(sqlDataReader["GPI"]);
                                    list.GrillePatternQuestions.Add(item);
                                    integer = item.ID;
                                }
                                item.Questions.Add(new Guid(sqlDataReader["QuestionID"].ToString()));
                            }
                        }
                    }
                }
                catch { }
                WeltaRia.Data.DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                return list;
            }
        }
    }
}
