/*
 * Reads NFRC rating values and NFRC question-and-answer groups for a window, and serves several
 * other settings and lookups from the product database held in pplusConn. NFRC values come from
 * one SQL query whose dialect follows m_ProviderType and whose columns follow
 * m_eCurrentSchemaVersion; the first, most specific row for each group wins. NFRC groups are read
 * either from the database or from a RaptorDB store on disk. A named mutex, made by
 * CreateGlobalMutex, guards each read and write of that store, and groups the store lacks are
 * fetched from the database and written back. Other members cache cloned dimension and wrapping
 * groups, parse item master extracts, and pass branch, deferred-conversion and entry door calls on
 * to BrabeRenLocalDataAccess or DataAccessStatic.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using WeltaRia;
using System.Data;
using TormeVex.ProductGroups;
using System.Text;
using System.Collections;
using System.Data.OleDb;
using System.Linq;
using System.Data.Common;
using ZALDETIA.LocalDataAccess;
using WeltaRia.Data.Cache;
using RaptorDB;
using System.IO;
using System.Threading;
using TormeVex.TerminalServer;
using SharedDatabases = TormeVex.SharedDatabasesForTerminalServices;

namespace WeltaRia.Data
{
    #region LocalDataAccess

    public partial class LocalDataAccess : IAppDataAccess
    {
        /// <summary>
        /// Gets NFRC group and original NFRC values for specified NFRCWindow object
        /// from the database.
        /// </summary>
        /// <param name="SourceWindow">NFRCWindow object to get NFRC info from database.</param>
        /// <returns>NFRC values list</returns>
        private NFRCValueList GetNFRCValuesFromDatabase(NFRCWindow SourceWindow)
        {
            // Keyed by GroupID; only the first row read for each group is kept, so the ORDER BY
            // below decides which row supplies a group's values.
            NFRCValueList oReturnValueList = new NFRCValueList();

            #region Statement

            // The template has three slots: {0} and {1} add select columns and {2} adds a sort
            // key. Each branch of the schema check below fills all three, with empty strings where
            // a column is absent.
            string sSQL = null;
            // SqlCe and the other provider differ only in how the ORDER BY counts non-null keys:
            // CASE WHEN for SqlCe, IIf for the other.
            if (m_ProviderType == DataProviderType.SqlCe)
            {
                // Each key column matches either the window's value or NULL, so NULL acts as a
                // wildcard. Rows are sorted by how many keys are set, most first. A row with
                // SeriesID and ShapeID set scores 2 and comes before an all-NULL row that scores
                // 0. Ties are broken by {2} and then by the key values in descending order.
                sSQL = @"SELECT [GroupID]
                                  ,[UFactor]
                                  ,[CR]
                                  ,[SHGC]
                                  ,[VT]
                                  ,[AL]
                                  {0}
                                  {1} " +
                                @"FROM [NFRCValues]

                            WHERE ([SeriesID]               = @SID   OR [SeriesID]               IS NULL) AND
                                  ([ProductTypeID]          = @PTID  OR [ProductTypeID]          IS NULL) AND
                                  ([ShapeID]                = @SHID  OR [ShapeID]                IS NULL) AND
                                  ([BaseProductTypeID]      = @BPTID OR [BaseProductTypeID]      IS NULL) AND
                                  ([ProductConfigurationID] = @PCID  OR [ProductConfigurationID] IS NULL)
       
                            ORDER BY ((CASE WHEN [SeriesID]               IS NOT NULL THEN 1 ELSE 0 END) +
                                      (CASE WHEN [ProductTypeID]          IS NOT NULL THEN 1 ELSE 0 END) +
                                      (CASE WHEN [ShapeID]				  IS NOT NULL THEN 1 ELSE 0 END) + 
                                      (CASE WHEN [BaseProductTypeID]	  IS NOT NULL THEN 1 ELSE 0 END) + 
                                      (CASE WHEN [ProductConfigurationID] IS NOT NULL THEN 1 ELSE 0 END)) DESC
                                    {2}
                                    ,[SeriesID] DESC
                                    ,[ProductTypeID] DESC
                                    ,[ShapeID] DESC
                                    ,[BaseProductTypeID] DESC
                                    ,[ProductConfigurationID] DESC";
            }
            else
            {
                // The same query as the SqlCe branch, with IIf in place of CASE WHEN for the
                // specificity count.
                sSQL = @"SELECT [GroupID]
                                      ,[UFactor]
                                      ,[CR]
                                      ,[SHGC]
                                      ,[VT]
                                      ,[AL]
                                      {0}
                                      {1} " +
                                    @"FROM [NFRCValues]

                                WHERE ([SeriesID]               = @SID   OR [SeriesID]               IS NULL) AND
                                      ([ProductTypeID]          = @PTID  OR [ProductTypeID]          IS NULL) AND
                                      ([ShapeID]                = @SHID  OR [ShapeID]                IS NULL) AND
                                      ([BaseProductTypeID]      = @BPTID OR [BaseProductTypeID]      IS NULL) AND
                                      ([ProductConfigurationID] = @PCID  OR [ProductConfigurationID] IS NULL)
           
                                ORDER BY (IIf([SeriesID]               IS NOT NULL, 1, 0) +
                                          IIf([ProductTypeID]          IS NOT NULL, 1, 0) +
                                          IIf([ShapeID]                IS NOT NULL, 1, 0) +
                                          IIf([BaseProductTypeID]      IS NOT NULL, 1, 0) +
                                          IIf([ProductConfigurationID] IS NOT NULL, 1, 0)) DESC
                                        {2}
                                        ,[SeriesID] DESC
                                        ,[ProductTypeID] DESC
                                        ,[ShapeID] DESC
                                        ,[BaseProductTypeID] DESC
                                        ,[ProductConfigurationID] DESC";
            }

            // From this schema version the select gains ExtraFields, CPD and a QACount subquery,
            // making QACount the ninth column. ",9 DESC" therefore sorts rows of equal specificity
            // by how many Q&A rows their group has, most first.
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.NFRCChangesFileVersion2_69)
            {
                //Add in extra NFRC fields ordering if they are there
                string sQACount = ",(SELECT count(*) FROM [NFRCGroupsToQandA] WHERE [NFRCValues].GroupID = " +
                        "[NFRCGroupsToQandA].GroupID) AS [QACount]";

                // Validation field (CPD) was introduced.
                sSQL = String.Format(sSQL,
                    ",[ExtraFields]",
                    ",[CPD]" + sQACount,
                    ",9 DESC");
            }
            else if (m_eCurrentSchemaVersion >= DBSchemaVersions.ExtraFields_53)
            {
                // Only ExtraFields exists here, so the QACount sort key is left out and ties fall
                // straight to the key columns.
                sSQL = String.Format(sSQL, ",[ExtraFields]", string.Empty, string.Empty);
            }
            else
                sSQL = String.Format(sSQL, string.Empty, string.Empty, string.Empty);

            #endregion

            // The five window keys are sent as parameters. Their names must match the @SID, @PTID,
            // @SHID, @BPTID and @PCID placeholders in the query text.
            using (IDbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
            {
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@SID", SourceWindow.SeriesID));
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PTID", SourceWindow.ProductTypeID));
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@SHID", SourceWindow.ShapeID));
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@BPTID", SourceWindow.BaseProductTypeID));
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@PCID", SourceWindow.ProductConfigurationID));
                using (IDataReader oReader = oCommand.ExecuteReader())
                {
                    // Rows arrive most specific first. A later row for a GroupID already in the
                    // list is skipped, so it cannot replace the better match.
                    while (oReader.Read())
                    {
                        int iGroupID = Convert.ToInt32(oReader["GroupID"]);
                        if (!oReturnValueList.ContainsKey(iGroupID))
                        {
                            string sExtraFields = string.Empty;
                            string sCPD = string.Empty;
                            // -1 marks a rating whose column is NULL, so callers can tell "no
                            // value" from a real zero.
                            float uFactor = -1;
                            float cR = -1;
                            float shgc = -1;
                            float vt = -1;
                            float aL = -1;

                            if (!Convert.IsDBNull(oReader["UFactor"]))
                                uFactor = Convert.ToSingle(oReader["UFactor"]);
                            if (!Convert.IsDBNull(oReader["CR"]))
                                cR = Convert.ToSingle(oReader["CR"]);
                            if (!Convert.IsDBNull(oReader["SHGC"]))
                                shgc = Convert.ToSingle(oReader["SHGC"]);
                            if (!Convert.IsDBNull(oReader["VT"]))
                                vt = Convert.ToSingle(oReader["VT"]);
                            if (!Convert.IsDBNull(oReader["AL"]))
                                aL = Convert.ToSingle(oReader["AL"]);

                            // ExtraFields and CPD are read only when the schema version says the
                            // columns were selected. Reading them by name on an older schema would
                            // fail, because the query did not include them.
                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.ExtraFields_53 &&
                                !Convert.IsDBNull(oReader["ExtraFields"]))
                                sExtraFields = oReader["ExtraFields"].ToString();

                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.NFRCChangesFileVersion2_69 &&
                                !Convert.IsDBNull(oReader["CPD"]))
                                sCPD = oReader["CPD"].ToString();

                            // The key and NFRCValue2's own GroupID are the same value, taken from
                            // the row.
                            oReturnValueList.Add(iGroupID,
                                NFRCValue2.Create(iGroupID, uFactor, cR, shgc, vt, aL, sExtraFields, sCPD));
                        }
                    }
                }
            }

            return oReturnValueList;
        }



        /// <summary>
        /// Check if we need to use NFRC NoSQL database
        /// </summary>
        /// <returns></returns>
        private bool UseNfrcDiskCache()
        {
            // The decision is worked out once and kept in the nullable field, so the config and
            // session checks run only on the first call.
            if (!this.m_bUseNfrcDiskCache.HasValue)
            {
                bool bUseNfrcDiskCache = false;

                // NFRC disk cache is enabled only when there is a configuration present
                if (m_oAppConfig.CacheNFRCDataToFileSystem)
                {
                    // In a terminal session the cache is used only when the NFRCGroups flag is set
                    // among the databases shared for terminal services. Outside a terminal session
                    // the config setting alone turns it on.
                    if (TerminalServer.IsTerminalSession())
                    {
                        if ((m_oAppConfig.SharedDatabasesForTerminalServices & SharedDatabases.NFRCGroups) == SharedDatabases.NFRCGroups)
                            bUseNfrcDiskCache = true;
                        else
                            bUseNfrcDiskCache = false;
                    }
                    else
                        bUseNfrcDiskCache = true;
                }

                this.m_bUseNfrcDiskCache = bUseNfrcDiskCache;
            }

            return this.m_bUseNfrcDiskCache.Value;
        }



        // According to MSDN "mutexes can be shared across processes"
        // And "These means are available only on Windows 2000 and Windows 98 Second Edition, and later versions."
        // So, we can use mutex on WIN XP
        // http://msdn.microsoft.com/en-us/library/system.threading.mutex(v=vs.71).aspx
        private Mutex CreateGlobalMutex(string name)
        {
            // A null or empty name gives no mutex, and callers then skip the disk cache.
            if (string.IsNullOrEmpty(name))
                return null;



            // Returns null when the disk cache must not be used. The caller owns any returned
            // mutex: it disposes it and must call WaitOne before use, because the mutex is never
            // created as owned.
            Mutex mutex = null;
            
            // Do we have a mutex present
            bool createdNew = false;
            bool existsButNoRights = false;
            bool existsButNoModifyRights = false;

            // First try to open an existing mutex with full control. On success none of the
            // branches below run and that handle is returned.
            try
            {
                mutex = Mutex.OpenExisting(name, System.Security.AccessControl.MutexRights.FullControl);
            }
            catch (WaitHandleCannotBeOpenedException)
            {
                // The mutex could not be opened by name, so the branch below creates it.
                existsButNoRights = true;
            }
            catch (UnauthorizedAccessException)
            {
                // The mutex exists but this user may not open it with full control, so the branch
                // below tries to rewrite its access rules.
                existsButNoModifyRights = true;
            }



            if (existsButNoRights)
            {
                // Global mutex could not be opened, so create it

                // Settings up Everyone security rule + getting true mutexExists and createdNew flags
                var workdmSid = new System.Security.Principal.SecurityIdentifier(
                    System.Security.Principal.WellKnownSidType.WorldSid, null);

                // The new mutex grants full control to Everyone (the World SID), so other users'
                // sessions can open it later with FullControl.
                var workdmMutexPS = new System.Security.AccessControl.MutexSecurity();
                workdmMutexPS.AddAccessRule(new System.Security.AccessControl.MutexAccessRule(
                    workdmSid, 
                    System.Security.AccessControl.MutexRights.FullControl,
                    System.Security.AccessControl.AccessControlType.Allow));

                // If createdNew is false, another process created the mutex between the failed
                // open and this call, and the method returns null instead of using it.
                mutex = new Mutex(false, name, out createdNew, workdmMutexPS);

                // No NFRC disk cache
                if (!createdNew)
                {
                    // If mutex object was already created
                    // We won't create another one
                    // -> NO NFRC disk cache today
                    return null;
                }
            }
            else if (existsButNoModifyRights)
            {
                // Insufficient rights for the current user to modify global mutex
                // So deleting Deny all rule for Current user

                try
                {
                    // Opens only with the rights needed to read and change the ACL. Without
                    // ChangePermissions, SetAccessControl below would throw.
                    mutex = Mutex.OpenExisting(name,
                        System.Security.AccessControl.MutexRights.ReadPermissions |
                        System.Security.AccessControl.MutexRights.ChangePermissions);

                    var mutexAC = mutex.GetAccessControl();
                    var currentUserMutexAR = new System.Security.AccessControl.MutexAccessRule(
                        System.Environment.UserDomainName + "\\" + System.Environment.UserName,
                        System.Security.AccessControl.MutexRights.Modify | System.Security.AccessControl.MutexRights.Synchronize,
                        System.Security.AccessControl.AccessControlType.Deny);

                    mutexAC.RemoveAccessRule(currentUserMutexAR);

                    // Adding Everyone security rule
                    var workdmSid = new System.Security.Principal.SecurityIdentifier(
                        System.Security.Principal.WellKnownSidType.WorldSid, null);

                    mutexAC.AddAccessRule(new System.Security.AccessControl.MutexAccessRule(
                        workdmSid,
                        System.Security.AccessControl.MutexRights.FullControl,
                        System.Security.AccessControl.AccessControlType.Allow));

                    mutex.SetAccessControl(mutexAC);

                    // Renew connection to mutex; the restricted handle is closed once the new one
                    // holds the mutex open.
                    var restrictedMutex = mutex;
                    // Reopens with the default rights now that the ACL allows them. The first
                    // handle could only read and change permissions, not wait on the mutex.
                    mutex = Mutex.OpenExisting(name);
                    restrictedMutex.Close();
                }
                catch (System.UnauthorizedAccessException)
                {
                    // No configuration rights for current user
                    // -> Disable NFRC disk cache for current user
                    return null;
                }
            }



            // Either the handle from the first open, a newly created one, or one reopened after
            // the ACL change.
            return mutex;
        }

        /// <summary>
        /// Build list of NFRC groups.
        /// </summary>
        /// <param name="GroupIDList">List of IDs of groups to build.</param>
        /// <returns></returns>
        private List<NFRCGroup2> BuildNFRCGroupList(int[] GroupIDList)
        {
            List<NFRCGroup2> oReturnGroupList = null;
            // A null result means no group data: either the schema is older than NFRC groups or no
            // ID list was given. A null ID list never reaches the lookups.
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.NFRCGroups_31 && GroupIDList != null)
            {
                // The disk-cache path still reaches the database for any IDs the cache cannot
                // supply.
                if (UseNfrcDiskCache())
                {
                    oReturnGroupList = GetNFRCGroupsFromNoSql(GroupIDList);
                }
                else
                {
                    oReturnGroupList = GetNFRCGroupsFromDatabase(GroupIDList);
                }
            }

            return oReturnGroupList;
        }



        /// <summary>
        /// Retrieves NFRC groups and migrate them to NoSQL cache (one group by another).
        /// </summary>
        /// <param name="GroupIDList">NFRC groups IDs.</param>
        /// <returns>NFRC groups list for given IDs.</returns>
        private List<NFRCGroup2> GetNFRCGroupsFromNoSql(int[] GroupIDList)
        {
            byte[] value;

            // The store sits under NFRC\Groups beneath PKMDBPath, so every process sharing that
            // PKM DB folder reads and writes the same files. That shared use is why a global mutex
            // guards it.
            string nfrcGroupsLocation = Path.Combine(this.PKMDBPath, @"NFRC\Groups");


            List<NFRCGroup2> oReturnGroupList = new List<NFRCGroup2>(GroupIDList.Length);
            // Starts with every requested ID; IDs are removed as they are found in the store.
            // Duplicate IDs in the input collapse here, but the cache loop below still adds one
            // result for each occurrence it finds.
            HashSet<int> nfrcMissedGroups = new HashSet<int>(GroupIDList); // Missed/unprocessed NFRC groups IDs


            // Global mutex enables NFRCGroups NoSQL DB access for all inteprises using shared PKM DB
            using (Mutex oGlobalMutex = CreateGlobalMutex(NFRC_GROUPS_MUTEX))
            {
                // If no mutex is available or the wait times out, the store is not read at all.
                // All IDs stay missed and are fetched from the database.
                if (oGlobalMutex != null
                    && oGlobalMutex.WaitOne(NFRC_MUTEX_TIMEOUT))
                {
                    // The finally releases the mutex even if opening the store throws. Without it,
                    // other processes would wait the full timeout on a mutex that is never
                    // released.
                    try
                    {
                        using (RaptorDB<int> oNFRCGroupDB = RaptorDB<int>.Open(nfrcGroupsLocation, false))
                        {
                            foreach (int groupId in GroupIDList)
                            {
                                try
                                {
                                    // A read failure for one key is logged and skipped. That ID
                                    // stays in the missed set and is fetched from the database
                                    // instead.
                                    if (oNFRCGroupDB.Get(groupId, out value))
                                    {
                                        // this key is here, so get it quickly
                                        oReturnGroupList.Add(new NFRCGroup2
                                        {
                                            GroupID = groupId,
                                            QandAs = NFRCQAList.LoadSerialization(value)
                                        });



                                        // Processed successfuly
                                        nfrcMissedGroups.Remove(groupId);
                                    }
                                    // the GroupID key is not here
                                    // missed group will be process separately from DB
                                }
                                catch (Exception exc)
                                {
                                    // Access to some of the NFRC groups provoked an error
                                    try
                                    {
                                        // Log the error to some location
                                        using (StreamWriter sw = new StreamWriter("NFRC_GROUPS_LOG.txt", true))
                                        {
                                            // The log file path is relative, so it resolves
                                            // against the process's current directory.
                                            sw.WriteLine("[{0}] Error retrieving key: {1}", DateTime.Now, groupId);
                                            sw.WriteLine(exc.ToString());
                                        }
                                    }
                                    catch { } // don't throw the error, so when log fails we still can get NFRCGroups from DB
                                }
                            }
                        }
                    }
                    finally
                    {
                        // Unlock global NFRC groups mutex
                        oGlobalMutex.ReleaseMutex();
                    }
                }
            }



            // Getting missed NFRC Groups from DB
            if (nfrcMissedGroups.Count > 0)
            {
                // Only groups with at least one row in NFRCGroupsToQandA come back, so a missed ID
                // absent there is also absent from the result. Example: request {5,7,9} with 5 and
                // 9 cached gives [5,9] from the store and then [7] from the database.
                oReturnGroupList.AddRange(GetNFRCGroupsFromDatabase(nfrcMissedGroups));

                // Global mutex enables NFRCGroups NoSQL DB access for all inteprises using shared PKM DB
                using (Mutex oGlobalMutex = CreateGlobalMutex(NFRC_GROUPS_MUTEX))
                {
                    // A second, separate lock guards the write-back, so the mutex is not held
                    // during the database query above.
                    if (oGlobalMutex != null
                        && oGlobalMutex.WaitOne(NFRC_MUTEX_TIMEOUT))
                    {
                        try
                        {
                        // this will create the file if it doesn't exist
                            using (RaptorDB<int> oNFRCGroupDB = RaptorDB<int>.Open(nfrcGroupsLocation, false, false))
                            {
                                // Every group in the result is written, including those just read
                                // from the store. In the example above, 5, 9 and 7 are all set
                                // again.
                                foreach (NFRCGroup2 oGroup in oReturnGroupList)
                                {
                                    try
                                    {
                                        // The value stored is the binary serialization of the
                                        // group's Q&A list, the same form
                                        // NFRCQAList.LoadSerialization reads back on the lookup
                                        // path above.
                                        oNFRCGroupDB.Set(oGroup.GroupID, oGroup.QandAs.GetBinarySerialization());
                                    }
                                    catch (Exception exc)
                                    {
                                        // Insertion some of the NFRC groups provoked an error
                                        try
                                        {
                                            // Log the error to some location
                                            using (StreamWriter sw = new StreamWriter("NFRC_GROUPS_LOG.txt", true))
                                            {
                                                sw.WriteLine("[{0}] Error inserting key: {1}", DateTime.Now, oGroup.GroupID);
                                                sw.WriteLine(exc.ToString());
                                            }
                                        }
                                        catch { } // don't throw the error, because when log fails we should continue writing remaining keys;
                                                  // NFRC groups will be requested from DB
                                    }
                                }

                                // The store is shut down before the mutex is released in the
                                // finally below.
                                oNFRCGroupDB.Shutdown();
                            }
                        }
                        finally
                        {
                            // Unlock global NFRC groups mutex
                            oGlobalMutex.ReleaseMutex();
                        }
                    }
                }
            }

            // Groups read from the store come first, in request order, followed by database groups
            // in GroupID order.
            return oReturnGroupList;
        }



        /// <summary>
        /// Loads the Q&amp;A rows for the given group IDs and folds them into one NFRCGroup2 per
        /// GroupID.
        /// </summary>
        private List<NFRCGroup2> GetNFRCGroupsFromDatabase(IEnumerable<int> GroupIDList)
        {
            List<NFRCGroup2> oReturnGroupList = new List<NFRCGroup2>();

            // Count() walks the sequence once for the capacity, and the loop below walks it again.
            // The capacity is only an initial size, so a wrong guess merely causes resizing.
            StringBuilder stringBuilder = new StringBuilder(GroupIDList.Count() * 2);

            // build a list of group IDs in sql format (0,1,2,3, etc)
            foreach (int group in GroupIDList)
            {
                // The IDs are ints, so the IN list holds only digits, minus signs and commas.
                // Example: 1, 2, 3 becomes "1,2,3," before the trailing comma is removed.
                stringBuilder.Append(group + ",");
            }

            if (stringBuilder.Length > 0)
            {
                stringBuilder.Remove(stringBuilder.Length - 1, 1);  // Remove the final comma
            }

            String sSQL = @"SELECT [GroupID], 
                                       [QuestionGroupBackendName], 
                                       [QuestionBackendName], 
                                       [AnswerBackendName]
                                FROM [NFRCGroupsToQandA]
                                WHERE [GroupID] IN(" + stringBuilder.ToString() + @")
                                ORDER BY [GroupID]";

            // The query takes no parameters; the IDs are already in the SQL text.
            using (IDbCommand oCommand = DBFactory.GetCommand(m_ProviderType, sSQL, pplusConn))
            {
                using (IDataReader oReader = oCommand.ExecuteReader())
                {
                    // Grouping depends on ORDER BY [GroupID]: rows of one group arrive together,
                    // so a new group starts each time the ID changes. Rows (3,a), (3,b), (8,c)
                    // give group 3 with [a,b] and group 8 with [c].
                    int iLastGroupID = -1;
                    NFRCGroup2 oGroup = null;
                    while (oReader.Read())
                    {
                        // Columns are read by position, in the select's order: GroupID, then the
                        // question group, question and answer backend names.
                        int iGroupID = Convert.ToInt32(oReader[0]);

                        if (iGroupID != iLastGroupID)
                        {
                            iLastGroupID = iGroupID;
                            oGroup = new NFRCGroup2();
                            oGroup.GroupID = iLastGroupID;
                            oReturnGroupList.Add(oGroup);
                        }
                        oGroup.QandAs.Add(NFRCQandA2.Create(Convert.ToString(oReader[1]),
                            Convert.ToString(oReader[2]), Convert.ToString(oReader[3])));
                    }
                }
            }

            return oReturnGroupList;
        }

        /// <summary>
        /// Returns true when no group in ProductGroupsByName has this ID. Otherwise the first group
        /// with the ID goes to clsProductGroupsHelper.AmIVisible, together with the helper's
        /// compare date, the client ID and the business segment code.
        /// </summary>
        public bool ProductGroupApplies(int productGroupID)
        {
            List<clsProductGroup> lGroupsForItem = new List<clsProductGroup>(1);

            foreach (KeyValuePair<string, TormeVex.ProductGroups.clsProductGroup> groupKVP in this.ProductGroupsByName)
            {
                if (groupKVP.Value.ID == productGroupID)
                {
                    lGroupsForItem.Add(groupKVP.Value);
                    break;
                }
            }

            if (lGroupsForItem.Count == 0)
            {
                return true;
            }
            else
            {
                return clsProductGroupsHelper.AmIVisible(true, lGroupsForItem, this.m_oProductGroupHelper.CompareDate, this.m_gClientID, this.m_sBizSegmentCode);
            }
        }

        /// <summary>
        /// Read and written directly on the instance field, with no checks.
        /// </summary>
        public PricingVersions PricingVersion
        {
            get
            {
                return this.m_ePricingVersion;
            }
            set
            {
                this.m_ePricingVersion = value;
            }
        }

        public int CurrentBrandID
        {
            get
            {
                return m_iCurrentBrandID;
            }
        }

        /// <summary>
        /// Always returns a new empty list, whatever the arguments.
        /// </summary>
        [Obsolete]
        public List<KeyValuePair<int, string>> GetCSDetailInfo(int windowID, int shapeID)
        {
            return new List<KeyValuePair<int, string>>();
        }

        /// <summary>
        /// The schema version that decides which columns and queries every reader in this class
        /// uses.
        /// </summary>
        public DBSchemaVersions CurrentSchemaVersion
        {
            get 
            {
                return m_eCurrentSchemaVersion;
            }
        }

        /// <summary>
        /// Returns the first extract whose Code matches, or null. It is null when the schema
        /// predates size extracts, when no row matches, or when reading throws before the extract
        /// is built.
        /// </summary>
        public ItemMasterExtract GetItemMasterExtract(string Code)
        {
            if (m_eCurrentSchemaVersion < DBSchemaVersions.CreateSizeExtracts_30)
            {
                return null;
            }
            ItemMasterExtract oExtract = null;
            StringBuilder oBuilder = null;
            
            oBuilder = new StringBuilder();
            oBuilder.AppendLine("SELECT IME.ID, IME.Code, IME.Cost, IME.LaborCost, IME.OverheadCost, IME.Volume,");
            oBuilder.AppendLine("IME.Weight, IME.WasteFactor, IME.SpecialOrder, IME.GroupID, IGE.Name");
            // Field1 and Field2 exist only from this schema version on. The select and the reader
            // below must both test the same version.
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.ExtraFieldsItemMasterExtractPrintCode_80)
            {
                oBuilder.AppendLine(", IME.Field1, IME.Field2");
            }
            oBuilder.AppendLine("FROM ItemMasterExtracts AS IME");
            oBuilder.AppendLine("INNER JOIN ItemGroupExtracts AS IGE ON IME.GroupID = IGE.GroupID");
            oBuilder.Append("WHERE IME.Code = @Code");

            using (IDbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oBuilder.ToString(), pplusConn))
            {
                // A null code is sent as an empty string, so the query always has a value to
                // match.
                oCommand.Parameters.Add(DBFactory.GetParameter(m_ProviderType, "@Code", Code ?? string.Empty));
                // Any error here is swallowed. If a parse throws inside the initializer, oExtract
                // is never assigned and the method returns null.
                try
                {
                    using (IDataReader oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            // Every value goes through ToString and then Parse. A NULL column
                            // becomes "" and makes the parse throw, which the catch turns into a
                            // null result. float.Parse uses the current culture, so the decimal
                            // separator in the text must match it.
                            oExtract = new ItemMasterExtract()
                                {
                                    Code = oReader["Code"].ToString(),
                                    Cost = float.Parse(oReader["Cost"].ToString()),
                                    GroupID = int.Parse(oReader["GroupID"].ToString()),
                                    GroupName = oReader["Name"].ToString(),
                                    ID = int.Parse(oReader["ID"].ToString()),
                                    LaborCost = float.Parse(oReader["LaborCost"].ToString()),
                                    OverheadCost = float.Parse(oReader["OverheadCost"].ToString()),
                                    SpecialOrder = bool.Parse(oReader["SpecialOrder"].ToString()),
                                    Volume = float.Parse(oReader["Volume"].ToString()),
                                    WasteFactor = float.Parse(oReader["WasteFactor"].ToString()),
                                    Weight = float.Parse(oReader["Weight"].ToString())
                                };

                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.ExtraFieldsItemMasterExtractPrintCode_80)
                            {
                                oExtract.ExtraField1 = oReader["Field1"] != DBNull.Value ? oReader["Field1"].ToString() : string.Empty;
                                oExtract.ExtraField2 = oReader["Field2"] != DBNull.Value ? oReader["Field2"].ToString() : string.Empty;
                            }
                            else
                            {
                                oExtract.ExtraField1 = string.Empty;
                                oExtract.ExtraField2 = string.Empty;
                            }
                            // Only the first matching row is used.
                            break;
                        }
                    }
                }
                catch
                {
                    //Properties will be set to their default values
                }
            }

            return oExtract;
        }

        /// <summary>
        /// Returns a fresh copy each call, so callers can change the result without touching the
        /// cached group.
        /// </summary>
        public DimensionGroup GetWindowDimensionGroup()
        {
            // Once built, the group is never reloaded for this instance, even if the database
            // changes.
            if (m_oCachedWindowDimensionGroup != null)
            {
                return m_oCachedWindowDimensionGroup.Clone();
            }

            DimensionGroup oGroup = new DimensionGroup();
            oGroup.BackendName = "Dimensions";
            oGroup.CurrentState = ExpandedState.Expanded;
            oGroup.DisplayName = "Dimensions";
            // These defaults are what callers get on older schemas, when the table is empty, or
            // for any field the reader had not reached when an error occurred.
            oGroup.GroupID = 1;
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.NewFieldsForDimensionSettings_32)
            {
                StringBuilder oBuilder = null;
                oBuilder = new StringBuilder();
                oBuilder.Append("select ");
                // OleDb limits with TOP 1 and SqlCe with LIMIT 1. Any other provider gets no
                // limit, and only its first row is read.
                if (m_ProviderType == DataProviderType.OleDb) oBuilder.Append("TOP 1 ");
                oBuilder.Append("* FROM WindowDimensionGroups");
                if (m_ProviderType == DataProviderType.SqlCe) oBuilder.Append(" LIMIT 1");
                using (IDbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oBuilder.ToString(), pplusConn))
                {
                    try
                    {
                        using (IDataReader oReader = oCommand.ExecuteReader())
                        {
                            // Fields are assigned one after another. If a later parse throws, the
                            // values already set stay and the rest keep their defaults.
                            if (oReader.Read())
                            {
                                oGroup.GroupID = int.Parse(oReader["GroupID"].ToString());
                                if (oReader["DisplayName"] != System.DBNull.Value)
                                {
                                    oGroup.DisplayName = DataAccessStatic.Translate(oReader["DisplayName"].ToString(), TranslationTables.DimensionGroup_Display_Name, oGroup.GroupID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator);
                                }
                                oGroup.BackendName = oReader["BackendName"].ToString();
                                oGroup.GroupOrder = int.Parse(oReader["GroupOrder"].ToString());
                                oGroup.CurrentState = (ExpandedState)Enum.ToObject(typeof(ExpandedState), Convert.ToInt32(oReader["DefaultExpandedState"]));
                            }
                        }
                    }
                    catch
                    {
                        //Default properties
                    }
                }
            }

            // The defaults are cached too when the query fails, so a failed read is not retried.
            m_oCachedWindowDimensionGroup = oGroup.Clone();
            return oGroup;
        }

        /// <summary>
        /// Built and cached like the dimension group, and returned as a fresh clone each call.
        /// </summary>
        public WrappingQAGroup GetWrappingQAGroup()
        {
            if (m_oCachedWrappingQAGroup != null)
            {
                return m_oCachedWrappingQAGroup.Clone();
            }

            WrappingQAGroup oGroup = new WrappingQAGroup();
            oGroup.BackendName = "WrappingQAGroup";
            oGroup.CurrentState = ExpandedState.Expanded;
            oGroup.GroupID = 1;
            // The table is read only for the SharedDB data method at or above the wrapping schema
            // version. In every other case the defaults here are returned, and DisplayName stays
            // unset.
            if (this.ePKDataMethod == PKDataMethods.SharedDB && m_eCurrentSchemaVersion >= DBSchemaVersions.WrappingColorsAndNotes_63)
            {
                StringBuilder oBuilder = null;
                oBuilder = new StringBuilder();
                oBuilder.Append("SELECT ");
                if (m_ProviderType == DataProviderType.OleDb) oBuilder.Append("TOP 1 ");
                oBuilder.Append("* FROM WrappingQAGroups");
                if (m_ProviderType == DataProviderType.SqlCe) oBuilder.Append(" LIMIT 1");
                using (IDbCommand oCommand = DBFactory.GetCommand(m_ProviderType, oBuilder.ToString(), pplusConn))
                {
                    try
                    {
                        using (IDataReader oReader = oCommand.ExecuteReader())
                        {
                            // Unlike the dimension group, every row is read, so for a provider
                            // without TOP or LIMIT the last row's values win.
                            while (oReader.Read())
                            {
                                if (oReader["GroupID"] != System.DBNull.Value)
                                {
                                    oGroup.GroupID = int.Parse(oReader["GroupID"].ToString());
                                }
                                if (oReader["DisplayName"] != System.DBNull.Value)
                                {
                                    oGroup.DisplayName = DataAccessStatic.Translate(Convert.ToString(oReader["DisplayName"]), TranslationTables.WrappingQAGroup_DisplayName, oGroup.GroupID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator);
                                }
                                oGroup.BackendName = Convert.ToString(oReader["BackendName"]);
                                oGroup.GroupOrder = int.Parse(Convert.ToString(oReader["GroupOrder"]));
                                // Casting the int straight to ExpandedState accepts values that
                                // match no named member.
                                oGroup.CurrentState = (ExpandedState)Convert.ToInt32(oReader["DefaultExpandedState"]);
                            }
                        }
                    }
                    catch
                    {
                        //Default properties
                    }
                }
            }

            // The cached clone is what later calls copy, so changes made by callers to the
            // returned group never reach it.
            m_oCachedWrappingQAGroup = oGroup.Clone();
            return oGroup;
        }

        public Guid GetShippingBranchID(string branchName)
        {
            // An empty or null branch name, or no BrabeRen DB, gives Guid.Empty without a
            // lookup.
            if (m_sBrabeRenDB != null && branchName != null && branchName.Length > 0)
            {
                return BrabeRenLocalDataAccess.GetShippingBranchID(m_sBrabeRenDB, branchName);
            }

            return Guid.Empty;
        }

        /// <summary>
        /// A Guid.Empty id or no BrabeRen DB gives an empty string without a lookup.
        /// </summary>
        public string GetShippingBranchName(Guid id)
        {
            if (m_sBrabeRenDB != null && id != Guid.Empty)
            {
                return BrabeRenLocalDataAccess.GetShippingBranchName(m_sBrabeRenDB, id);
            }

            return string.Empty;
        }

        /// <summary>
        /// Finds the loaded conversion record whose ID equals the enum's integer value. It returns
        /// false when none matches.
        /// </summary>
        public bool HasDeferredConversionCompleted(DeferredConversion deferredConversion)
        {
            bool bCompleted = false;

            DeferredConversionData oDeferredConversion = GetDeferredConversionData()
                .FirstOrDefault(deferredConversionData => deferredConversionData.ID == (int)deferredConversion);

            if (oDeferredConversion != null)
            {
                bCompleted = oDeferredConversion.Completed;
            }

            return bCompleted;
        }

        private List<DeferredConversionData> GetDeferredConversionData()
        {
            // The list is loaded from the BrabeRen DB on first use and then kept for the
            // instance's lifetime, so later changes to completion flags are not seen.
            if (m_lDeferredConversionData == null)
            {
                m_lDeferredConversionData = BrabeRenLocalDataAccess.GetDeferredConversionData(m_sBrabeRenDB);
            }
            return m_lDeferredConversionData;
        }

        /// <summary>
        /// Disposes the command only when it is not null.
        /// </summary>
        private void DisposeCommand(IDbCommand Command)
        {
            if (Command != null)
            {
                Command.Dispose();
                Command = null;
            }
        }

        /// <summary>
        /// Each of these wrappers wraps pplusConn in a new OnDemandConnection and passes the
        /// provider type, schema version and caches on to DataAccessStatic. The window argument is
        /// cast to AWindow, which throws InvalidCastException for any other non-null type.
        /// </summary>
        public List<Question> GetWindowEntryDoorQuestions(Object window)
        {
            return
                DataAccessStatic.GetWindowEntryDoorQuestions(
                    new OnDemandConnection(this.pplusConn),
                    this.m_ProviderType,
                    this.m_eCurrentSchemaVersion,
                    (AWindow)window,
                    this.m_oCache,
                    this.m_oCacheSettings);
        }

        /// <summary>
        /// Returns the entry door questions keyed by EntryDoorQuestion for the given window,
        /// through the same DataAccessStatic forwarding.
        /// </summary>
        public Dictionary<EntryDoorQuestion, Question> GetEntryDoorQuestions(Object window)
        {
            return
                DataAccessStatic.GetEntryDoorQuestions(
                    new OnDemandConnection(this.pplusConn),
                    this.m_ProviderType,
                    this.m_eCurrentSchemaVersion,
                    (AWindow)window,
                    this.m_oCache,
                    this.m_oCacheSettings);
        }

        /// <summary>
        /// Obsolete with error set to true, so any call to this overload or the next one fails to
        /// compile.
        /// </summary>
        [Obsolete("No longer supported without a Window object parameter.", true)]
        public QuestionList GetEntryDoorQuestions(EntryDoorQuestionCategories level)
        {
            return this.GetEntryDoorQuestions(null, level);
        }

        [Obsolete("No longer supported without a Window object parameter.", true)]
        public QuestionList GetEntryDoorQuestions(EntryDoorQuestionCategories level, Boolean loadAnswers)
        {
            return this.GetEntryDoorQuestions(null, level, loadAnswers);
        }

        /// <summary>
        /// Forwards with loadAnswers set to false.
        /// </summary>
        public QuestionList GetEntryDoorQuestions(Object window, EntryDoorQuestionCategories level)
        {
            return this.GetEntryDoorQuestions(window, level, false);
        }

        /// <summary>
        /// Passes the window and level on to DataAccessStatic.GetEntryDoorQuestions; loadAnswers is
        /// not among the arguments passed.
        /// </summary>
        public QuestionList GetEntryDoorQuestions(Object window, EntryDoorQuestionCategories level, Boolean loadAnswers)
        {
            return
                DataAccessStatic.GetEntryDoorQuestions(
                    new OnDemandConnection(this.pplusConn),
                    this.m_ProviderType,
                    this.m_eCurrentSchemaVersion,
                    (AWindow)window,
                    level,
                    this.m_oCache,
                    this.m_oCacheSettings);
        }

        /// <summary>
        /// Compile-time errors, as with the obsolete question overloads above.
        /// </summary>
        [Obsolete("This will cause an exception if used. A Window object must be passed as a parameter", true)]
        public Question GetEntryDoorMainGlassQuestion()
        {
            return this.GetEntryDoorMainGlassQuestion(null);
        }

        [Obsolete("This will cause an exception if used. A Window object must be passed as a parameter", true)]
        public Question GetEntryDoorMainGlassQuestion(Boolean loadAnswers)
        {
            return this.GetEntryDoorMainGlassQuestion(null, loadAnswers);
        }

        /// <summary>
        /// Forwards with loadAnswers set to false.
        /// </summary>
        public Question GetEntryDoorMainGlassQuestion(Object window)
        {
            return this.GetEntryDoorMainGlassQuestion(window, false);
        }

        /// <summary>
        /// Passes only the window on to DataAccessStatic.GetEntryDoorMainGlassQuestion; loadAnswers
        /// is not among the arguments passed.
        /// </summary>
        public Question GetEntryDoorMainGlassQuestion(Object window, Boolean loadAnswers)
        {
            return
                DataAccessStatic.GetEntryDoorMainGlassQuestion(
                    new OnDemandConnection(this.pplusConn),
                    this.m_ProviderType,
                    this.m_eCurrentSchemaVersion,
                    (AWindow)window,
                    this.m_oCache,
                    this.m_oCacheSettings);
        }

        /// <summary>
        /// Looks up the entry door question assignments for one group ID through DataAccessStatic,
        /// with no window involved.
        /// </summary>
        public List<EntryDoorQuestion> GetEntryDoorQuestionAssignments(int groupId)
        {
            return
                DataAccessStatic.GetEntryDoorQuestionAssignments(
                    new OnDemandConnection(this.pplusConn),
                    this.m_ProviderType,
                    this.m_eCurrentSchemaVersion,
                    groupId,
                    this.m_oCache,
                    this.m_oCacheSettings);
        }
    }

    #endregion  // LocalDataAccess
}
