/*
 * Implements SQL Server data access for several features: quote print headers with their logos and
 * user links, client-grouping change history, product-tree publish versions, image locations and
 * highest PK versions, live-pricing update results, external quote data, client
 * shipping-completion report assignments, and shipping calendars. Every method gets its own
 * connection from GetSqlConnection, runs parameterised text SQL or a named stored procedure, and
 * disposes the connection inside a using block before it returns. No state is kept between calls.
 * Readers map rows into dictionaries or domain objects and mostly skip rows whose needed columns
 * are NULL. Only SaveShippingCalendar wraps its work in a TransactionScope; the other
 * multi-statement methods run their commands one after another on one connection.
 */
using System;
using System.Data.SqlClient;
using TormeVex;
using ZALDETIA.IDataAccess;
using System.Data;
using System.Text;
using System.Collections.Generic;
using System.Transactions;
using ZALDETIA.UpdatePKBusinessLogic;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region QuotePrintHeader

        /// <summary>
        /// Writes each header according to its Action. Added and Modified run the same sequence:
        /// unlink the header's own user, unlink users missing from RelatedUsers, upsert the header
        /// row, upsert the logo image when present, then re-link every related user through a
        /// stored procedure. Deleted calls dbo.DeleteQuotePrintHeader. Headers with any other
        /// Action are passed over.
        /// </summary>
        public override void SaveQuotePrintHeaders(QuotePrintHeaderList QuotePrintHeaders)
        {
            // A null or empty list returns before any connection is requested.
            if (QuotePrintHeaders == null || QuotePrintHeaders.Count <= 0) return;
            // Connect to the database.
            using (SqlConnection oConnection = this.GetSqlConnection())
            {
                // Save quote print headers.
                foreach (TormeVex.QuotePrintHeader QuotePrintHeader in QuotePrintHeaders)
                {
                    // Added and Modified share one path, because the SQL below inserts or updates
                    // depending on whether the header row already exists.
                    if (QuotePrintHeader.Action == QuotePrintHeaderAction.Added ||
                        QuotePrintHeader.Action == QuotePrintHeaderAction.Modified)
                    {
                        // Delete the QuotePrintHeader from all QuotePrintHeaders.
                        using (SqlCommand cmdCollection = new SqlCommand("DELETE FROM UsersToQuotePrintHeaders WHERE QuotePrintHeaderID=@QuotePrintHeaderID AND UserID=@UserID", oConnection))
                        {
                            // Removing the owner's own link first lets the per-user loop at the
                            // end add it back with fresh AssignedBy and default flags when the
                            // owner is still in RelatedUsers.
                            cmdCollection.CommandType = CommandType.Text;
                            cmdCollection.Parameters.AddWithValue("@UserID", QuotePrintHeader.UserID);
                            cmdCollection.Parameters.AddWithValue("@QuotePrintHeaderID", QuotePrintHeader.QuotePrintHeaderID);
                            cmdCollection.ExecuteNonQuery();
                        }
                        // For deletion delete cotent of QuotePrintHeader which is not related to any user.
                        StringBuilder sbMultiHeaderDeletionList = new StringBuilder();
                        // The statement is built as text because the number of related users
                        // varies. With two users it becomes "DELETE ... WHERE UserID NOT IN
                        // (@RelatedUser0,@RelatedUser1) AND
                        // QuotePrintHeaderID=@QuotePrintHeaderID".
                        sbMultiHeaderDeletionList.Append("DELETE FROM UsersToQuotePrintHeaders WHERE UserID NOT IN (");
                        // For this you would need to delete all other assignments to users.
                        int relatedUserIndex = 0;
                        foreach (Guid UserID in QuotePrintHeader.RelatedUsers)
                        {
                            // Only placeholder names go into the SQL text. The Guid values are
                            // bound as parameters later, under the same names.
                            sbMultiHeaderDeletionList.AppendFormat("@RelatedUser{0},", relatedUserIndex++);
                        }
                        // Drops the trailing comma left by the loop, so
                        // "@RelatedUser0,@RelatedUser1," becomes "@RelatedUser0,@RelatedUser1".
                        if (QuotePrintHeader.RelatedUsers.Count > 0)
                            sbMultiHeaderDeletionList.Remove(sbMultiHeaderDeletionList.Length - 1, 1);
                        else
                            // With no related users an empty subquery keeps the list valid, so every link of the header is removed.
                            sbMultiHeaderDeletionList.Append("SELECT NULL WHERE 1=0");
                        // The header filter limits the deletion to this header's links, leaving
                        // links of other headers untouched.
                        sbMultiHeaderDeletionList.Append(") AND QuotePrintHeaderID=@QuotePrintHeaderID");
                        // Establish the multBrand deletion list.
                        using (SqlCommand cmdCollection = new SqlCommand(sbMultiHeaderDeletionList.ToString(), oConnection))
                        {
                            cmdCollection.CommandType = CommandType.Text;
                            cmdCollection.Parameters.AddWithValue("@QuotePrintHeaderID", QuotePrintHeader.QuotePrintHeaderID);
                            // The counter restarts at zero so the bound parameter names match the
                            // placeholders already written into the SQL text.
                            relatedUserIndex = 0;
                            foreach (Guid UserID in QuotePrintHeader.RelatedUsers)
                            {
                                cmdCollection.Parameters.AddWithValue("@RelatedUser" + relatedUserIndex++, UserID);
                            }
                            cmdCollection.ExecuteNonQuery();
                        }
                        // Save the QuotePrintHeader in the master list.
                        using (SqlCommand cmdCollection = new SqlCommand(@"IF NOT EXISTS(SELECT * FROM QuotePrintHeaders WHERE QuotePrintHeaderID=@QuotePrintHeaderID)
		                                                BEGIN
			                                                INSERT INTO QuotePrintHeaders(QuotePrintHeaderID, HeaderName, AddressInfo, ImageHashCode) 
			                                                VALUES(@QuotePrintHeaderID, @HeaderName, @AddressInfo, @ImageHashCode);
		                                                END
	                                                ELSE
		                                                BEGIN
			                                                UPDATE QuotePrintHeaders SET HeaderName=@HeaderName, AddressInfo=@AddressInfo, ImageHashCode=@ImageHashCode
                                                            WHERE QuotePrintHeaderID=@QuotePrintHeaderID;
		                                                END", oConnection))
                        {
                            // The @UserID parameter is bound here, but the upsert text below never
                            // references it.
                            cmdCollection.CommandType = CommandType.Text;
                            cmdCollection.Parameters.AddWithValue("@UserID", QuotePrintHeader.UserID);
                            cmdCollection.Parameters.AddWithValue("@QuotePrintHeaderID", QuotePrintHeader.QuotePrintHeaderID);
                            cmdCollection.Parameters.AddWithValue("@HeaderName", QuotePrintHeader.RealName);
                            cmdCollection.Parameters.AddWithValue("@AddressInfo", QuotePrintHeader.FormattedAddressInfomation);
                            // A header without a logo stores NULL as its image key, and the image
                            // upsert below is skipped for it.
                            if (QuotePrintHeader.Logo != null)
                                cmdCollection.Parameters.AddWithValue("@ImageHashCode", QuotePrintHeader.LogoID);
                            else
                                cmdCollection.Parameters.AddWithValue("@ImageHashCode", DBNull.Value);

                            // The header row is written before the image and the user links, so
                            // those later steps can refer to an existing QuotePrintHeaderID.
                            cmdCollection.ExecuteNonQuery();
                        }
                        //If there is logo save it.
                        if (QuotePrintHeader.Logo != null)
                        {
                            // Save QuotePrintHeader image.
                            using (SqlCommand cmdCollection = new SqlCommand(@"IF NOT EXISTS(SELECT * FROM QuoteHeaderImages WHERE ImageHashCode=@ImageHashCode)
		                                            BEGIN
			                                            IF (@ImageHashCode IS NOT NULL)
				                                            BEGIN
					                                            INSERT INTO QuoteHeaderImages(ImageHashCode, ImageComp) 
					                                            VALUES(@ImageHashCode, @ImageComp);
				                                            END
		                                            END
	                                            ELSE
		                                            BEGIN
			                                            UPDATE QuoteHeaderImages SET ImageComp = @ImageComp WHERE ImageHashCode=@ImageHashCode;
		                                            END", oConnection))
                            {
                                // Images are keyed by LogoID. If an image with that key already
                                // exists, its bytes are overwritten instead of a second row being
                                // added.
                                cmdCollection.CommandType = CommandType.Text;
                                cmdCollection.Parameters.AddWithValue("@ImageHashCode", QuotePrintHeader.LogoID);
                                cmdCollection.Parameters.AddWithValue("@ImageComp", QuotePrintHeader.Logo);
                                cmdCollection.ExecuteNonQuery();
                            }
                        }
                        // Save related users.
                        foreach (Guid UserID in QuotePrintHeader.RelatedUsers)
                        {
                            // Save QuotePrintHeader to table as well.
                            using (SqlCommand cmd = new SqlCommand("dbo.SaveUsersToQuotePrintHeaders", oConnection))
                            {
                                // The procedure runs once per related user, with flags worked out
                                // per user.
                                cmd.CommandType = CommandType.StoredProcedure;
                                cmd.Parameters.AddWithValue("@UserID", UserID);
                                cmd.Parameters.AddWithValue("@QuotePrintHeaderID", QuotePrintHeader.QuotePrintHeaderID);
                                // AssignedBy is 0 when this user is the header's AssignedUserID
                                // and 1 for every other user.
                                cmd.Parameters.AddWithValue("@AssignedBy", UserID == QuotePrintHeader.AssignedUserID ? 0 : 1);
                                cmd.Parameters.AddWithValue("@AssignedUserID", QuotePrintHeader.AssignedUserID);
                                // Evaluates to true only for the header's own UserID while Default
                                // is set. Every other user, or the owner with Default false, gets
                                // false.
                                cmd.Parameters.AddWithValue("@IsDefault", UserID == QuotePrintHeader.UserID && QuotePrintHeader.Default ? QuotePrintHeader.Default : false);
                                // Only the owner's row is flagged to change its default setting.
                                // For other users ChangeDefault is false, so their own default
                                // choice is passed as unchanged.
                                cmd.Parameters.AddWithValue("@ChangeDefault", UserID == QuotePrintHeader.UserID);
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                    // If QuotePrintHeader action is delete, then remove the QuotePrintHeader.
                    if (QuotePrintHeader.Action == QuotePrintHeaderAction.Deleted)
                    {
                        // Deletion is left entirely to the stored procedure, which receives both
                        // the requesting user and the header ID.
                        using (SqlCommand cmd = new SqlCommand("dbo.DeleteQuotePrintHeader", oConnection))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@UserID", QuotePrintHeader.UserID);
                            cmd.Parameters.AddWithValue("@QuotePrintHeaderID", QuotePrintHeader.QuotePrintHeaderID);
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
            }
        }

        // Check if the Given QuotePrintHeader exist
        public override bool IsQuotePrintHeaderExist(string HeaderName)
        {
            // COUNT returns the number of headers with this exact name. How strings match, for
            // example in case, follows the column's collation.
            const string sql = @"SELECT Count(HeaderName) FROM QuotePrintHeaders WHERE HeaderName=@HeaderName";

            // The method opens and closes its own connection for a single scalar query.
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@HeaderName", HeaderName);
                    // COUNT gives an int, so the direct cast matches its type. Any count of one or
                    // more, including duplicates of the same name, is reported as true.
                    if ((int)cmd.ExecuteScalar() > 0)
                    {
                        return true;
                    }
                }
            }
            // Reached when the count is zero.
            return false;
        }
        #endregion
        #region Client Grouping
        /// <summary>
        /// Reads three single-value rows in one round trip: the user's last viewed change number,
        /// the highest history ID, and the total history row count. It reports whether newer
        /// changes exist than the user has seen.
        /// </summary>
        public override bool UserHasNewRecordsToView(Guid UserID, out int LastChngRecordViewed, out int TotalNumberOfChanges, out int LatestChange)
        {
            // Out values start at zero, so a row that is missing or not numeric, such as a NULL
            // max on an empty history table, leaves its value at 0.
            LastChngRecordViewed = 0;
            TotalNumberOfChanges = 0;
            LatestChange = 0;

            // Each UNION ALL branch returns one value in the same single column. The reader tells
            // the values apart by row position alone, because the column aliases are lost in the
            // union.
            const string sqlText = @"SELECT LastClientGrpChngViewed FROM Users
                                WHERE UserID=@UserID
                                UNION ALL
                                Select max(ID) as LatestChange from ClientGroupingHistory
                                UNION All
                                Select count(*) as TotalNumberOfChanges from ClientGroupingHistory";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sqlText, conn))
                {
                    // Only the first branch is filtered by user. The two history aggregates cover
                    // the whole table.
                    cmd.Parameters.AddWithValue("@UserID", UserID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        // The row index selects which out value a row fills: 0 for last viewed, 1
                        // for latest change and 2 for total.
                        int iRow = 0;
                        while (rdr.Read())
                        {
                            int iChng; //LastClientGrpChngViewed  row 1
                            // Going through ToString and TryParse turns a NULL (an empty string
                            // after ToString) into "not set" without throwing.
                            if (iRow == 0 && int.TryParse(rdr[0].ToString(), out iChng))
                            {
                                LastChngRecordViewed = iChng;
                            }

                            int iChngLatest; //max row 2
                            if (iRow == 1 && int.TryParse(rdr[0].ToString(), out iChngLatest))
                            {
                                LatestChange = iChngLatest;
                            }

                            int iChngTotal; //count row 3
                            if (iRow == 2 && int.TryParse(rdr[0].ToString(), out iChngTotal))
                            {
                                TotalNumberOfChanges = iChngTotal;
                            }
                            // The index is advanced after every row, whether or not its value
                            // parsed, so the later positions stay aligned.
                            iRow++;
                        }
                    }
                }
            }
            // For example, last viewed 5 and latest ID 8 gives true. A user who has seen ID 8 gets
            // false, and so does an empty history, because 0 is not less than 0.
            return LastChngRecordViewed < LatestChange;
        }
        /// <summary>
        /// Returns one page of history entries, newest first, as numbered by ROW_NUMBER over
        /// descending ID.
        /// </summary>
        public override ClientGroupingChangeLogList GetClientGroupingHistoryData(int iFromRow, int iToRow)
        {
            ClientGroupingChangeLogList ChngList = new ClientGroupingChangeLogList();

            // The leading semicolon ends any previous statement, which T-SQL requires before a
            // WITH common table expression. BETWEEN is inclusive, so FromRow 1 and EndRow 20
            // returns the 20 newest entries.
            const string sqlText = @"; WITH NumberedClientGroupingHistory AS
                (
                    SELECT *, ROW_NUMBER() OVER (ORDER BY ID desc) AS RowNumber
                    FROM ClientGroupingHistory
                )
                SELECT * FROM NumberedClientGroupingHistory WHERE RowNumber BETWEEN @FromRow AND @EndRow";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sqlText, conn))
                {
                    // Row numbers are 1-based. A FromRow greater than EndRow returns no rows and
                    // therefore an empty list.
                    cmd.Parameters.AddWithValue("@FromRow", iFromRow);
                    cmd.Parameters.AddWithValue("@EndRow", iToRow);

                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            ClientGroupingChangeLog oChngLog = new ClientGroupingChangeLog();
                            // A fresh user-details object is made for each row and attached only
                            // when the row has a UserID.
                            ClientGroupingChangeUserDetails oUserDetails = new ClientGroupingChangeUserDetails();

                            if (rdr["ID"] != null)
                            {
                                int iChangeNo;
                                // The ID column goes through ToString and TryParse. A value that
                                // does not parse leaves the log's ID at its default.
                                if (int.TryParse(rdr["ID"].ToString(), out iChangeNo))
                                {
                                    oChngLog.ID = iChangeNo;
                                }
                            }
                            DateTime changeDate;
                            // A NULL or unparseable date leaves changeDate at DateTime.MinValue,
                            // which the next check treats as "no date" and does not assign.
                            DateTime.TryParse(rdr["ChangeDateTime"].ToString(), out changeDate);
                            if (!changeDate.Equals(DateTime.MinValue))
                            {
                                oChngLog.ChangeDateTime = changeDate;
                            }
                            if (rdr["ClientGroupingID"] != DBNull.Value)
                            {
                                // The Guid is rebuilt from the column's string form. A non-NULL
                                // value that is not a valid Guid string throws and stops the whole
                                // read.
                                oChngLog.GroupID = new Guid(rdr["ClientGroupingID"].ToString());
                            }
                            if (rdr["UserID"] != DBNull.Value)
                            {
                                oUserDetails.UserID = new Guid(rdr["UserID"].ToString());
                                oChngLog.User = oUserDetails;
                            }
                            if (rdr["Action"] != DBNull.Value)
                            {
                                // Enum.Parse accepts either the enum member name or its numeric
                                // string. A value that matches neither throws.
                                oChngLog.ChangedAction = (ChangeActionBy)Enum.Parse(typeof(ChangeActionBy), rdr["Action"].ToString());
                            }
                            if (rdr["ChangeXml"] != DBNull.Value)
                            {
                                // The stored XML is handed to the log object to fill in the change
                                // details.
                                oChngLog.LoadXml(rdr["ChangeXml"].ToString());
                            }
                            // Every row read is added, even when some of its columns were NULL and
                            // left at their defaults.
                            ChngList.Add(oChngLog);
                        }
                    }
                }
            }
            return ChngList;
        }

        /// <summary>
        /// Records the change number the user has now seen. UserHasNewRecordsToView compares this
        /// number with the highest history ID.
        /// </summary>
        public override void UpdateGroupChangedLogViewed(int GrpChangeNumber, System.Guid gUserID)
        {
            const string sqlText = @"UPDATE USERS SET LastClientGrpChngViewed = @ChangeNumberViewed
                                    WHERE UserID=@UserID";
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sqlText, conn))
                {
                    // The parameters are typed explicitly as Int and UniqueIdentifier instead of
                    // being inferred from the values.
                    cmd.Parameters.Add("@ChangeNumberViewed", SqlDbType.Int).Value = GrpChangeNumber;
                    cmd.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = gUserID;
                    // Any result of the update is ignored; a UserID with no row simply changes
                    // nothing.
                    cmd.ExecuteScalar();
                }
            }
        }

        /// <summary>
        /// Appends one history row stamped with the server's GETDATE(). The log's own ID and date
        /// are not written, because ID is an identity column and the time comes from the server.
        /// </summary>
        public override bool SaveClientGroupingChangeLog(ClientGroupingChangeLog oChangeLog, ChangeActionBy oChangeActionBy)
        {
            //Must not save same row twice - identity is primary key.
            StringBuilder sb = new StringBuilder();
            // The statement is a single fixed INSERT, so each call adds exactly one row.
            sb.Append(@"INSERT INTO ClientGroupingHistory (ClientGroupingID, UserID, ChangedateTime, ChangeXml, Action) VALUES ( @CLIENTGROUPINGID, @USER,GETDATE(),@ChangeXML, @Action)");

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(sb.ToString(), conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ClientGroupingID", oChangeLog.GroupID);
                    // User must not be null, since its UserID is read directly.
                    cmd.Parameters.AddWithValue("@USER", oChangeLog.User.UserID);
                    cmd.Parameters.AddWithValue("@ChangeXml", oChangeLog.GetXml());
                    // The action parameter is passed separately from the log object, and it is
                    // this value that is stored.
                    cmd.Parameters.AddWithValue("@Action", oChangeActionBy);

                    cmd.ExecuteScalar();
                }
            }
            // True is returned whenever no exception is thrown. A failing insert surfaces as an
            // exception, not as false.
            return true;
        }


        #endregion
        #region Product Tree identifiers

        /// <summary>
        /// Returns the publish version that the stored procedure reports for a brand and PK
        /// version.
        /// </summary>
        public override int GetPublishVersion(int brandID, int pkVersion)
        {
            // -1 is the result when the procedure returns no rows or only NULL versions.
            int result = -1;
            using (SqlConnection conn = this.GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("GetPublishVersion", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new System.Data.SqlClient.SqlParameter("@BrandID", brandID));
                    cmd.Parameters.Add(new System.Data.SqlClient.SqlParameter("@PKVersion", pkVersion));
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        // All rows are read, and each non-NULL version overwrites the last, so
                        // with several rows the final one wins.
                        while (dr.Read())
                        {
                            if (dr["PublishVersion"] != DBNull.Value)
                            {
                                result = (int)dr["PublishVersion"];
                            }
                        }
                    }
                }
            }

            //Return a value indicating the success of retreiving the data.
            return result;
        }

        #endregion

        #region Product Tree images

        /// <summary>
        /// Maps brand IDs to product-tree image locations. Brands whose location is NULL are left
        /// out of the result.
        /// </summary>
        public override Dictionary<int, string> GetProductTreeImageLocation(List<int> brandIDs)
        {
            Dictionary<int, string> returnDic = new Dictionary<int, string>();

            // A null or empty list returns an empty dictionary without touching the database.
            if (brandIDs != null && brandIDs.Count > 0)
            {
                string sBrands = "";
                foreach (int brand in brandIDs)
                {
                    // Builds a comma-separated list from the integers. Because only integers are
                    // formatted, the text holds nothing but digits, minus signs and commas.
                    sBrands += brand.ToString() + ",";
                }
                // Cuts the final comma, so [3, 7] becomes "3,7".
                sBrands = sBrands.Substring(0, sBrands.Length - 1);

                using (SqlConnection conn = this.GetSqlConnection())
                using (SqlCommand cmd = new SqlCommand("GetProductTreeImageLocation", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    // The whole list goes to the procedure as one string parameter, and the
                    // procedure splits it.
                    cmd.Parameters.Add(new System.Data.SqlClient.SqlParameter("@BrandIDs", sBrands));
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            if (dr["ProductTreeImageLocation"] != DBNull.Value)
                            {
                                // Dictionary.Add throws if the procedure returns the same BrandID
                                // twice.
                                returnDic.Add((int)dr["BrandID"], (string)dr["ProductTreeImageLocation"]);
                            }
                        }
                    }
                }
            }

            return returnDic;
        }

        #endregion

        #region Product Tree retrieval

        /// <summary>
        /// Returns brand ID to PK version pairs chosen by the stored procedure from the given
        /// brands, with numberOfBrands passed through to it.
        /// </summary>
        public override Dictionary<int, int> GetBrandByHighestPKVersion(List<int> brandIDs, int numberOfBrands)
        {
            Dictionary<int, int> returnDic = new Dictionary<int, int>();

            // A null or empty list returns an empty dictionary and makes no database call.
            if (brandIDs != null && brandIDs.Count > 0)
            {
                string sBrands = "";
                foreach (int brand in brandIDs)
                {
                    sBrands += brand.ToString() + ",";
                }
                // Removes the trailing comma, so [1, 2, 5] is sent as "1,2,5".
                sBrands = sBrands.Substring(0, sBrands.Length - 1);

                using (SqlConnection conn = this.GetSqlConnection())
                using (SqlCommand cmd = new SqlCommand("GetBrandByHighestPKVersion", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new System.Data.SqlClient.SqlParameter("@BrandIDs", sBrands));
                    cmd.Parameters.Add(new System.Data.SqlClient.SqlParameter("@NumberOfBrands", numberOfBrands));
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // A row is kept only when both columns are non-NULL. A duplicate
                            // BrandID makes Add throw.
                            if ((dr["BrandID"] != DBNull.Value) && (dr["PKVersion"] != DBNull.Value))
                            {
                                returnDic.Add((int)dr["BrandID"], (int)dr["PKVersion"]);
                            }
                        }
                    }
                }
            }

            return returnDic;
        }

        #endregion

        #region Live pricing updates
        /// <summary>
        /// Stores one line-item master's update result as a binary value, using the serialization
        /// returned by GetSerialization after it passes through Zip.ZipData.
        /// </summary>
        public override void SaveLineItemMasterUpdatePKResult(Guid lineItemMasterID, UpdatePKResult updateResult, DateTime? generationTime = null)
        {
            using (SqlConnection connection = this.GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand("SaveUpdatePKResultsForLIM", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    // The serialized result is converted to bytes before binding, so the stored
                    // value is exactly what Zip.ZipData returns.
                    byte[] serializedData = Zip.ZipData(updateResult.GetSerialization());

                    command.Parameters.AddWithValue("@LIMID", lineItemMasterID);
                    command.Parameters.AddWithValue("@Result", serializedData);

                    // Without a generation time the @GenerationTime parameter is left out of the
                    // call altogether, not sent as NULL.
                    if (generationTime.HasValue)
                    {
                        command.Parameters.AddWithValue("@GenerationTime", generationTime.Value);
                    }

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Opens a connection and hands it to the static helper, which builds the result. The
        /// connection is disposed here once the helper returns.
        /// </summary>
        public override UpdatePKResultDictionary GetUpdatePKResultsForQuote(Guid QuoteID)
        {
            UpdatePKResultDictionary returnValues = new UpdatePKResultDictionary();

            using (SqlConnection connection = this.GetSqlConnection())
            {
                // The empty dictionary created above is replaced by the helper's result.
                returnValues = RemoteDataAccessSQLStatic.GetUpdatePKResultsForQuote(QuoteID, connection);
            }

            return returnValues;
        }

        /// <summary>
        /// Sets or clears the viewed flag for one line-item master through the static helper, on a
        /// connection this method owns and disposes.
        /// </summary>
        public override void MarkLineItemMasterUpdatePKResultAsViewed(Guid LineItemMasterID, bool Viewed)
        {
            using (SqlConnection connection = this.GetSqlConnection())
            {
                RemoteDataAccessSQLStatic.MarkLineItemMasterUpdatePKResultAsViewed(LineItemMasterID, Viewed, connection);
            }
        }
        #endregion

        #region External quote data
        /// <summary>
        /// Returns the stored external data for a quote as a string, or an empty string when there
        /// is no row or the column is NULL.
        /// </summary>
        public override string GetExternalQuoteData(Guid QuoteID)
        {
            string returnValue = String.Empty;

            //Read in the field, if it exists, and decompress it.
            using (SqlConnection connection = this.GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand("GetExternalQuoteData", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    // The parameter is named without the @ prefix and is matched against the
                    // procedure's QuoteID parameter.
                    command.Parameters.AddWithValue("QuoteID", QuoteID);

                    using (SqlDataReader dr = command.ExecuteReader())
                    {
                        // Only the first row is read. Any further rows are ignored.
                        if (dr.Read())
                        {
                            if (dr["ExternalQuoteDataComp"] != DBNull.Value)
                            {
                                // The column must hold bytes. Zip.UnZipData turns them back into
                                // the returned string.
                                returnValue = Zip.UnZipData((byte[])dr["ExternalQuoteDataComp"]);
                            }
                        }
                    }
                }
            }

            return returnValue;
        }
        #endregion

        #region Shipping Completion reports

        /// <summary>
        /// Lists report IDs and names from SchedulerActiveReports for one fixed report type, sorted
        /// by name in the query.
        /// </summary>
        public override Dictionary<int, string> GetAllMPShippingCompletionReports()
        {
            Dictionary<int, string> dic = new Dictionary<int, string>();

            using (SqlConnection connection = this.GetSqlConnection())
            using (SqlCommand cmd = new SqlCommand("SELECT ReportID, Name FROM SchedulerActiveReports WHERE ReportType = 40 ORDER BY Name", connection))
            using (SqlDataReader dr = cmd.ExecuteReader())
            {
                while (dr.Read())
                {
                    // A row is skipped if either column is NULL.
                    if (dr["ReportID"] != DBNull.Value &&
                        dr["Name"] != DBNull.Value)
                    {
                        // A repeated ReportID would make Add throw.
                        dic.Add((int)(dr["ReportID"]), dr["Name"].ToString());
                    }
                }
            }
            return dic;
        }

        /// <summary>
        /// Keeps at most one report assignment per client, read from its first row. A negative
        /// report ID deletes the client's assignment. Otherwise an existing row is updated if the
        /// report or fax flag differs, and a new row is inserted if none exists.
        /// </summary>
        public override bool UpdateClientsToMPShippingCompletionReport(Guid clientID, int shippingCompletionReportID, bool sendByFax)
        {
            // The fax flag is written as 1 or 0, not as a bool.
            int intFax = sendByFax ? 1 : 0;
            bool returnValue = false;

            using (SqlConnection connection = this.GetSqlConnection())
            {
                // Any negative report ID, not just -1, means "no report". -1 is also what
                // GetShippingCompletionReportForClient returns when nothing is assigned.
                if (shippingCompletionReportID < 0)
                {
                    string deleteSQL = "DELETE FROM ClientsToMPShippingCompletionReport WHERE ClientID = @ClientID";
                    using (SqlCommand cmd = new SqlCommand(deleteSQL, connection))
                    {
                        cmd.Parameters.AddWithValue("@ClientID", clientID);
                        cmd.ExecuteNonQuery();
                        returnValue = true;
                    }
                }
                else
                {
                    string selectSQL = "SELECT * FROM ClientsToMPShippingCompletionReport WHERE ClientID = @ClientID";
                    DataSet ds = null;

                    using (SqlCommand selectCommand = new SqlCommand(selectSQL, connection))
                    {
                        selectCommand.Parameters.AddWithValue("@ClientID", clientID);
                        // The existing rows are loaded into a DataSet, and the decision below uses
                        // only the first one.
                        SqlDataAdapter da = new SqlDataAdapter(selectCommand);

                        ds = new DataSet();
                        da.Fill(ds);
                    }

                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        bool updateFax = false;
                        DataRow dr = ds.Tables[0].Rows[0];
                        // When either stored column is NULL nothing is written and returnValue
                        // stays false. This is the only path that returns false without an
                        // exception.
                        if (dr["ShippingCompletionReportID"] != DBNull.Value && dr["SendCompletionReportBy"] != DBNull.Value)
                        {
                            int intReport = System.Convert.ToInt32(dr["ShippingCompletionReportID"].ToString());
                            updateFax = System.Convert.ToBoolean(dr["SendCompletionReportBy"].ToString());
                            // For example, a stored (5, fax false) and a call with (5, false)
                            // changes nothing but still returns true, while (6, false) or (5,
                            // true) runs the update.
                            if (intReport != shippingCompletionReportID || updateFax != sendByFax)
                            {
                                string updateSQL = "UPDATE ClientsToMPShippingCompletionReport SET " +
                                                   "ShippingCompletionReportID = @ShippingCompletionReportID, " +
                                                   "SendCompletionReportBy = @SendCompletionReportBy " +
                                                   "WHERE ClientID = @ClientID";
                                using (SqlCommand updateCommand = new SqlCommand(updateSQL, connection))
                                {
                                    updateCommand.Parameters.AddWithValue("@ShippingCompletionReportID", shippingCompletionReportID);
                                    updateCommand.Parameters.AddWithValue("@SendCompletionReportBy", intFax);
                                    updateCommand.Parameters.AddWithValue("@ClientID", clientID);
                                    updateCommand.ExecuteNonQuery();
                                    returnValue = true;
                                }
                            }
                            else
                            {
                                // Values that already match count as success, with no write.
                                returnValue = true;
                            }
                        }
                    } 
                    else
                    {
                        // The INSERT has no column list, so the values must follow the table's
                        // column order: ClientID, ShippingCompletionReportID,
                        // SendCompletionReportBy.
                        string insertSQL = "INSERT INTO ClientsToMPShippingCompletionReport VALUES(" +
                                            "@ClientID, @ShippingCompletionReportID, " +
                                            "@SendCompletionReportBy)";
                        using (SqlCommand cmd = new SqlCommand(insertSQL, connection))
                        {
                            cmd.Parameters.AddWithValue("@ClientID", clientID);
                            cmd.Parameters.AddWithValue("@ShippingCompletionReportID", shippingCompletionReportID);
                            cmd.Parameters.AddWithValue("@SendCompletionReportBy", intFax);
                            cmd.ExecuteNonQuery();
                            returnValue = true;
                        }
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Returns the client's report ID with its fax flag through the out parameter. It gives -1
        /// and false when no row exists or either column is NULL.
        /// </summary>
        public override int GetShippingCompletionReportForClient(Guid clientID, out bool sendByFax)
        {
            int intShippingCompletionReportID = -1;
            sendByFax = false;

            using (SqlConnection connection = this.GetSqlConnection())
            {
                string sql = "SELECT * FROM ClientsToMPShippingCompletionReport WHERE ClientID = @ClientID";

                using (SqlCommand cmd = new SqlCommand(sql, connection))
                {
                    cmd.Parameters.AddWithValue("@ClientID", clientID);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        // Only the first row is examined. If that row has a NULL in either column,
                        // the defaults are kept.
                        if (dr.Read() &&
                            dr["ShippingCompletionReportID"] != DBNull.Value &&
                            dr["SendCompletionReportBy"] != DBNull.Value)
                        {
                            intShippingCompletionReportID = System.Convert.ToInt32(dr["ShippingCompletionReportID"].ToString());
                            // The flag is read back through ToString and Convert.ToBoolean, the
                            // reverse of the 1/0 written by
                            // UpdateClientsToMPShippingCompletionReport.
                            sendByFax = System.Convert.ToBoolean(dr["SendCompletionReportBy"].ToString());
                        }
                    }
                }
            }

            return intShippingCompletionReportID;
        }
        #endregion

        #region Stock Unit Shipping Calendar Refactor
        /// <summary>
        /// Maps manufacturing branch IDs to names from the stored procedure.
        /// </summary>
        public override Dictionary<int, string> LoadAllManufacturingBranches()
        {
            Dictionary<int, string> branches = new Dictionary<int, string>();

            using (var connection = this.GetSqlConnection())
            {
                using (var cmd = new SqlCommand("dbo.LoadAllManufacturingBranches", connection))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            int branchesIndex;

                            // A row is kept only when both columns are non-NULL and the ID's
                            // string form parses as an int. Other rows are skipped quietly.
                            if ((reader["BranchID"] != DBNull.Value) &&
                                (reader["Name"] != DBNull.Value) && int.TryParse(reader["BranchID"].ToString(), out branchesIndex))
                            {
                                // A repeated branch ID makes Add throw.
                                branches.Add(branchesIndex, (string)reader["Name"]);
                            }
                        }
                    }
                }
            }

            return branches;
        }

        /// <summary>
        /// Maps shipping calendar IDs to their names.
        /// </summary>
        public override Dictionary<Guid, string> LoadAllShippingCalendars()
        {
            Dictionary<Guid, string> calendarList = new Dictionary<Guid, string>();

            using (var connection = this.GetSqlConnection())
            {
                using (var cmd = new SqlCommand("dbo.LoadAllShippingCalendars", connection))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    using (var reader = cmd.ExecuteReader())
                    {
                        //Read through the rows until all of the information has been read.
                        while (reader.Read())
                        {
                            if ((reader["ID"] != DBNull.Value) && (reader["Name"] != DBNull.Value))
                            {
                                // The direct casts require ID to be a uniqueidentifier and Name a
                                // string column. Another type, or a repeated ID in Add, throws.
                                calendarList.Add((Guid)reader["ID"], (string)reader["Name"]);
                            }
                        }
                    }
                }
            }

            return calendarList;
        }

        /// <summary>
        /// Loads the rows of one calendar and wraps them in a ShippingCalendar built from the
        /// requested ID and an empty name. It returns null only for Guid.Empty.
        /// </summary>
        public override ShippingCalendar LoadShippingCalendarRowsByShippingCalendarID(Guid CalendarID)
        {
            List<ShippingCalendarRow> rows = new List<ShippingCalendarRow>();
            // These defaults are what a row gets for columns that are NULL.
            Guid shippingCalendarID = Guid.Empty;
            // These locals live outside the loop and are reset for each row, so a NULL column
            // gives the empty value.
            int manufacturingBranchID = -1;
            DateTime completionDate = DateTime.MinValue, loadDate = DateTime.MinValue, shippingDate = DateTime.MinValue;

            // An empty Guid skips the database and returns null.
            if (!Guid.Equals(CalendarID, Guid.Empty))
            {
                //Execute the stored procedure to retrieve the shipping calendar rows.
                using (var connection = this.GetSqlConnection())
                {
                    using (var cmd = new SqlCommand("dbo.LoadShippingCalendarRowsByShippingCalendarID", connection))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        // The parameter is named without the @ prefix, as in the other procedure
                        // calls here.
                        cmd.Parameters.Add(new SqlParameter("ShippingCalendarID", CalendarID));
                        using (var reader = cmd.ExecuteReader())
                        {
                            //Read through the rows until all of the information has been read.
                            while (reader.Read())
                            {
                                shippingCalendarID = Guid.Empty;
                                manufacturingBranchID = -1;
                                completionDate = loadDate = shippingDate = DateTime.MinValue;
                                if (reader["ID"] != DBNull.Value)
                                {
                                    shippingCalendarID = (Guid)reader["ID"];
                                }
                                if (reader["ManufacturingBranchID"] != DBNull.Value)
                                {
                                    // int.Parse throws on a non-numeric branch value, unlike the
                                    // TryParse used for the dates.
                                    manufacturingBranchID = int.Parse(reader["ManufacturingBranchID"].ToString());
                                }
                                if (reader["CompletionDate"] != DBNull.Value)
                                {
                                    // A value that does not parse leaves the date at
                                    // DateTime.MinValue, since TryParse sets its out argument to
                                    // that on failure.
                                    DateTime.TryParse(reader["CompletionDate"].ToString(), out completionDate);
                                }
                                if (reader["LoadDate"] != DBNull.Value)
                                {
                                    DateTime.TryParse(reader["LoadDate"].ToString(), out loadDate);
                                }
                                if (reader["ShipDate"] != DBNull.Value)
                                {
                                    DateTime.TryParse(reader["ShipDate"].ToString(), out shippingDate);
                                }
                                // Each row's own ID, read from the result, is stored on the row.
                                // It may differ from the calendar ID that was requested.
                                rows.Add(new ShippingCalendarRow(shippingCalendarID, manufacturingBranchID, completionDate, loadDate, shippingDate));
                            }
                            //Create a new object and assign it the information that was just retrieved.
                            return new ShippingCalendar(CalendarID, string.Empty, rows);
                        }
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Passes the calendar data string to dbo.SaveShippingCalendar inside a TransactionScope.
        /// It returns true only when the procedure finished without throwing.
        /// </summary>
        public override bool SaveShippingCalendar(string ShippingCalendarData)
        {
            bool result = false;

            //Retrieve the shipping calendar data XML and pass it to the save stored proc.
            using (TransactionScope scope = new TransactionScope())
            {
                // The connection is requested inside the scope so its work can take part in the
                // ambient transaction.
                using (SqlConnection connection = this.GetSqlConnection())
                {
                    using (SqlCommand cmd = new SqlCommand("dbo.SaveShippingCalendar", connection))
                    {
                        //Set the stored procedure parameters and save the shipping calendars to the database.
                        cmd.CommandType = CommandType.StoredProcedure;
                        // The whole calendar is sent as one string parameter, so the procedure
                        // receives every change in one call.
                        cmd.Parameters.Add(new SqlParameter("ShippingCalendarData", ShippingCalendarData));

                        // Only the procedure call is inside the try. A failure while getting the
                        // connection or building the command is not caught and reaches the caller.
                        try
                        {
                            cmd.ExecuteScalar();
                            result = true;
                            // Complete is called only when the procedure succeeded, so a failure
                            // rolls the scope back.
                            scope.Complete();
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            // False means the procedure threw. The exception itself is not passed on.
            return result;
        }
        #endregion
    }
}
