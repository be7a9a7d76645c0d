/*
 * Reads SQL Server data for RemoteDataAccess: SG entries with their zipped serialization and
 * picture, single-field lookups, NFRC ratings matched to a window's answers, item master extracts,
 * dimension and wrapping question groups, shipping branches and entry door questions. Most queries
 * open their own connection through GetSQLConnection. That method picks a connection string by
 * SQLConnectionTypes and hands the opened connection to the caller to dispose.
 * m_eCurrentSchemaVersion gates the queries, choosing between a stored procedure, inline SQL of a
 * matching shape, or a default result for older schemas. NFRC value and group lists are cached per
 * window wrapper, and the dimension and wrapping groups are cached after the first read and handed
 * out as clones. The SG methods serialize on m_sLocker, and RenameSGData builds on GetSGData,
 * AddSGData and RemoveSGData under that same lock.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using WeltaRia.Data;
using System.Web;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Caching;
using System.Data.Common;
using System.Data;
using System.Data.SqlServerCe;
using TormeVex;
using TormeVex.ProductGroups;
using WeltaRia;

namespace WeltaRia.Data
{
	public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
		#region SG Data

		/// <summary>
		/// get sg entry from database
		/// </summary>
		/// <param name="EntryPath"></param>
		/// <returns>SGData object</returns>
		public object GetSGData(string EntryPath)
		{
			// Stays null unless the SG column is read and unzipped; RenameSGData treats null as no
			// entry to rename.
			SGDataNode oSGData = null;
			// Held for the whole read. Locks are reentrant on one thread, so RenameSGData can call
			// this while already holding m_sLocker.
			lock (m_sLocker)
			{
				try
				{
					using (SqlConnection oConn = this.GetSQLConnection())
					{
						using (SqlCommand sCommand = oConn.CreateCommand())
						{
							// One row carries all three zipped columns: the SG serialization, the
							// picture and the entry list.
							sCommand.CommandText = "select SG, Picture, Entries from SG_Database where ID = @id";
							// A null path is sent as an empty string, so the parameter always has
							// a value to bind.
							sCommand.Parameters.AddWithValue("@id", EntryPath??String.Empty);

							using (SqlDataReader Reader = sCommand.ExecuteReader())
							{
								// Only the first matching row is used; no row leaves the result
								// null.
								if (Reader.Read())
								{
								    string str = "";
	                                try
	                                {
	                                    // If the SG bytes cannot be cast or unzipped, the empty
	                                    // catch below leaves oSGData null, which also skips the
	                                    // Entries step further down.
	                                    str = Zip.UnZipData((byte[])Reader["SG"]);
	                                    oSGData = new SGDataNode();

	                                    // An empty unzipped SG string gives a blank SGDataNode
	                                    // with no serialization and no picture loaded.
	                                    if (str.Length > 0)
	                                    {
	                                        oSGData.LoadSGSerialization(str);
	                                        try
	                                        {
	                                            // Picture failures are caught on their own, so a bad
	                                            // image does not discard the SG data already loaded
	                                            // into the node.
	                                            byte[] imageBytes = Zip.UnZipDataByte((byte[])Reader["Picture"]);
	                                            // An empty picture blob leaves Picture unset.
	                                            if (imageBytes.Length != 0)
	                                            {
	                                                MemoryStream ms = new MemoryStream(imageBytes, true);
	                                                ms.Write(imageBytes, 0, imageBytes.Length);
	                                                oSGData.Picture = new System.Drawing.Bitmap(ms);
	                                            }
	                                        }
	                                        catch { }
	                                    }
	                                }
	                                catch { } // Data was not zipped, original file version

								    try
								    {
								        // Entries are decoded separately from the picture; a
								        // failure here leaves the node with its SG data but no
								        // entries.
								        str = Zip.UnZipData((byte[]) Reader["Entries"]);
								        if (oSGData != null)
								        {
								            if (str.Length > 0)
								                oSGData.LoadEntriesSerialization(str);
								        }
								    }
								    catch { }// Data was not zipped, original file version
								}
							}
						}
					}
				}
				catch
				{
					// do nothing....the database is not available or an error occured.
				}
			}

			// Anything caught by the outer catch, such as an unreachable database, yields null,
			// the same as a missing row.
			return oSGData;
		}

        /// <summary>
        /// Retrieves an image associated with a given SG entry from the database
        /// </summary>
        /// <param name="EntryPath"></param>
        /// <returns></returns>
        public System.Drawing.Image GetSGPicture(string EntryPath)
        {
            // Null covers a missing row, an empty or unreadable picture blob and any database
            // error, and callers cannot tell these apart.
            System.Drawing.Image oRetVal = null;
            lock (m_sLocker)
            {
                try
                {
                    using (SqlConnection oConn = this.GetSQLConnection())
                    {
                        using (SqlCommand oSqlCommand = new SqlCommand("select Picture from SG_Database where ID = @id", oConn))
                        {
                            oSqlCommand.Parameters.AddWithValue("@id", EntryPath??String.Empty);

                            using (SqlDataReader Reader = oSqlCommand.ExecuteReader())
                            {
                                if (Reader.Read())
                                {
                                    try
                                    {
                                        // Same decode steps as the picture step in GetSGData,
                                        // without loading the SG or Entries columns.
                                        byte[] imageBytes = Zip.UnZipDataByte((byte[])Reader["Picture"]);
                                        if (imageBytes.Length != 0)
                                        {
                                            MemoryStream ms = new MemoryStream(imageBytes, true);
                                            ms.Write(imageBytes, 0, imageBytes.Length);
                                            oRetVal = new System.Drawing.Bitmap(ms);
                                        }
                                    }
                                    catch
                                    { // Data was not zipped, original file version
                                    }
                                }
                            }
                        }
                    }
                }
                catch
                {
                    // do nothing....the database is not available or an error occured.
                }
            }

            return oRetVal;
        }
		/// <summary>
		/// rename sg entry to new name as per database addition/deletion
		/// </summary>
		/// <param name="RenameAt"></param>
		/// <param name="EntryPath"></param>
		/// <param name="NewEntry"></param>
		/// <returns>bool</returns>
		public bool RenameSGData(string RenameAt, string EntryPath, string NewEntry)
		{
			lock(m_sLocker)
			{
				// The cached entry list is cleared before anything changes, so later reads rebuild
				// it even if the rename stops part way.
				_cachedSGEntries = null;
				bool RetValue = false;
				// GetSGData takes m_sLocker again on this same thread, which the reentrant lock
				// allows.
				SGDataNode oData = (SGDataNode)this.GetSGData(EntryPath);
				if (oData != null)
				{
					// Only entries without children are renamed; a node that has entries leaves
					// the method returning false with nothing changed.
					if (oData.Entries.Count <= 0)
					{
						oData.Name = NewEntry;
						// Add comes before remove. If the add fails nothing is removed, and if the
						// remove fails the result is false while the copy named NewEntry remains
						// under RenameAt.
						if (AddSGData(RenameAt, oData))
						{
							if (RemoveSGData(RenameAt, EntryPath))
							{
								RetValue = true;
							}
						}
					}
				}

				return RetValue;
			}
		}
		#endregion

		#region Misc Database Checks
		/// <summary>
		/// Returns the FieldName value of the first row whose FilterField equals Criteria, or null
		/// when no row matches or the query throws. A NULL column comes back as DBNull.Value. Only
		/// Criteria is bound as a parameter, and null is sent as DBNull. The field, table and
		/// filter names go into the SQL text exactly as given, so they must name real columns and a
		/// real table.
		/// </summary>
		public object GetFieldForTable(string FieldName, string TableName, string FilterField, string Criteria)
		{
			object objRetVal = null;
			SqlDataReader objReader = null;
			string strSQL = "SELECT TOP 1 " + FieldName + " FROM " + TableName + " WHERE " + FilterField + " = @criteria";

			using (SqlConnection objConn = GetSQLConnection())
			{
				SqlCommand objCommand = new SqlCommand(strSQL, objConn);
				objCommand.CommandType = CommandType.Text;
				objCommand.Parameters.AddWithValue("@criteria", (object)Criteria ?? DBNull.Value);

				try
				{
					objReader = objCommand.ExecuteReader();
					if(objReader.Read())
					{
						objRetVal = objReader[FieldName];
					}
					else
					{
						objRetVal = null;
					}
				}
				catch
				{
					objRetVal = null;
				}
				finally
				{
					// Closing in finally releases the reader on both success and failure, before
					// the using block disposes the connection.
					if (objReader != null) objReader.Close();
				}
			}

			return objRetVal;
		}
        #endregion
                #region NFRC

        /// <summary>
        /// Only UFactor is wanted here, so every other output goes to throwaway locals and the full
        /// overload does the work.
        /// </summary>
        public bool GetNFRCValues(object SourceWindow, out float UFactor)
        {
            float Delete_IfAdijunct = -1f;
            string Delete_IfAdijunctQA;
            return GetNFRCValues(SourceWindow, out UFactor, out Delete_IfAdijunct, out Delete_IfAdijunct, out Delete_IfAdijunct, out Delete_IfAdijunct, out Delete_IfAdijunctQA, out Delete_IfAdijunctQA);
        }

        /// <summary>
        /// Opens a connection for each call and passes it, with the dynamic NFRC ratings column
        /// list, to the static lookup.
        /// </summary>
        public Dictionary<NFRCFields, string> GetNFRCLookupDataForRow(NFRCAnswerValues perfRowData)
        {
            using (SqlConnection conn = GetSQLConnection())
            {
                return DataAccessStatic.GetNFRCLookupDataForRow(conn, perfRowData, m_oNFRCRatingsDynamicTableColumnList);
            }
        }

        /// <summary>
        /// Drops ExtraFields and CPD and returns the full overload's result.
        /// </summary>
        public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL)
        {
            string Delete_IfAdijunctQA;
            return GetNFRCValues(SourceWindow, out UFactor, out CR, out SHGC, out VT, out AL, out Delete_IfAdijunctQA, out Delete_IfAdijunctQA);
        }

        /// <summary>
        /// Gets the national fenestration rating council values for a given window
        /// </summary>
        /// <param name="SourceWindow">Window associated with requested values</param>
        /// <param name="UFactor">returned u factor</param>
        /// <param name="CR">returned condensation resistance</param>
        /// <param name="SHGC">returned shgc</param>
        /// <param name="VT">returned vt</param>
        /// <param name="AL">returned air leakage</param>
        /// <param name="CPD">returned certified product designation</param>
        /// <returns>false if they weren't found, true if they were</returns>
        public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL, out string CPD)
        {
            // Passes CPD through and discards ExtraFields.
            string Delete_IfAdijunctQA;
            return GetNFRCValues(SourceWindow, out UFactor, out CR, out SHGC, out VT, out AL, out Delete_IfAdijunctQA, out CPD);
        }

        /// <summary>
        /// Fills the outputs from the first question group, in read order, whose answers match the
        /// window's current answers. Returns true only when such a group has a value row. Every
        /// output starts at -1 or empty, so a false return leaves those values, and a true return
        /// can still carry -1 for any column that was NULL. SourceWindow must be an AWindow, or the
        /// cast throws InvalidCastException.
        /// </summary>
        public bool GetNFRCValues(object SourceWindow, out float UFactor, out float CR, out float SHGC, out float VT, out float AL, out string extraFields, out string CPD)
        {
            bool retVal = false;
            UFactor = -1f;
            CR = -1f;
            SHGC = -1f;
            VT = -1f;
            AL = -1f;
            extraFields = string.Empty;
            CPD = string.Empty;

            // Keys are the group IDs whose value rows apply to this window's series, product type,
            // shape, base product type and configuration.
            Dictionary<int, NFRCValue2> data = BuildNFRCValueList((AWindow)SourceWindow);
            if (data != null && data.Keys.Count > 0)
            {
                List<NFRCGroup2> groups = null;
                NFRCWindow wrap = new NFRCWindow((AWindow)SourceWindow); 
                // Group lists are cached under the same kind of window wrapper as the value lists,
                // so a repeat call with an equal key skips both database reads.
                _NFRCGroupCache.TryGetValue(wrap, out groups);
                if (groups == null)
                {
                    // It's possible all the groups won't have an entry in the NFRCGroupsToQandA table if they only have 1 question answer record and it's on the Home tab.
                    // So to make sure we get all possible candidate groups for matching, we need to get the total number of items in the data list.
                    groups = BuildNFRCGroupList(data.Keys, data.Keys.Count);

                    // Throw out all groups that have no GroupsTo
                    List<NFRCGroup2> temp = new List<NFRCGroup2>(data.Keys.Count);
                    // Join keeps the order of data.Keys, the outer sequence. It keeps only groups
                    // that have at least one question-answer row, because BuildNFRCGroupList
                    // creates a group only from such rows. Example: keys 7, 3, 9 with rows for 3
                    // and 9 give groups 3 then 9.
                    temp = Enumerable.Join(
                        data.Keys,
                        groups,
                        (groupID) => groupID,
                        (nfrcGroup) => nfrcGroup.GroupID,
                        (groupID, nfrcGroup) => nfrcGroup 
                    ).ToList();
                    if (temp != null)
                    {
                        groups = temp;
                    }

                    // Stored even when empty, so a window with no matchable groups is not queried
                    // again.
                    _NFRCGroupCache.Add(wrap, groups);
                }

                NFRCGroup2 matchingGroup = null;
                if (groups != null)
                {
                    // The first match wins, so when several groups match, the order of this list
                    // decides which rating is reported.
                    foreach (NFRCGroup2 group in groups)
                    {
                        // Matching uses the window's current QuestionGroups answers. After the
                        // answers change, the same cached group list can yield a different group.
                        if (group.MatchesWindowsCurrentAnswers(((AWindow)SourceWindow).QuestionGroups))
                        {
                            matchingGroup = group;
                            break;
                        }
                    }
                }

                NFRCValue2 val = null;
                // The groups were built from data's keys, so a matched group's ratings are looked
                // up there by its GroupID.
                if (matchingGroup != null && data.TryGetValue(matchingGroup.GroupID, out val))
                {
                    retVal = true;
                    UFactor = val.UFactor;
                    CR = val.CR;
                    SHGC = val.SHGC;
                    VT = val.VT;
                    AL = val.AL;
                    extraFields = val.ExtraFields;
                    CPD = val.CPD;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Builds the entire NFRCValue list from the database. We get them all, because the perf is exactly the same as retrieving just one and
        /// it allows us to do all the necessary grouping calculations with fewer database calls.
        /// </summary>
        /// <param name="SourceWindow">the window to build the NFRC Value list for.</param>
        /// <returns></returns>
        private Dictionary<int, NFRCValue2> BuildNFRCValueList(AWindow SourceWindow)
        {
            // Maps each group ID to its value row. It stays empty for schemas older than
            // Version_30_00_02_17 and in that case is not cached.
            Dictionary<int, NFRCValue2> retVal = new Dictionary<int, NFRCValue2>(); // as we read the NFRC Values from the db we'll throw the object in here..
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_30_00_02_17)
            {
                NFRCWindow wrap = new NFRCWindow(SourceWindow);
                // The cached dictionary object itself is returned, so every caller for this
                // wrapper shares one instance.
                if (_NFRCValueLookupCache.ContainsKey(wrap))
                {
                    retVal = _NFRCValueLookupCache[wrap];
                }
                else
                {
                    using (SqlConnection connection = GetSQLConnection())
                    {
                        string commandStatement = string.Empty;
                        CommandType type = CommandType.Text;
                        // The stored procedure takes the same five window parameters as the inline
                        // query below.
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_31_00_12_19)
                        {
                            commandStatement = "BuildNFRCValueList";
                            type = CommandType.StoredProcedure;
                        }
                        else
                        {
                            // Each ID column either matches the window or is NULL, which acts as a
                            // wildcard. Rows sort by how many ID columns are set, most first, then
                            // by QACount where present, then by each ID descending. Example: a row
                            // with SeriesID and ShapeID set scores 2 and sorts ahead of a row with
                            // only SeriesID, which scores 1.
                            commandStatement = @"SELECT [GroupID]
                                                  ,[UFactor]
                                                  ,[CR]
                                                  ,[SHGC]
                                                  ,[VT]
                                                  ,[AL]
                                                  {0}
                                                  {1} FROM [NFRCValues] WITH (NOLOCK)  

                              WHERE ([SeriesID]               = @SID   OR [SeriesID]               IS NULL) AND
                                    ([ProductTypeID]          = @PTID  OR [ProductTypeID]          IS NULL) AND
                                    ([ShapeID]                = @SHID  OR [ShapeID]                IS NULL) AND
                                    ([BaseProductTypeID]      = @BPTID OR [BaseProductTypeID]      IS NULL) AND
                                    ([ProductConfigurationID] = @PCID  OR [ProductConfigurationID] IS NULL)

                              ORDER BY ((CASE WHEN [SeriesID]               IS NOT NULL THEN 1 ELSE 0 END) +
                                        (CASE WHEN [ProductTypeID]          IS NOT NULL THEN 1 ELSE 0 END) +
                                        (CASE WHEN [ShapeID]			    IS NOT NULL THEN 1 ELSE 0 END) + 
                                        (CASE WHEN [BaseProductTypeID]	    IS NOT NULL THEN 1 ELSE 0 END) + 
                                        (CASE WHEN [ProductConfigurationID] IS NOT NULL THEN 1 ELSE 0 END)) DESC
                                {2}
                                ,[SeriesID] DESC
                                ,[ProductTypeID] DESC
                                ,[ShapeID] DESC
                                ,[BaseProductTypeID] DESC
                                ,[ProductConfigurationID] DESC";

                            // {0} adds ExtraFields. {1} adds CPD and a QACount subquery counting
                            // the group's question-answer rows. {2} sorts by that count, so among
                            // equally specific rows the groups with more conditions come first.
                            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_44_00_14_07)
                            {
                                string conditionCount = ",[CPD],(SELECT count(*) FROM [NFRCGroupsToQandA] WHERE [NFRCValues].GroupID = [NFRCGroupsToQandA].GroupID) AS [QACount]";
                                commandStatement = string.Format(commandStatement, ",[ExtraFields]", conditionCount, ",[QACount] DESC");
                            }
                            else if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_36_00_08_01)
                            {
                                commandStatement = string.Format(commandStatement, ",[ExtraFields]", string.Empty, string.Empty);
                            }
                            else
                            {
                                commandStatement = string.Format(commandStatement, string.Empty, string.Empty, string.Empty);
                            }
                        }

                        // The timeout comes from the app config for both the stored procedure and
                        // the inline text.
                        SqlCommand command = new SqlCommand(commandStatement, connection) { CommandType = type, CommandTimeout = m_oAppConfig.CommandTimeOut }; 
                        command.Parameters.AddWithValue("@SID", SourceWindow.SeriesID);
                        command.Parameters.AddWithValue("@PTID", SourceWindow.ProductTypeID);
                        command.Parameters.AddWithValue("@SHID", SourceWindow.ShapeID);
                        command.Parameters.AddWithValue("@BPTID", SourceWindow.BaseProductTypeID);
                        command.Parameters.AddWithValue("@PCID", SourceWindow.ProductConfigurationID);

                        using (SqlDataReader dataReader = command.ExecuteReader())
                        {
                            while (dataReader.Read())
                            {
                                int groupID = Convert.ToInt32(dataReader["GroupID"]);

                                // Only the first row read for each GroupID is kept, so with the
                                // ordering above each group keeps its most specific row.
                                if (!retVal.ContainsKey(groupID))
                                {
                                    // NULL numeric columns stay at -1, the same value
                                    // GetNFRCValues reports when nothing is found.
                                    float u = -1f, cr = -1f, shgc = -1f, vt = -1f, al = -1f;
                                    string extraFields = string.Empty;
                                    string cpd = string.Empty;
                                    if (!Convert.IsDBNull(dataReader["UFactor"]))
                                    { u = Convert.ToSingle(dataReader["UFactor"]); }
                                    if (!Convert.IsDBNull(dataReader["CR"]))
                                    { cr = Convert.ToSingle(dataReader["CR"]); }
                                    if (!Convert.IsDBNull(dataReader["SHGC"]))
                                    { shgc = Convert.ToSingle(dataReader["SHGC"]); }
                                    if (!Convert.IsDBNull(dataReader["VT"]))
                                    { vt = Convert.ToSingle(dataReader["VT"]); }
                                    if (!Convert.IsDBNull(dataReader["AL"]))
                                    { al = Convert.ToSingle(dataReader["AL"]); }
                                    // At these schema versions the result set, from either
                                    // command, must include ExtraFields and CPD, since reading a
                                    // missing column throws.
                                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_36_00_08_01 && !Convert.IsDBNull(dataReader["ExtraFields"]))
                                    { extraFields = dataReader["ExtraFields"].ToString(); }
                                    if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_44_00_14_07 && !Convert.IsDBNull(dataReader["CPD"]))
                                    {
                                        cpd = dataReader["CPD"].ToString();
                                    }
                                    retVal.Add(groupID, NFRCValue2.Create(groupID, u, cr, shgc, vt, al, extraFields, cpd));
                                }
                            }
                        }
                    }

                    // add the output to the cache.
                    _NFRCValueLookupCache.Add(wrap, retVal);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Loads question-answer groups for the given IDs in batches of at most 10000 IDs per IN
        /// list. All batches run on one connection and append to a single list. The result is empty
        /// for older schemas and for a null or empty ID list.
        /// </summary>
        private List<NFRCGroup2> BuildNFRCGroupList(IEnumerable<int> GroupIDList, int bufferSize)
        {
            List<NFRCGroup2> retVal = new List<NFRCGroup2>(bufferSize);
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_30_00_02_17 && GroupIDList != null)
            {
                using (SqlConnection connection = GetSQLConnection())
                {
                    int i = 0;
                    // Capacity allows about 7 characters per ID with its comma, capped at 10000
                    // IDs.
                    StringBuilder groupIDs = bufferSize < 10000 ? new StringBuilder(bufferSize * 7) : new StringBuilder(10000 * 7);
                    foreach (int group in GroupIDList)
                    {
                        i++;
                        groupIDs.Append(group).Append(",");
                        if (i >= 10000)
                        {
                            if (groupIDs.Length > 0)
                            {
                                // Drops the trailing comma so the IN list is well formed.
                                groupIDs.Remove(groupIDs.Length - 1, 1);
                                GetNFRCGroupsFromDatabase(groupIDs, retVal, connection);
                            }

                            // Shrinks the next builder to the IDs still expected. Example: 25000
                            // IDs give batches of 10000, 10000 and a final 5000 sent after the
                            // loop, with capacities of 70000, 70000 and 35000 characters. If
                            // bufferSize understated the count and goes negative, the next builder
                            // is sized for a full batch.
                            bufferSize -= i;
                            if (bufferSize < 0)
                            { bufferSize = 10000; }
                            groupIDs = bufferSize < 10000 ? new StringBuilder(bufferSize * 7) : new StringBuilder(10000 * 7);
                            i = 0; // reset the batch index
                        }
                    }

                    // remove the trailing comma
                    if (groupIDs.Length > 0)
                    {
                        // Sends the last partial batch, trimmed like the others.
                        groupIDs.Remove(groupIDs.Length - 1, 1);
                        GetNFRCGroupsFromDatabase(groupIDs, retVal, connection);
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Runs one IN query for a comma-separated ID list and turns consecutive rows that share a
        /// GroupID into one NFRCGroup2. The statement is built inside the caller's StringBuilder,
        /// which is left holding the full SQL text.
        /// </summary>
        private void GetNFRCGroupsFromDatabase(StringBuilder groups, List<NFRCGroup2> outputList, SqlConnection connection)
        {
            // ORDER BY GroupID lets the rows be grouped in a single pass; without it one ID could
            // produce several partial groups.
            SqlCommand command = new SqlCommand(groups.Insert(0, @"SELECT [GroupID], [QuestionGroupBackendName], [QuestionBackendName], [AnswerBackendName]
                                FROM [NFRCGroupsToQandA] WITH (NOLOCK) 
                  WHERE [GroupID] IN(").Append(@")
                  ORDER BY [GroupID]").ToString(), connection);
            command.CommandTimeout = m_oAppConfig.CommandTimeOut;
            using (SqlDataReader dataReader = command.ExecuteReader())
            {
                NFRCGroup2 currentGroup = null;
                // Starting at -1 makes the first row open a new group.
                int lastGroupID = -1;
                while (dataReader.Read())
                {
                    if (dataReader.GetInt32(0) != lastGroupID)
                    {
                        lastGroupID = dataReader.GetInt32(0);
                        // A new group's QandAs must hold a List<NFRCQandA2>, because rows are
                        // added to it through a cast to that type. The three name columns must be
                        // non-NULL, since GetString throws on NULL.
                        currentGroup = new NFRCGroup2();
                        currentGroup.GroupID = lastGroupID;
                        outputList.Add(currentGroup);
                    }

                    ((List<NFRCQandA2>)currentGroup.QandAs).Add(NFRCQandA2.Create(dataReader.GetString(1), dataReader.GetString(2), dataReader.GetString(3)));
                }
            }
        }
        #endregion

        #region Product Groups
        /// <summary>
        /// if the product group is in the list (by ID) of the window list, then we return true, else we call
        /// clsProductGroupsHelper.AmIVisible();
        /// </summary>
        /// <param name="productGroupID"></param>
        /// <returns></returns>
        public bool ProductGroupApplies(int productGroupID)
        {
            // Collects at most one group, the first with the matching ID.
            List<clsProductGroup> list = new List<clsProductGroup>(1);
            foreach (clsProductGroup product in ProductGroupsByName.Values)
            {
                if (product.ID == productGroupID)
                {
                    list.Add(product);
                    break;
                }
            }

            // An ID not found among ProductGroupsByName always applies.
            if (list.Count == 0)
            {
                return true;
            }
            else
            {
                // Visibility is judged against the helper's CompareDate, m_gClientID and
                // m_sBizSegmentCode.
                return clsProductGroupsHelper.AmIVisible(true, list, m_oProductGroupHelper.CompareDate, m_gClientID, m_sBizSegmentCode);
            }
        }
        #endregion

        #region Pricing
        public PricingVersions PricingVersion
        {
            get { return m_ePricingVersion; }
            set { m_ePricingVersion = value; }
        }
        #endregion

        #region Brand stuff
        public int CurrentBrandID
        {
            get { return m_iCurrentBrandID; }
        }
        #endregion

        #region CS Detail (DEPRECATED)
        /// <summary>
        /// THIS FUNCTION IS DEPRECATED AND SHOULD NOT BE USED.
        /// </summary>
        /// <param name="windowID"></param>
        /// <param name="shapeID"></param>
        /// <returns></returns>
        [Obsolete]
        public List<KeyValuePair<int, string>> GetCSDetailInfo(int windowID, int shapeID)
        {
            // Always returns a new empty list and ignores both arguments.
            return new List<KeyValuePair<int, string>>();
        }
        #endregion

        /// <summary>
        /// The schema version that the version checks in these methods compare against.
        /// </summary>
        public DBSchemaVersions CurrentSchemaVersion
        {
            get { return m_eCurrentSchemaVersion; }
        }

        #region Item Master Extract
        /// <summary>
        /// Retrieves item master extract data from the database using the provided code.
        /// </summary>
        /// <param name="Code">Item master extract unique identifier</param>
        /// <returns>Returns a item master extract object</returns>
        public ItemMasterExtract GetItemMasterExtract(string Code)
        {
            // Schemas older than Version_30_NFRC return null without opening a connection.
            if (m_eCurrentSchemaVersion < DBSchemaVersions.Version_30_NFRC)
            {
                return null;
            }
            ItemMasterExtract imeItem = null;

            StringBuilder strSQL = null;
            strSQL = new StringBuilder();

            SqlCommand command;
            using (SqlConnection conn = GetSQLConnection())
            {
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_31_00_12_19)
                {
                    // The stored procedure gets a VarChar(100) parameter whose value first passes
                    // through SQLHelper.MakeSQLStatementSafeQuotesAllowed. The inline query below
                    // binds Code unchanged and sends null as DBNull.
                    command = new SqlCommand("GetItemMasterExtract", conn);
                    command.CommandType = CommandType.StoredProcedure;
                    SqlParameter code = new SqlParameter("@Code", SqlDbType.VarChar, 100);
                    code.Value = SQLHelper.MakeSQLStatementSafeQuotesAllowed(Code);
                    command.Parameters.Add(code);
                }
                else
                {
                    // The inner join supplies the group Name, so an item whose GroupID has no
                    // ItemGroupExtracts row is not returned.
                    strSQL.AppendLine("SELECT IME.ID, IME.Code, IME.Cost, IME.LaborCost, IME.OverheadCost, IME.Volume,");
                    strSQL.AppendLine("IME.Weight, IME.WasteFactor, IME.SpecialOrder, IME.GroupID, IGE.Name");
                    strSQL.AppendLine("FROM ItemMasterExtracts AS IME WITH (NOLOCK)");
                    strSQL.AppendLine("INNER JOIN ItemGroupExtracts AS IGE WITH (NOLOCK) ON IME.GroupID = IGE.GroupID");
                    strSQL.Append("WHERE IME.Code = @Code");

                    command = new SqlCommand(strSQL.ToString(), conn);
                    command.Parameters.AddWithValue("@Code", (object)Code ?? DBNull.Value);
                }

                using (SqlDataReader oDataReader = command.ExecuteReader())
                {
                    // Only the first row is used; no row gives null.
                    if (oDataReader.Read())
                    {
                        imeItem = new ItemMasterExtract();

                        imeItem.Code = oDataReader["Code"].ToString();
                        // Each value is parsed from its string form, so a NULL column becomes an
                        // empty string and Parse throws. float.Parse uses the current culture.
                        imeItem.Cost = float.Parse(oDataReader["Cost"].ToString());
                        imeItem.GroupID = int.Parse(oDataReader["GroupID"].ToString());
                        imeItem.GroupName = oDataReader["Name"].ToString();
                        imeItem.ID = int.Parse(oDataReader["ID"].ToString());
                        imeItem.LaborCost = float.Parse(oDataReader["LaborCost"].ToString());
                        imeItem.OverheadCost = float.Parse(oDataReader["OverheadCost"].ToString());
                        // A SQL bit converts to True or False, both of which bool.Parse accepts.
                        imeItem.SpecialOrder = bool.Parse(oDataReader["SpecialOrder"].ToString());
                        imeItem.Volume = float.Parse(oDataReader["Volume"].ToString());
                        imeItem.WasteFactor = float.Parse(oDataReader["WasteFactor"].ToString());
                        imeItem.Weight = float.Parse(oDataReader["Weight"].ToString());
                        if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_39_00_00_01) // Item Master Extracts now has 2 new fields
                        {
                            imeItem.ExtraField1 = oDataReader["Field1"] != DBNull.Value ? oDataReader["Field1"].ToString() : String.Empty;
                            imeItem.ExtraField2 = oDataReader["Field2"] != DBNull.Value ? oDataReader["Field2"].ToString() : String.Empty;
                        }
                        else
                        {
                            imeItem.ExtraField1 = string.Empty;
                            imeItem.ExtraField2 = string.Empty;
                        }
                    }
                }
            }

            return imeItem;
        }
        #endregion

        #region DimensionGroups and Questions
        /// <summary>
        /// Queries the database for records using the WindowDimensionGroups table, and if none are found, it returns
        /// a default instance of the DimensionGroup object.
        /// </summary>
        /// <returns></returns>
        public DimensionGroup GetWindowDimensionGroup()
        {
            // Each call gets its own clone of the cached group, so a caller can change the result
            // without affecting later calls.
            if (m_oCachedWindowDimensionGroup != null)
            {
                return m_oCachedWindowDimensionGroup.Clone();
            }

            using (SqlConnection conn = GetSQLConnection())
            {
                // A connection is opened only on a cache miss and is closed when the private
                // overload returns.
                return GetWindowDimensionGroup(conn);
            }
        }
        private DimensionGroup GetWindowDimensionGroup(SqlConnection pplusConn)
        {
            if (m_oCachedWindowDimensionGroup != null)
            {
                return m_oCachedWindowDimensionGroup.Clone();
            }

            // default instance
            DimensionGroup defaultInstance = new DimensionGroup();
            // These defaults stand when the schema lacks the table or the query returns no row.
            defaultInstance.BackendName = "Dimensions";
            defaultInstance.CurrentState = ExpandedState.DefaultOpen;
            defaultInstance.DisplayName = "Dimensions";
            defaultInstance.GroupID = 1;

            // do the query
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_32_WindowDimensionGroups)
            {
                StringBuilder strSQL = new StringBuilder();
                strSQL.Append("SELECT TOP 1 * FROM WindowDimensionGroups WITH (NOLOCK)");

                SqlCommand command = null;
                // At stored procedure schemas the inline SELECT built above is not used.
                if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_31_00_12_19)
                {
                    command = new SqlCommand("GetWindowDimensionGroup", pplusConn);
                    command.CommandType = CommandType.StoredProcedure;
                }
                else
                {
                    command = new SqlCommand(strSQL.ToString(), pplusConn);
                    command.CommandType = CommandType.Text;
                }


                using (SqlDataReader dataReader = command.ExecuteReader())
                {
                    // Each row read overwrites the fields, so with several rows the last one wins;
                    // the inline query's TOP 1 keeps it to one.
                    while (dataReader.Read())
                    {
                        // GroupID is read before DisplayName because the translation is keyed by
                        // the group ID.
                        if (dataReader["GroupID"] != DBNull.Value)
                        { defaultInstance.GroupID = int.Parse(dataReader["GroupID"].ToString()); }
                        if (dataReader["DisplayName"] != DBNull.Value)
                        { defaultInstance.DisplayName = DataAccessStatic.Translate(Convert.ToString(dataReader["DisplayName"]), TranslationTables.WindowDimensionGroup, defaultInstance.GroupID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator); }
                        // These three columns are read without NULL checks. DefaultExpandedState
                        // must be a single-byte value, since it is unboxed as byte.
                        defaultInstance.BackendName = Convert.ToString(dataReader["BackendName"]);
                        defaultInstance.GroupOrder = int.Parse(Convert.ToString(dataReader["GroupOrder"]));
                        defaultInstance.CurrentState = (ExpandedState)Enum.ToObject(typeof(ExpandedState), (byte)dataReader["DefaultExpandedState"]);
                    }
                }
            }

            // The cache keeps a clone, so changes the caller makes to the returned instance do not
            // reach it. The defaults are cached too when no row exists, so the table is not
            // queried again.
            m_oCachedWindowDimensionGroup = defaultInstance.Clone();
            return defaultInstance;
        }

        /// <summary>
        /// Queries the database for records using the WrappingQAGroups table and if none are found, it returns
        /// some default values.
        /// </summary>
        /// <returns></returns>
        public WrappingQAGroup GetWrappingQAGroup()
        {  
            // Same caching as the dimension group: each call gets a fresh clone of the cached
            // value.
            if(m_oCachedWrappingQAGroup != null)
            {
                return m_oCachedWrappingQAGroup.Clone();
            }

            using (SqlConnection conn = GetSQLConnection())
            {
                return GetWrappingQAGroup(conn);
            }
        }

        private WrappingQAGroup GetWrappingQAGroup(SqlConnection pplusConn)
        {
            if (m_oCachedWrappingQAGroup != null)
            {
                return m_oCachedWrappingQAGroup.Clone();
            }
            
            // default instance
            WrappingQAGroup defaultInstance = new WrappingQAGroup();
            // Unlike the dimension group, no DisplayName default is set.
            defaultInstance.BackendName = "WrappingQAGroup";
            defaultInstance.CurrentState = ExpandedState.DefaultOpen;
            defaultInstance.GroupID = 1;

            // do the query
            if (m_eCurrentSchemaVersion >= DBSchemaVersions.Version_38_WrappingQuestionAnswers)
            {
                StringBuilder strSQL = new StringBuilder();
                strSQL.Append("SELECT TOP 1 * FROM WrappingQAGroups WITH (NOLOCK)");

                // Always inline SQL here, whatever the schema version.
                SqlCommand command = new SqlCommand(strSQL.ToString(), pplusConn);
                command.CommandType = CommandType.Text;

                using (SqlDataReader dataReader = command.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        // GroupID is read first because the DisplayName translation is keyed by
                        // it. The last row read wins, though TOP 1 keeps it to one.
                        if (dataReader["GroupID"] != DBNull.Value)
                        { defaultInstance.GroupID = int.Parse(dataReader["GroupID"].ToString()); }
                        if (dataReader["DisplayName"] != DBNull.Value)
                        { defaultInstance.DisplayName = DataAccessStatic.Translate(Convert.ToString(dataReader["DisplayName"]), TranslationTables.WrappingQAGroup, defaultInstance.GroupID.ToString(), "DisplayName", m_bEnableTranslator, m_oTranslator); }
                        defaultInstance.BackendName = Convert.ToString(dataReader["BackendName"]);
                        defaultInstance.GroupOrder = int.Parse(Convert.ToString(dataReader["GroupOrder"]));
                        defaultInstance.CurrentState = (ExpandedState)Enum.ToObject(typeof(ExpandedState), (byte)dataReader["DefaultExpandedState"]);
                    }
                }
            }
            
            // Cached as a clone even when only the defaults were filled in.
            m_oCachedWrappingQAGroup = defaultInstance.Clone();
            return defaultInstance;
        }
        #endregion

        #region Sql Connections

        /// <summary>
        /// The default for queries here that name no type: the main database at sDataBaseLocation.
        /// </summary>
        private SqlConnection GetSQLConnection()
        {
            return GetSQLConnection(SQLConnectionTypes.ParadigmPlus);
        }
        
        /// <summary>
        /// Returns an opened connection that the caller must dispose. It returns null when the
        /// chosen type has no usable connection string or is not one of the listed types.
        /// </summary>
        private SqlConnection GetSQLConnection(SQLConnectionTypes type)
        {
            SqlConnection connection = null;
            switch(type)
            {
                case SQLConnectionTypes.ParadigmPlus:
                    connection = new SqlConnection(sDataBaseLocation);
                    break;
                case SQLConnectionTypes.Braberen:
                    // Braberen needs only a non-empty m_sBrabeRenDB; otherwise the result is null.
                    if (!string.IsNullOrEmpty(m_sBrabeRenDB))
                    {
                        connection = new SqlConnection(m_sBrabeRenDB);
                    }
                    break;
                case SQLConnectionTypes.FENMEROSchema:
                case SQLConnectionTypes.Scheduler:
                case SQLConnectionTypes.Inventory:
                    // These three types reuse the Braberen connection string but also need
                    // ApplicationDatabaseSchema.IsCalnovioEnvironment to accept it, with
                    // m_IsCalnovioEnvironment passed by ref to that check.
                    if (!string.IsNullOrEmpty(m_sBrabeRenDB) && ApplicationDatabaseSchema.IsCalnovioEnvironment(m_sBrabeRenDB, ref m_IsCalnovioEnvironment))
                    {
                        connection = new SqlConnection(m_sBrabeRenDB);
                    }
                    break;
            }

            // A connection whose connection string is empty is returned unopened.
            if (connection != null && !String.IsNullOrEmpty(connection.ConnectionString))
                connection.Open();

            return connection;
        }

        private OnDemandConnection CreateOnDemandConnection()
        {
            return new OnDemandConnection(sDataBaseLocation);
        }
        #endregion

        #region Shipping Branch Methods
        public Guid GetShippingBranchID(string branchName)
        {
            Guid retVal = Guid.Empty;

            // An empty name returns Guid.Empty without touching the database.
            if (!string.IsNullOrEmpty(branchName))
            {
                SqlConnection conn = GetSQLConnection(SQLConnectionTypes.Braberen);
                // A null connection means no Braberen connection string is set, and Guid.Empty is
                // returned.
                if (conn != null)
                {
                    using (conn)
                    {
                        SqlCommand command = new SqlCommand("GetShippingBranchID", conn)
                        {
                            CommandType = CommandType.StoredProcedure
                        };
                        // The parameter type comes from DetermineI18NStatus.GetVarCharType for the
                        // Braberen connection string, with size 20.
                        SqlParameter nameParam = new SqlParameter("@Name", DetermineI18NStatus.GetVarCharType(m_sBrabeRenDB), 20);
                        nameParam.Value = branchName;
                        command.Parameters.Add(nameParam);

                        object returnValue = command.ExecuteScalar();
                        // ExecuteScalar gives null when no row comes back, which leaves
                        // Guid.Empty. Any returned value must be a uniqueidentifier for the cast
                        // to succeed.
                        if (returnValue != null)
                        {
                            retVal = (Guid)returnValue;
                        }
                    }
                }
            }

            return retVal;
        }  

        public string GetShippingBranchName(Guid id)
        {
            string retVal = String.Empty;

            // Guid.Empty returns an empty string without a query.
            if (id != Guid.Empty)
            {
                SqlConnection conn = GetSQLConnection(SQLConnectionTypes.Braberen);
                if (conn != null)
                {
                    using (conn)
                    {
                        SqlCommand command = new SqlCommand("GetShippingBranchName", conn)
                        {
                            CommandType = CommandType.StoredProcedure
                        };
                        SqlParameter nameParam = new SqlParameter("@ShippingID", SqlDbType.UniqueIdentifier);
                        nameParam.Value = id;
                        command.Parameters.Add(nameParam);

                        object returnValue = command.ExecuteScalar();
                        if (returnValue != null)
                        {
                            // Convert.ToString turns a DBNull result into an empty string.
                            retVal = Convert.ToString(returnValue);
                        }
                    }
                }
            }
            return retVal;
        }
        #endregion

        #region Entry Door
        public List<Question> GetWindowEntryDoorQuestions(object window)
        {
            // Each call opens an on-demand connection on the main database and passes it to the
            // static loader. The loader also gets the schema version, the window cast to AWindow,
            // and the shared cache and cache settings.
            using (OnDemandConnection conn = CreateOnDemandConnection())
            {
                return DataAccessStatic.GetWindowEntryDoorQuestions(conn, null, m_eCurrentSchemaVersion, (AWindow)window, m_oCache, m_oCacheSettings);
            }
        }

        public Dictionary<EntryDoorQuestion, Question> GetEntryDoorQuestions(object window)
        {
            using (OnDemandConnection conn = CreateOnDemandConnection())
            {
                // Same pattern as GetWindowEntryDoorQuestions, but the questions come back keyed
                // by EntryDoorQuestion.
                return DataAccessStatic.GetEntryDoorQuestions(conn, null, m_eCurrentSchemaVersion, (AWindow)window, m_oCache, m_oCacheSettings);
            }
        }
        #endregion
    }
}
