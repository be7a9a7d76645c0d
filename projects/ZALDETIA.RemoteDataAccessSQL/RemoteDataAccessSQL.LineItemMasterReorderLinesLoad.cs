/*
 * Reads and writes line item master reorder lines, quote and line item master product group lists,
 * client basics, client grouping versions, test-center baseline data and quote print headers in
 * SQL Server, through stored procedures and parameterised text queries. Private helpers work on an
 * open SqlConnection passed in by the caller and leave its lifetime to that caller. The public
 * overrides get their own connection from GetSqlConnection and dispose it when they return. The
 * save helpers run a delete before they insert the in-memory list. Readers map columns by ordinal
 * or by name and turn SQL NULLs into skipped assignments or sentinel values.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    #region Using Directives
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;

    using TormeVex;
    using TormeVex.Quotation;
    using System.Runtime.Caching;
    using System.Windows.Forms;
    using System.Text;
    using ZALDETIA.UpdatePKBusinessLogic;
    #endregion
    #region RemoteDataAccessSQL Class
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        #region Private or internal and / or static utilities 

        #region Line Item Master Reorder Lines

        /// <summary>
        /// Runs the LineItemMasterReorderLinesLoad procedure for one details ID on the caller's
        /// connection and builds one LineItemMasterReorderLine per result row, in the order the
        /// rows come back. Column 0 is optional: a NULL leaves PreviousLineItemMasterID unassigned,
        /// and LineItemMasterReorderLinesSave writes Guid.Empty back as NULL. Columns 1 to 3 have
        /// no null check, so GetInt32 or GetString throws if any of them is NULL. An empty result
        /// set gives an empty list.
        /// </summary>
        private LineItemMasterReorderLineList LineItemMasterReorderLinesLoad(int lineItemMasterReorderDetailsID,
            SqlConnection connection)
        {
            LineItemMasterReorderLineList result = new LineItemMasterReorderLineList();

            using (SqlCommand command = new SqlCommand("LineItemMasterReorderLinesLoad", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@LineItemMasterReorderDetailsID", lineItemMasterReorderDetailsID);

                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        LineItemMasterReorderLine reorderLine = new LineItemMasterReorderLine();

                        if (!reader.IsDBNull(0))
                        {
                            reorderLine.PreviousLineItemMasterID = reader.GetGuid(0);
                        }

                        reorderLine.PreviousMajorLineNumber = reader.GetInt32(1);
                        reorderLine.PreviousMinorLineNumber = reader.GetInt32(2);
                        reorderLine.PreviousLineDescription = reader.GetString(3);

                        result.Add(reorderLine);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Rewrites the reorder lines for a details ID on the caller's connection. The delete
        /// procedure runs first, then the save procedure runs once per list entry. These steps
        /// share no transaction created here, so any atomicity has to come from the caller.
        /// </summary>
        private void LineItemMasterReorderLinesSave(int lineItemMasterReorderDetailsID,
            LineItemMasterReorderLineList reorderLines, SqlConnection connection)
        {
            using (SqlCommand command = new SqlCommand("LineItemMasterReorderLinesDelete", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@LineItemMasterReorderDetailsID", lineItemMasterReorderDetailsID);
                command.ExecuteNonQuery();
            }

            // The command and its four typed parameters are built once. Each loop pass only
            // overwrites the parameter values before it executes, so no parameter objects are made
            // per row.
            using (SqlCommand command = new SqlCommand("LineItemMasterReorderLinesSave", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@LineItemMasterReorderDetailsID", lineItemMasterReorderDetailsID);
                SqlParameter paramPreviousLineItemMasterID = new SqlParameter("@PreviousLineItemMasterID",
                    SqlDbType.UniqueIdentifier);
                command.Parameters.Add(paramPreviousLineItemMasterID);
                SqlParameter paramPreviousMajorLineNumber = new SqlParameter("@PreviousMajorLineNumber", SqlDbType.Int);
                command.Parameters.Add(paramPreviousMajorLineNumber);
                SqlParameter paramPreviousMinorLineNumber = new SqlParameter("@PreviousMinorLineNumber", SqlDbType.Int);
                command.Parameters.Add(paramPreviousMinorLineNumber);
                SqlParameter paramPreviousLineDescription = new SqlParameter("@PreviousLineDescription",
                    SqlDbType.VarChar, 512);
                command.Parameters.Add(paramPreviousLineDescription);

                // With an empty list, the loop body never runs, so only the delete procedure has
                // any effect.
                foreach (LineItemMasterReorderLine reorderLine in reorderLines)
                {
                    // Guid.Empty stands for "no previous line item" and is sent as DBNull. This
                    // mirrors the NULL that LineItemMasterReorderLinesLoad skips on read.
                    if (reorderLine.PreviousLineItemMasterID != Guid.Empty)
                    {
                        paramPreviousLineItemMasterID.Value = reorderLine.PreviousLineItemMasterID;
                    }
                    else
                    {
                        paramPreviousLineItemMasterID.Value = DBNull.Value;
                    }

                    paramPreviousMajorLineNumber.Value = reorderLine.PreviousMajorLineNumber;
                    paramPreviousMinorLineNumber.Value = reorderLine.PreviousMinorLineNumber;
                    paramPreviousLineDescription.Value = reorderLine.PreviousLineDescription;

                    command.ExecuteNonQuery();
                }
            }
        }

        #endregion

        #region Associated ProductGroup

        /// <summary>
        /// Runs GetAllOtherReorderLinesForLineItemMaster for each ID in the order given and appends
        /// every row to one flat list. Rows from different IDs are not kept apart, and an ID listed
        /// twice adds its rows twice. Only PreviousOrderNumber and the major and minor line numbers
        /// are filled, and those columns are read without null checks. An empty ID list never
        /// executes the procedure and returns an empty list.
        /// </summary>
        public override LineItemMasterReorderLineList GetAllOtherReorderLinesForLineItemMaster(
            List<Guid> lineItemMasterIDs)
        {
            LineItemMasterReorderLineList result = new LineItemMasterReorderLineList();

            using (SqlConnection connection = GetSqlConnection())
            using (SqlCommand command = new SqlCommand("GetAllOtherReorderLinesForLineItemMaster", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                // The parameter is created once and its Value is rebound per ID, so one command
                // object is executed once per ID.
                SqlParameter paramLineItemMasterID = new SqlParameter("@LineItemMasterID", SqlDbType.UniqueIdentifier);
                command.Parameters.Add(paramLineItemMasterID);

                foreach (Guid lineItemMasterID in lineItemMasterIDs)
                {
                    paramLineItemMasterID.Value = lineItemMasterID;

                    // Each reader is disposed before the next execution. Without MARS, a single
                    // connection cannot hold two open readers at once.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            LineItemMasterReorderLine reorderLine = new LineItemMasterReorderLine();
                            reorderLine.PreviousOrderNumber = reader.GetString(0);
                            reorderLine.PreviousMajorLineNumber = reader.GetInt32(1);
                            reorderLine.PreviousMinorLineNumber = reader.GetInt32(2);
                            result.Add(reorderLine);
                        }
                    }
                }
            }

            return result;
        }

        #endregion

        #region QuotationAssociatedProductGroups
        /// <summary>
        /// Returns the product group names stored for a quote. Sorting by Priority gives back the
        /// list order that SaveAssociatedProductGroups wrote.
        /// </summary>
        private List<string> GetAssociatedProductGroups(Guid quoteID, SqlConnection conn)
        {
            List<string> productGroups = new List<string>();

            using (SqlCommand query = new SqlCommand("SELECT ProductGroupName FROM QuoteProductGroups WHERE QuoteID = @QuoteID ORDER BY Priority", conn))
            {
                query.Parameters.AddWithValue("QuoteID", quoteID);

                using (SqlDataReader dr = query.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        // The direct cast throws InvalidCastException if the name is NULL, so the
                        // column has to be non-null.
                        string groupName = (string)dr["ProductGroupName"];
                        productGroups.Add(groupName);
                    }
                }
            }

            return productGroups;
        }

        /// <summary>
        /// Rewrites a quote's product groups. All rows for the QuotationID are deleted, then each
        /// name in AssociatedProductGroups is inserted with a 1-based Priority equal to its list
        /// position. For example, ["Pumps", "Valves"] stores Pumps with Priority 1 and Valves with
        /// Priority 2, and GetAssociatedProductGroups reads them back in that order. An empty list
        /// leaves the quote with no rows.
        /// </summary>
        private void SaveAssociatedProductGroups(clsQuotation quote, SqlConnection pplusConn)
        {
            using (SqlCommand delQuery = new SqlCommand("DELETE FROM QuoteProductGroups WHERE QuoteID = @QuoteID", pplusConn))
            {
                delQuery.Parameters.AddWithValue("QuoteID", quote.QuotationID);
                delQuery.ExecuteNonQuery();
            }

            using (SqlCommand insQuery = new SqlCommand("INSERT INTO QuoteProductGroups(QuoteID, ProductGroupName, Priority)" +
                                                           "VALUES (@QuoteID, @ProductGroupName, @Priority);", pplusConn))
            {
                //save associted product groups
                for (int i = 0; i < quote.AssociatedProductGroups.Count; i++)
                {
                    insQuery.Parameters.AddWithValue("QuoteID", quote.QuotationID);
                    insQuery.Parameters.AddWithValue("ProductGroupName", quote.AssociatedProductGroups[i]);
                    insQuery.Parameters.AddWithValue("Priority", i+1);
                    insQuery.ExecuteNonQuery();
                    // The next pass adds the parameters again with AddWithValue. Without this
                    // clear, a second set of same-named parameters would pile onto the command.
                    insQuery.Parameters.Clear();
                }
            }
        }
        #endregion

        #region LineItemMasterAssociatedProductGroups
        /// <summary>
        /// Returns the product group names for a line item master. The query has no ORDER BY, so
        /// the list order is whatever SQL Server returns, unlike the quote version, which sorts by
        /// Priority.
        /// </summary>
        private List<string> GetLIMAssociatedProductGroups(Guid limID, SqlConnection conn)
        {
            List<string> productGroups = new List<string>();

            using (SqlCommand query = new SqlCommand("SELECT ProductGroupName FROM LineItemMasterProductGroups WHERE LineItemMasterID = @LineItemMasterID", conn))
            {
                query.Parameters.AddWithValue("LineItemMasterID", limID);

                using (SqlDataReader dr = query.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        // As in the quote version, a NULL name makes the cast throw.
                        string groupName = (string)dr["ProductGroupName"];
                        productGroups.Add(groupName);
                    }
                }
            }

            return productGroups;
        }

        /// <summary>
        /// Rewrites a line item master's product groups: it deletes every row for its
        /// LineItemMasterID, then inserts one row per name. No priority column is written, so list
        /// position is not stored.
        /// </summary>
        private void SaveLIMAssociatedProductGroups(clsLineItemMaster lim, SqlConnection pplusConn)
        {
            using (SqlCommand delQuery = new SqlCommand("DELETE FROM LineItemMasterProductGroups WHERE LineItemMasterID = @LineItemMasterID", pplusConn))
            {
                delQuery.Parameters.AddWithValue("LineItemMasterID", lim.LineItemMasterID);
                delQuery.ExecuteNonQuery();
            }

            using (SqlCommand insQuery = new SqlCommand("INSERT INTO LineItemMasterProductGroups(LineItemMasterID, ProductGroupName)" +
                                                           "VALUES (@LineItemMasterID, @ProductGroupName);", pplusConn))
            {
                //save associted product groups
                for (int i = 0; i < lim.AssociatedProductGroups.Count; i++)
                {
                    insQuery.Parameters.AddWithValue("LineItemMasterID", lim.LineItemMasterID);
                    insQuery.Parameters.AddWithValue("ProductGroupName", lim.AssociatedProductGroups[i]);
                    insQuery.ExecuteNonQuery();
                    // Cleared each pass for the same reason as in SaveAssociatedProductGroups: the
                    // parameters are added again on the next iteration.
                    insQuery.Parameters.Clear();
                }
            }
        }
        #endregion LineItemMasterAssociatedProductGroups

        /// <summary>
        /// Hands a connection to RemoteDataAccessSQLStatic that lives only for this call and is
        /// disposed once the result comes back.
        /// </summary>
        public int GetEULAAcceptedVersion(Guid CurrentUserID)
        {
            using (var connection = GetSqlConnection())
            { return RemoteDataAccessSQLStatic.GetEULAAcceptedVersion(connection, CurrentUserID); }
        }

        /// <summary>
        /// Same pattern as GetEULAAcceptedVersion: the static helper gets a per-call connection,
        /// which is disposed afterwards.
        /// </summary>
        public void UpdateEULAAcceptance(Guid CurrentUserID, int AcceptedVersion)
        {
            using (var connection = GetSqlConnection())
            { RemoteDataAccessSQLStatic.UpdateEULAAcceptance(connection, CurrentUserID, AcceptedVersion); }
        }
        #endregion

        #region Version Compare

        /// <summary>
        /// Runs ImportVersionRecords with the grouping ID and the version's ID, number and date. It
        /// returns the procedure's scalar result, parsed as an integer from its string form. A
        /// successful run always overwrites the -1 default. A failing execution or a non-numeric
        /// scalar throws instead of returning it.
        /// </summary>
        public override int ImportClientGroupingVersion(Guid ClientGroupID, TormeVex.ClientGroupingVersion ClientGroupingVersion)
        {
            int returnValue = -1;
            using (var connection = GetSqlConnection())
            {
                using (var command = new SqlCommand("ImportVersionRecords", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@GroupingID", ClientGroupID);
                    command.Parameters.AddWithValue("@VersionID", ClientGroupingVersion.VersionID);
                    command.Parameters.AddWithValue("@VersionNumber", ClientGroupingVersion.VersionNumber);
                    command.Parameters.AddWithValue("@VersionDate", ClientGroupingVersion.VersionDate);
                    returnValue = int.Parse(command.ExecuteScalar().ToString());
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Checks for a ClientGroupVersions row that matches both the grouping ID and the version
        /// number.
        /// </summary>
        public override bool ClientGroupingVersionExists(ClientGroupingForAdmin ClientGroup)
        {
            bool returnValue = false;
            using (var connection = GetSqlConnection())
            {
                var command = new SqlCommand("SELECT 'True' FROM ClientGroupVersions WHERE (ClientGroupingID = @ClientGroupID) AND (ClientGroupVersionNumber = @VersionNumber)", connection);
                // Only this command sets CommandTimeout, from the class's CommandTimeOut value;
                // the other commands shown keep the provider default.
                command.CommandTimeout = CommandTimeOut;

                command.Parameters.AddWithValue("@ClientGroupID", ClientGroup.ClientGroupingID);
                command.Parameters.AddWithValue("@VersionNumber", ClientGroup.Version.VersionNumber);

                // The query selects the literal 'True', so ExecuteScalar returns that string when
                // a row exists and null when none does.
                var result = command.ExecuteScalar();

                // For a match, Convert.ToBoolean turns "True" into true; the null check maps "no
                // row" to false.
                returnValue = result != null && Convert.ToBoolean(result);
            }

            return returnValue;
        }
        #endregion

        #region Discount Translation

        /// <summary>
        /// Keeps a connection open for the length of the static GetDiscountTranslationData call and
        /// then disposes it. Nothing is returned to the caller.
        /// </summary>
        public override void LoadDiscountsTranslations()
        {
            using (var connection = GetSqlConnection())
                RemoteDataAccessSQLStatic.GetDiscountTranslationData(connection);
        }
        #endregion

        #region ClientMaintainance
        /// <summary>
        /// Public entry point that owns the connection; the private overload runs the query on it.
        /// </summary>
        public override Clients GetClientBasicInfo(Guid clientID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                return GetClientBasicInfo(conn, clientID);
            }
        }

        /// <summary>
        /// Returns a Clients object whose ClientID is always the requested ID. ClientName and the
        /// two integration IDs are set only when a matching row exists and that column is not NULL.
        /// If no row matches, the object comes back with just ClientID set. Only the first row is
        /// read.
        /// </summary>
        private Clients GetClientBasicInfo(SqlConnection conn, Guid clientID)
        {
            Clients client = new Clients();
            client.ClientID = clientID;

            using (SqlCommand cmd = new SqlCommand("Select ClientName, IntegrationID, IntegrationID2 from Clients where ClientID = @clientID", conn))
            {
                cmd.Parameters.AddWithValue("@clientID", clientID);

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        if (reader[0] != DBNull.Value)
                        {
                            client.ClientName = reader.GetString(0);
                        }
                        if (reader[1] != DBNull.Value)
                        {
                            client.IntegrationID = reader.GetString(1);
                        }
                        if (reader[2] != DBNull.Value)
                        {
                            client.IntegrationID2 = reader.GetString(2);
                        }
                    }
                }
            }
            return client;
        }
        #endregion

        #region TestCenter
        /// <summary>
        /// Loads the baseline information of the test sessions
        /// </summary>
        /// <returns>List of Basecamp Test Result Basline data from database</returns>        
        public override BaseLineDataList GetBaseLineSessionInfo()
        {
            // Maps each row of the GetBaseLineInformation procedure to a BaseLineData, reading
            // columns by name rather than by ordinal.
            BaseLineDataList listBaseLineInfo = new BaseLineDataList();
            int iTestSessionId = -1;
            int iTestCaseId = -1;
            int iSummaryId = -1;
            int iPKSummaryId = -1;
            int iFirstPkVersion = -1;
            DateTime oTestSessionRunDateTime = DateTime.MinValue;

            var sSQL = "GetBaseLineInformation";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sSQL, conn)
                {
                    CommandType = CommandType.StoredProcedure,

                })
                {                    
                    var objReader = cmd.ExecuteReader();

                    while (objReader.Read())
                    {
                        // Every field is reset to its sentinel at the start of each row. A NULL
                        // column then yields -1 or DateTime.MinValue instead of the previous row's
                        // value.
                        iTestSessionId = -1; ;
                        iTestCaseId = -1;
                        iSummaryId = -1;
                        iPKSummaryId = -1;
                        iFirstPkVersion = -1;
                        oTestSessionRunDateTime = DateTime.MinValue;

                        if (objReader["RUNDATETIME"] != DBNull.Value)
                        {
                            // The value goes through ToString and is parsed with the current
                            // culture. If parsing fails, TryParse sets the out value to
                            // DateTime.MinValue.
                            DateTime.TryParse(objReader["RUNDATETIME"].ToString(), out oTestSessionRunDateTime);
                        }

                        if (objReader["ID"] != DBNull.Value)
                        {
                            // If parsing fails, int.TryParse sets the out value to 0. So the -1
                            // sentinel survives only for NULL, and a non-numeric value gives 0.
                            int.TryParse(objReader["ID"].ToString(), out iTestSessionId);
                        }

                        if (objReader["TestCaseID"] != DBNull.Value)
                        {
                            int.TryParse(objReader["TestCaseID"].ToString(), out iTestCaseId);
                        }

                        if (objReader["PKTestGroupID"] != DBNull.Value)
                        {
                            // PKTestGroupID ends up in TestGroupID and BaselineSessionID in
                            // BaseLineSessionID, carried through the iSummaryId and iPKSummaryId
                            // locals.
                            int.TryParse(objReader["PKTestGroupID"].ToString(), out iSummaryId);
                        }

                        if (objReader["BaselineSessionID"] != DBNull.Value)
                        {
                            int.TryParse(objReader["BaselineSessionID"].ToString(), out iPKSummaryId);
                        }

                        if (objReader["FirstPKVersion"] != DBNull.Value)
                        {
                            int.TryParse(objReader["FirstPKVersion"].ToString(), out iFirstPkVersion);
                        }

                        // SessionLabel falls back to an empty string for NULL. Otherwise the
                        // direct cast needs the column to be a string type.
                        var oBaseLine = new BaseLineData
                        {
                            TestSessionRunDateTime = oTestSessionRunDateTime,
                            TestSessionID = iTestSessionId,
                            SessionLabel = objReader["SessionLabel"] != DBNull.Value ? (string)objReader["SessionLabel"] : string.Empty,
                            TestCaseID = iTestCaseId,
                            TestGroupID = iSummaryId,
                            BaseLineSessionID = iPKSummaryId,
                            PKVersion = iFirstPkVersion
                        };

                        listBaseLineInfo.Add(oBaseLine);                        
                    }                    
                }
            }
            return listBaseLineInfo;
        }

        /// <summary>        
        /// </summary>        
        /// <returns> MDQ test case count </returns>
        public override Dictionary<string, int> GetTestCaseCount(params string[] sGroupIDs)
        {
            // Builds one SELECT per group string, joins them with UNION ALL, and maps each group
            // string to the count of PKTest rows whose PKTestGroupID is among its comma-separated
            // IDs. For groups "1,2" and "5", the parameters are @dKey0 = "1,2", @dKey0_0 = "1",
            // @dKey0_1 = "2", @dKey1 = "5" and @dKey1_0 = "5". The text ends in ( @dKey0_0,
            // @dKey0_1 ) UNION ALL ... in ( @dKey1_0 ), and the result has keys "1,2" and "5".
            StringBuilder strbuild = new StringBuilder();
            Dictionary<string, int> dicGroupTestCount = new Dictionary<string, int>();
            List<SqlParameter> groupParameters = new List<SqlParameter>();
            int iGroupIndex = 0;

            int iCount = -1;
            string sdKey = string.Empty;

            foreach (var sGroupID in sGroupIDs)
            {
                if (strbuild.Length > 0)
                {
                    strbuild.Append(" UNION ALL ");
                }

                // The whole group string is bound as @dKeyN and selected back as dKey, so each
                // count row carries the key it belongs to.
                string sKeyParameter = "@dKey" + iGroupIndex;
                groupParameters.Add(new SqlParameter(sKeyParameter, sGroupID));

                List<string> idParameterNames = new List<string>();
                // Zero-length entries are dropped and each ID is trimmed, so "1,,2 " yields
                // parameters for "1" and "2" only.
                string[] sIDs = sGroupID.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                for (int j = 0; j < sIDs.Length; j++)
                {
                    string sIDParameter = sKeyParameter + "_" + j;
                    groupParameters.Add(new SqlParameter(sIDParameter, sIDs[j].Trim()));
                    idParameterNames.Add(sIDParameter);
                }

                // The SQL text holds only parameter names; the ID values travel as parameters.
                strbuild.Append(string.Format("Select count(P.PKTestGroupID) as TestCaseCount, {0} as dKey from PKTest P where PKTestGroupID in ( {1} )", sKeyParameter, string.Join(", ", idParameterNames)));
                iGroupIndex++;
            }

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strbuild.ToString(), conn)
                {
                    CommandType = CommandType.Text
                })
                {
                    cmd.Parameters.AddRange(groupParameters.ToArray());

                    var objReader = cmd.ExecuteReader();

                    while (objReader.Read())
                    {
                        //to avoid no result found
                        if (objReader["TestCaseCount"] != DBNull.Value)
                        {
                            int.TryParse(objReader["TestCaseCount"].ToString(), out iCount);
                        }                        

                        if (objReader["dKey"] != DBNull.Value)
                        {
                            sdKey = objReader["dKey"].ToString();
                        }

                        // COUNT yields exactly one row per SELECT, so every group produces a row.
                        // If the same group string is passed twice, only the first count is kept.
                        if (!dicGroupTestCount.ContainsKey(sdKey))
                        {
                            dicGroupTestCount.Add(sdKey, iCount);
                        }
                    }
                }
            }

            return dicGroupTestCount;
        }

        public override void SetBaseLineSessionInfo(int iSessionID, string[] sIDs)
        {            
            string sIDSequence = string.Empty;
            string sIDJoin = string.Empty;
            // Binds each ID as @ID0, @ID1 and so on, then joins the names with commas into the IN
            // list. For {"10","11"} the text is UPDATE dbo.PKTEST SET BaseLineSessionID =
            // @SessionID WHERE PKTESTID in (@ID0,@ID1). With an empty array, Aggregate throws
            // InvalidOperationException before any connection is opened.
            List<SqlParameter> idParameters = sIDs.Select((sID, index) => new SqlParameter("@ID" + index, sID)).ToList();
            sIDSequence = idParameters.Select(p => p.ParameterName).Aggregate((s1, s2) => s1 + "," + s2);

            sIDJoin = string.Concat("UPDATE dbo.PKTEST SET BaseLineSessionID = @SessionID WHERE PKTESTID in (", sIDSequence, ")");

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sIDJoin.ToString(), conn)
                {
                    CommandType = CommandType.Text
                })
                {
                    // A session ID of -1 means no baseline. It is sent as NULL, which clears
                    // BaseLineSessionID on the listed rows.
                    if (iSessionID == -1)
                    {
                        cmd.Parameters.AddWithValue("@SessionID", DBNull.Value);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@SessionID", iSessionID);
                    }

                    cmd.Parameters.AddRange(idParameters.ToArray());
                    
                    cmd.ExecuteReader();
                }
            }
        }

        public override bool TestSessionClientResultsHasData()
        {
            // COUNT(1) over the whole table always returns a single row, and the method returns
            // true only when that count is above zero.
            string sAggregateSQL = "Select Count(1) as ROWCOUNTER from dbo.[PKTestSessionClientResults]";
            
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sAggregateSQL.ToString(), conn)
                {
                    CommandType = CommandType.Text
                })
                {
                    var objReader = cmd.ExecuteReader();
                    int iTotalRowCounter = -1;

                    while (objReader.Read())
                    {
                        // If the count text fails to parse, TryParse leaves 0, which also gives
                        // false.
                        int.TryParse(objReader["ROWCOUNTER"].ToString(), out iTotalRowCounter);
                    }

                    if (iTotalRowCounter > 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
#endregion
        #region QuotePrintHeader
        /// <summary>
        /// Returns the user's default print header, or null when no header is marked IsDefault = 1
        /// for that user. The WHERE conditions on UsersToQuotePrintHeaders drop rows that have no
        /// assignment, so that left join behaves like an inner join. Only the first matching row is
        /// used. RelatedUsers is left empty here, whereas GetQuotePrintHeaders fills it.
        /// </summary>
        public override QuotePrintHeader GetDefaultQuotePrintHeaderForUser(Guid userID)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                var strCommand = new System.Text.StringBuilder();
                strCommand.AppendLine("SELECT QPH.QuotePrintHeaderID,QPH.HeaderName,QPH.AddressInfo,QHI.ImageComp, UTQPH.IsDefault, UTQPH.AssignedBy, UTQPH.UserID, UTQPH.AssignedUserID, QPH.ImageHashCode ");
                strCommand.AppendLine("FROM QuotePrintHeaders QPH ");
                strCommand.AppendLine("LEFT JOIN QuoteHeaderImages QHI ON QPH.ImageHashCode = QHI.ImageHashCode ");
                strCommand.AppendLine("LEFT JOIN UsersToQuotePrintHeaders UTQPH ON QPH.QuotePrintHeaderID=UTQPH.QuotePrintHeaderID ");
                strCommand.AppendLine("WHERE UTQPH.UserID=@UserID ");
                strCommand.AppendLine("AND UTQPH.IsDefault = 1 ");

                using (SqlCommand cmd = new SqlCommand(strCommand.ToString(), conn))
                {
                    cmd.Parameters.AddWithValue("@UserID", userID.ToString());
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            QuotePrintHeader qph = new QuotePrintHeader();
                            // Columns are read by ordinals 0 to 8, so the SELECT list has to keep
                            // this order. GetQuotePrintHeaders uses the same mapping for its
                            // procedure's result.
                            if (!reader.IsDBNull(0))
                            {
                                qph.QuotePrintHeaderID = reader.GetGuid(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                qph.RealName = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                qph.FormattedAddressInfomation = reader.GetString(2);

                            }
                            if (!reader.IsDBNull(3))
                            {
                                // The image column is cast straight to byte[], so it has to come
                                // back as binary data.
                                qph.Logo = (byte[])reader[3];

                            }
                            if (!reader.IsDBNull(4))
                            {
                                qph.Default = reader.GetBoolean(4) ;
                            }
                            if (!reader.IsDBNull(5))
                            {
                                // AssignedBy is read with GetInt16, so the column has to be
                                // smallint; for any other type, GetInt16 throws
                                // InvalidCastException.
                                qph.AssignedBy = (int)reader.GetInt16(5);
                            }
                            if (!reader.IsDBNull(6))
                            {
                                qph.UserID = reader.GetGuid(6);
                            }

                            if (!reader.IsDBNull(7))
                            {
                                qph.AssignedUserID = reader.GetGuid(7);
                            }
                            if (!reader.IsDBNull(8))
                            {
                                qph.LogoID = reader.GetString(8);
                            }
                            qph.RelatedUsers = new List<Guid>();
                            return qph;
                        }

                    }
                }
            }
            return null;
        }
        /// <summary>
        /// Loads headers in two passes on one connection. First every row from
        /// LoadQuotePrintHeaders is mapped; then LoadUsersTOQuotePrintHeaders runs once per header
        /// to fill its RelatedUsers. N headers therefore cost N + 1 procedure calls.
        /// IncludeAssignedHeader goes to the procedure unchanged.
        /// </summary>
        public override QuotePrintHeaderList GetQuotePrintHeaders(Guid UserID, bool IncludeAssignedHeader)
        {
            QuotePrintHeaderList lstQuotePrintHeader = new QuotePrintHeaderList();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("dbo.LoadQuotePrintHeaders", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@UserID", UserID.ToString());
                    cmd.Parameters.AddWithValue("@IncludeAssignedHeader", IncludeAssignedHeader);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            QuotePrintHeader qph = new QuotePrintHeader();
                            if (!reader.IsDBNull(0))
                            {
                                qph.QuotePrintHeaderID = reader.GetGuid(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                qph.RealName = reader.GetString(1);
                            }
                            if (!reader.IsDBNull(2))
                            {
                                qph.FormattedAddressInfomation = reader.GetString(2);
                            }
                            if (!reader.IsDBNull(3))
                            {
                                qph.Logo = (byte[])reader[3];
                            }
                            if (!reader.IsDBNull(4))
                            {
                                qph.Default = reader.GetBoolean(4);
                            }
                            if (!reader.IsDBNull(5))
                            {
                                qph.AssignedBy = (int)reader.GetInt16(5);
                            }
                            if (!reader.IsDBNull(6))
                            {
                                qph.UserID = reader.GetGuid(6);
                            }

                            if (!reader.IsDBNull(7))
                            {
                                qph.AssignedUserID = reader.GetGuid(7);
                            }
                            if (!reader.IsDBNull(8))
                            {
                                qph.LogoID = reader.GetString(8);
                            }
                            // RelatedUsers starts as an empty list so that the second pass can add
                            // to it.
                            qph.RelatedUsers = new List<Guid>();
                            lstQuotePrintHeader.Add(qph);
                        }
                        // The reader is closed before the second pass, because that pass runs its
                        // commands on the same connection, which cannot hold two open readers
                        // without MARS.
                        reader.Close();
                    }
                }
                #region Load Users To QuotePrintHeaders
                foreach (var quotePrintHeader in lstQuotePrintHeader)
                {
                    using (SqlCommand cmd = new SqlCommand("dbo.LoadUsersTOQuotePrintHeaders", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@QuotePrintHeaderID", quotePrintHeader.QuotePrintHeaderID.ToString());
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // NULL user IDs are skipped. Any duplicates the procedure returns
                                // are added as they are.
                                if (!reader.IsDBNull(0))
                                {
                                    Guid rUserID = reader.GetGuid(0);
                                    quotePrintHeader.RelatedUsers.Add(rUserID);
                                }
                            }
                            reader.Close();
                        }
                    }
                }
                #endregion
            }
            return lstQuotePrintHeader;
        }
        #endregion
    }
    #endregion
}
