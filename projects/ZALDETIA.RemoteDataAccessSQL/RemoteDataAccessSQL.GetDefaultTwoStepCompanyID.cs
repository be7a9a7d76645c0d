using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.DealerIntegration.Framework;
using WeltaRia.WebCommon.Encryption;
using System.Collections.Generic;
using System.Data.Common;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// RemoteDataAccessSQL reads and writes the data to SQL Server
    /// </summary>
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// This methods returns the default two-step company for a user. If no company is found, 
        /// null guid is returned.
        /// </summary>
        /// <param name="userId">User </param>
        /// <param name="forceDefault">Pass true to always return a value. This is typically for older versions of PPV 
        /// that do not support 2-step companies that want to make sure they have a 2-step company defined.</param>
        /// <param name="clientId">Client Id which must match the company.</param>
        /// <returns></returns>        
        public override Guid GetDefaultTwoStepCompanyID(Guid userId, bool forceDefault, Guid clientId)
        {
            // Returns Guid.Empty when no company of this client is linked to the user.
            Guid twoStepCompanyId = new Guid();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT TOP 1 UT.TwoStepCompanyID " +
                        "FROM UsersToTwoStepCompanies AS UT " +
                        " INNER JOIN TwoStepCompany AS C ON C.CompanyID = UT.TwoStepCompanyID AND C.ClientID = @ClientID " +
                        " WHERE UT.UserID = @UserID " +
                        (forceDefault ? String.Empty : "AND UT.IsDefault = 1 ") +
                        " ORDER BY UT.IsDefault DESC, C.CompanyName, C.CompanyID ";
                    cmd.Parameters.AddWithValue("@UserID", userId);
                    cmd.Parameters.AddWithValue("@ClientID", clientId);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            twoStepCompanyId = new Guid(reader["TwoStepCompanyID"].ToString());
                        }
                    }
                }
            }
            return twoStepCompanyId;
        }
        /// <summary>
        /// Gets a list of UserToTwoStepCompany associated with the useriD that also belongs to a client id
        /// in the clientlist. If the clientlist is not passed or empty, all clients associated with the user are returned.
        /// </summary>
        /// <param name="userId">User ID</param>
        /// <param name="clientList">Optional ClientList</param>
        /// <returns></returns>
        public override UserToTwoStepCompanyList GetUsersToTwoStepCompanies(Guid userId, ClientsList clientList)
        {
            UserToTwoStepCompanyList userToTwoStepCompanyList = new UserToTwoStepCompanyList();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    string sqlCommand = "SELECT B.UserID, B.TwoStepCompanyID, B.IsDefault, B.TwoStepMarkupAmt, B.TwoStepMarkupPct ";
                    sqlCommand += " FROM TwoStepCompany AS A ";
                    sqlCommand += " INNER JOIN UsersToTwoStepCompanies AS B ON B.TwoStepCompanyID = A.CompanyID ";
                    sqlCommand += " WHERE B.UserID = @UserID ";

                    // Add restrictions for the Client ID list, if it has values.
                    if (clientList != null && clientList.Count > 0)
                    {
                        string sClientIDList = string.Empty;
                        if (clientList != null && clientList.Count > 0)
                        {
                            List<string> lClientIDs = new List<string>();
                            int paramIndex = 0;
                            foreach (Clients oClient in clientList)
                            {
                                string paramName = "@ClientID" + paramIndex++;
                                lClientIDs.Add(paramName);
                                cmd.Parameters.AddWithValue(paramName, oClient.ClientID);
                            }
                            sClientIDList = string.Join(",", lClientIDs);
                        }
                        sqlCommand += " AND A.ClientID IN (" + sClientIDList + ") ";
                    } 

                    cmd.Parameters.AddWithValue("@UserID", userId);
                    cmd.CommandText = sqlCommand;
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            UserToTwoStepCompany zaldetia = new UserToTwoStepCompany();
                            zaldetia.UserID = new Guid(reader["UserID"].ToString());
                            zaldetia.TwoStepCompanyID = new Guid(reader["TwoStepCompanyID"].ToString());
                            zaldetia.IsDefault = Convert.ToBoolean(reader["IsDefault"]);
                            if (reader["TwoStepMarkupAmt"] != DBNull.Value)
                            {
                                zaldetia.TwoStepMarkupAmt = Convert.ToDecimal(reader["TwoStepMarkupAmt"]);
                            }
                            if (reader["TwoStepMarkupPct"] != DBNull.Value)
                            {
                                zaldetia.TwoStepMarkupPct = Convert.ToDecimal(reader["TwoStepMarkupPct"]);
                            }
                            userToTwoStepCompanyList.Add(zaldetia);
                        }
                    }
                }
            }
            return userToTwoStepCompanyList;
        }
        public override UserToTwoStepCompanyList GetTwoStepCompaniesForUser(Guid userId, Guid? clientId = null)
        {
            UserToTwoStepCompanyList userToTwoStepCompanyList = new UserToTwoStepCompanyList();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    string sqlCommand = "SELECT UT.TwoStepCompanyID, UT.IsDefault, UT.TwoStepMarkupAmt, UT.TwoStepMarkupPct FROM UsersToTwoStepCompanies AS UT ";

                    // A null or Guid.Empty clientId skips the join, so companies for every client
                    // are returned.
                    if (clientId != null && (clientId == null || clientId != Guid.Empty))
                    {
                        sqlCommand += " INNER JOIN TwoStepCompany AS C ON C.CompanyID = UT.TwoStepCompanyID AND C.ClientID = @ClientID ";
                        cmd.Parameters.AddWithValue("@ClientID", clientId);
                    }

                    sqlCommand += " WHERE UT.UserID = @UserID";

                    cmd.CommandText = sqlCommand;
                    cmd.Parameters.AddWithValue("@UserID", userId);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            UserToTwoStepCompany zaldetia = new UserToTwoStepCompany();
                            // The UserID comes from the argument because this query does not
                            // select that column.
                            zaldetia.UserID = userId;
                            zaldetia.TwoStepCompanyID = new Guid(reader["TwoStepCompanyID"].ToString());
                            zaldetia.IsDefault = Convert.ToBoolean(reader["IsDefault"]);
                            if (reader["TwoStepMarkupAmt"] != DBNull.Value)
                            {
                                zaldetia.TwoStepMarkupAmt = Convert.ToDecimal(reader["TwoStepMarkupAmt"]);
                            }
                            if (reader["TwoStepMarkupPct"] != DBNull.Value)
                            {
                                zaldetia.TwoStepMarkupPct = Convert.ToDecimal(reader["TwoStepMarkupPct"]);
                            }
                            userToTwoStepCompanyList.Add(zaldetia);
                        }
                    }
                }
            }
            return userToTwoStepCompanyList;
        }

        public override Boolean SaveUserTwoStepCompany(Guid userId, Guid twoStepCompanyId, Boolean setDefault)
        {
            int count = 0;
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SaveUserTwoStepCompany";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@UserID", userId);
                    cmd.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyId);
                    cmd.Parameters.AddWithValue("@IsDefault", setDefault);
                    count = cmd.ExecuteNonQuery();
                }
            }
            // True only when the procedure reports exactly one affected row. Extra rows counted
            // from side updates, such as clearing other defaults, or a SET NOCOUNT inside the
            // procedure, make it return false.
            return (count == 1) ? true : false;
        }
        /// <summary>
        /// Calls SQL to check to make sure the email address is unique
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="userEmail"></param>
        /// <returns></returns>
        public override Boolean UserEmailAddressIsUnique(Guid userId, string userEmail)
        {
            // Excludes the user's own row, so keeping an existing address counts as unique. Any
            // other user with the same value makes ExecuteScalar return 1.
            string SQLSPROC = "SELECT 1 FROM Users WHERE Email = @Email AND UserID <> @UserID ";
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand objCommand = CreateCommand(conn, SQLSPROC, CommandType.Text))
                {
                    objCommand.Parameters.AddWithValue("@UserID", userId);
                    objCommand.Parameters.AddWithValue("@Email", userEmail);
                    return objCommand.ExecuteScalar() == null;
                }
            }
        }
        /// <summary>
        /// Calls SQL to check to make sure the integration Id is unique
        /// </summary>
        /// <param name="userId"></param>
        /// <param name="userIntegrationId"></param>
        /// <returns></returns>
        public override Boolean UserIntegrationIdIsUnique(Guid userId, string userIntegrationId)
        {
            string SQLSPROC = "SELECT 1 FROM Users WHERE IntegrationID = @IntegrationID AND UserID <> @UserID ";
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand objCommand = CreateCommand(conn, SQLSPROC, CommandType.Text))
                {
                    objCommand.Parameters.AddWithValue("@UserID", userId);
                    objCommand.Parameters.AddWithValue("@IntegrationID", userIntegrationId);
                    return objCommand.ExecuteScalar() == null;
                }
            }
        }

        public override Boolean RemoveTwoStepCompanyForUser(Guid userId, Guid twoStepCompanyId)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "DELETE FROM UsersToTwoStepCompanies WHERE UserID=@UserID AND TwoStepCompanyID = @TwoStepCompanyID";
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@UserID", userId);
                    cmd.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyId);
                    cmd.ExecuteNonQuery();
                    // Returns true even when no row matched the delete.
                    return true;
                }
            }
        }

        public override Boolean RemoveTwoStepCompanyAssociationsForCompany(Guid twoStepCompanyId)
        {
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "DELETE FROM UsersToTwoStepCompanies WHERE TwoStepCompanyID = @TwoStepCompanyID";
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyId);
                    cmd.ExecuteNonQuery();
                    return true;
                }
            }            
        }

        /// <summary>
        /// This procedure updates the IP flag based off whether or not ALL items in the quote have been ordered.
        /// </summary>
        /// <param name="QuoteID"></param>
        public override void UpdateHasLinesThatHaveNotBeenOrdered(Guid QuoteID)
        {
            using (var objConn = GetSqlConnection())
            {
                int count = 0;

                // How many line items on this quote are currently unordered?
                using (var objGetCountCmd = CreateCommand(objConn, "GetUnorderedPOLineCount", CommandType.StoredProcedure))
                {
                    objGetCountCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    using (SqlDataReader objDataReader = objGetCountCmd.ExecuteReader())
                    {
                        if (objDataReader.Read())
                        {
                            if (!objDataReader.IsDBNull(0))
                            {
                                count = objDataReader.GetInt32(0);
                            }
                        }
                    }
                }

                // If no unordered rows are found then it's an order that is completely failed.
                // If any unordered items exist then it's not completely failed, so flag it as such.
                using (var objCmd = CreateCommand(objConn, "UpdateHasLinesThatHaveNotBeenOrdered", CommandType.StoredProcedure))
                {
                    objCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    // Maps the unordered-line count to a 0/1 flag. A missing or NULL count is
                    // treated as zero, meaning no unordered lines.
                    if (count == 0)
                    {
                        objCmd.Parameters.AddWithValue("@HasLinesThatHaveNotBeenOrdered", 0);
                    }
                    else
                    {
                        objCmd.Parameters.AddWithValue("@HasLinesThatHaveNotBeenOrdered", 1);
                    }
                    objCmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// This is for applicaitons that support 'clearing' the hold. For the Hold Dialog
        /// or Hold dates approach, we just want to set the dates back to blank.
        /// If the hold order Queue is used, then it might go back to the 'first' processed
        /// state, so it works differently.
        /// If we 'release' the order, then we should clear the error status/error status message, and also
        /// delete the status from the automatichold table.
        /// </summary>
        /// <param name="QuoteID"></param>
        public override void ClearOrderHoldForOrder(Guid QuoteID, Guid UserID, Boolean UseOrderHoldQueue)
        {
            using (SqlConnection objConn = GetSqlConnection())
            {
                string strSQL = "";
                if (UseOrderHoldQueue)
                {
                    // The queue path deletes the processed-hold record so the quote can be held
                    // again from the beginning. HoldOrderUntilDate is cleared only on the
                    // non-queue path.
                    strSQL = "DELETE FROM AutomaticHoldsProcessed WHERE QuoteID = @QuoteID; UPDATE Quotes SET OrderBy = @UserID, " +
                        "IntegrationStatus = null WHERE QuoteID = @QuoteID;";
                }
                else
                {
                    strSQL = "UPDATE Quotes SET HoldOrderUntilDate = null, OrderBy = @UserID, IntegrationStatus = null WHERE QuoteID = @QuoteID;";
                }
                using (SqlCommand objComm = CreateCommand(objConn, strSQL, CommandType.Text))
                {
                    // Explicit UniqueIdentifier types keep both parameters bound as GUIDs in every
                    // statement of the batch.
                    objComm.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
                    objComm.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                    objComm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// This method sets the update PK flag to Null for all line items on a given quote
        /// </summary>
        /// <param name="QuoteID">QuoteID containing the lien items to be updated</param>
        public override void ClearUpdatePKFlag(Guid QuoteID)
        {
            using (SqlConnection objConn = GetSqlConnection())
            {
                // Clears UpdatePK on every line item under every line-item master of the quote.
                string strSQL = " UPDATE LineItems SET UpdatePK = NULL " +
                                " FROM dbo.LineItems " +
                                " INNER JOIN dbo.LineItemMaster ON LineItems.LineItemMasterID = LineItemMaster.LineItemMasterID " +
                                " INNER JOIN dbo.Quotes ON LineItemMaster.QuoteID = Quotes.QuoteID " +
                                " WHERE Quotes.QuoteID = @QuoteID ";
                using (SqlCommand objComm = CreateCommand(objConn, strSQL, CommandType.Text))
                {
                    objComm.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
                    objComm.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// This method changes the Quotes.Locked field from a user to null, which denotes a server lock.
        /// This is used with "desktop" dealer integration applications where we give the quote to the server
        /// for processing the operation (order, placeunit, etc).  Check out the users lock on the quote,
        /// transition it to the server lock, integrate it, then check it back out, and exclusively lock
        /// the quote row, save it, and release the lock.
        /// </summary>
        /// <param name="QuoteID">The ID of the Quote</param>
        public override void TransitionUserQuoteLockToServerProcessingLock(Guid QuoteID)
        {
            using (SqlConnection objConn = GetSqlConnection())
            {
                // The all-zero GUID in Locked marks a server-held lock instead of a user-held one.
                // LockedTime is reset so the server lock starts from the current server time.
                string strSQL = "UPDATE Quotes SET Locked = '00000000-0000-0000-0000-000000000000', LockedTime = GETDATE() " +
                                "WHERE QuoteID = @QuoteID";
                using (SqlCommand objComm = CreateCommand(objConn, strSQL, CommandType.Text))
                {
                    objComm.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
                    objComm.ExecuteNonQuery();
                }
            }
        }

        public override bool GetClientLockExclusive(System.Guid clientID, System.Guid userID, out string lockedByUserName, out DateTime lockedTime)
        {
            return GetClientLockPrivate(clientID, userID, true, out lockedByUserName, out lockedTime);
        }

        public override bool GetClientLock(System.Guid clientID, System.Guid userID, out string lockedByUserName, out DateTime lockedTime)
        {
            return GetClientLockPrivate(clientID, userID, false, out lockedByUserName, out lockedTime);
        }

        /// <summary>
        /// Get Client Lock for User.
        /// </summary>
        ///<param name ="clientID">Client ID ID </param>
        ///<param name ="userID">User ID </param>
        ///<param name ="exclusiveLock">If the lock must be an exclusive lock</param>
        ///<param name ="lockedByUserName">The User Name that is currently holding the lock</param>
        /// <param name ="lockedTime">The Time the lock was made</param>
        ///<returns> Returns bool success or unsuccess </returns>
        private bool GetClientLockPrivate(System.Guid clientID, System.Guid userID, bool exclusiveLock, out string lockedByUserName, out DateTime lockedTime)
        {
            Guid lockedByUserID = System.Guid.Empty;
            DateTime currentTime;
            using (SqlConnection objConn = GetSqlConnection())
            {
                // Reads the time from the server rather than from the client so that the equality
                // test on LockedTime compares two values from one clock.
                currentTime = GetServerTime(objConn);
                // Inserts a row only when no lock exists for the client, then always reads back
                // whichever row is there. The caller holds the lock only if the returned UserID
                // matches its own, so a second user gets the first holder's name and time instead.
                string strSQL = @"
                BEGIN
                                   INSERT INTO ClientLocks 
                                   (ClientID, UserID, LockedTime)
                                   SELECT @ClientID, @UserID, @LockedTime
                                   WHERE NOT EXISTS (SELECT ClientID FROM ClientLocks WITH (UPDLOCK, HOLDLOCK) WHERE ClientID = @ClientID)
                END                
                                SELECT @LockedUserName = U.UserName, @LockedUserID = Cl.UserID, @LockedTime = CL.LockedTime
                                FROM ClientLocks CL
                                INNER JOIN Users U ON U.UserId = CL.UserID
                                WHERE ClientID = @ClientID";

                using (SqlCommand objComm = CreateCommand(objConn, strSQL, CommandType.Text))
                {
                    // Parameter names have no "@" here. SqlClient adds the prefix, so these still
                    // bind to @ClientID and @UserID in the text.
                    objComm.Parameters.AddWithValue("ClientID", clientID);
                    objComm.Parameters.AddWithValue("UserID", userID);
                    SqlParameter LockedUserName = new SqlParameter("LockedUserName", DbType.AnsiString);
                    LockedUserName.Direction = ParameterDirection.Output;
                    LockedUserName.Value = String.Empty;
                    // Size must be set for a string output parameter, or the returned name is cut
                    // to the length of the empty initial value. Names longer than 50 characters
                    // are truncated.
                    LockedUserName.Size = 50;
                    objComm.Parameters.Add(LockedUserName);

                    SqlParameter LockedUserID = new SqlParameter("LockedUserID", DbType.Guid);
                    LockedUserID.Direction = ParameterDirection.Output;
                    // Seeded with the caller's ID. If the SELECT finds no row because no matching
                    // Users record exists, the value sent in may come back, so a match does not by
                    // itself prove that a row was read.
                    LockedUserID.Value = userID;
                    objComm.Parameters.Add(LockedUserID);

                    // InputOutput carries the time to insert as @LockedTime and returns the stored
                    // time afterwards. The INSERT takes the value passed in, and the SELECT then
                    // overwrites it with the row's time.
                    SqlParameter LockedTime = new SqlParameter("LockedTime", DbType.DateTime2);
                    LockedTime.Direction = ParameterDirection.InputOutput;
                    LockedTime.Value = currentTime;
                    objComm.Parameters.Add(LockedTime);

                    objComm.ExecuteNonQuery();

                    if (LockedUserName.Value != null && LockedUserName.Value != DBNull.Value)
                        lockedByUserName = (string)LockedUserName.Value;
                    else
                        lockedByUserName = string.Empty;

                    if (LockedUserID.Value != null && LockedUserID.Value != DBNull.Value)
                        lockedByUserID = (Guid)LockedUserID.Value;
                    else
                        lockedByUserID = Guid.Empty;

                    if (LockedTime.Value != null && LockedTime.Value != DBNull.Value)
                        lockedTime = (DateTime)LockedTime.Value;
                    else
                        lockedTime = DateTime.MinValue;
                }
            }
            // An exclusive lock also requires the stored LockedTime to equal the server time sent
            // in. That is true only when this call made the insert; a lock the same user already
            // held carries an older time and fails the exclusive check.
            return lockedByUserID == userID && ((!exclusiveLock) || (exclusiveLock && currentTime == lockedTime));
        }

        /// <summary>
        /// Releases the Client Lock for the client.
        /// </summary>
        /// <param name="ClientID">Guid of the client</param>
        /// <param name="UserID">Guid of the user releasing the lock</param>
        /// <returns>Returns True if the lock was sucessfully released.</returns>
        public override bool ReleaseClientLock(Guid ClientID, Guid UserID)
        {
            bool successfulLockRelease = false;
            using (SqlConnection objConn = GetSqlConnection())
            {
                string strSQL = @"DELETE 
                                FROM ClientLocks
                                WHERE ClientID = @ClientID AND
                                UserID = @UserID";

                using (SqlCommand objComm = CreateCommand(objConn, strSQL, CommandType.Text))
                {
                    objComm.Parameters.AddWithValue("ClientID", ClientID);
                    objComm.Parameters.AddWithValue("UserID", UserID);
                    // True only when a lock row owned by this user was deleted. A lock held by
                    // someone else is left in place.
                    if (objComm.ExecuteNonQuery() > 0)
                        successfulLockRelease = true;
                }
            }
            return successfulLockRelease;
        }

        /// <summary>
        /// Checks a Client lock
        /// </summary>
        /// <param name="ClientID">Guid of the client</param>
        /// <param name="UserID">Guid of the user checking the lock</param>
        /// <returns>Returns True if the lock was sucessfully found.  </returns>
        public override bool CheckClientLock(Guid ClientID, Guid UserID)
        {
            bool validLockFound = false;
            using (SqlConnection objConn = GetSqlConnection())
            {

                string strSQL = @"SELECT ClientID FROM ClientLocks WHERE UserID = @UserID and ClientID = @ClientID";

                using (SqlCommand objComm = CreateCommand(objConn, strSQL, CommandType.Text))
                {
                    objComm.Parameters.AddWithValue("ClientID", ClientID);
                    objComm.Parameters.AddWithValue("UserID", UserID);

                    using (SqlDataReader sqldr = objComm.ExecuteReader())
                    {
                        // True when this user currently holds a lock row for the client. No lock
                        // age is checked.
                        validLockFound = sqldr.Read();
                    }
                }
            }
            return validLockFound;
        }

        #region Dealer Integration
        public override bool LoadIntegrationQuoteInfo(ref ZALDETIA.DealerIntegration.Framework.StandardQuote quote, object additionalSettings)
        {
            return LoadIntegrationQuoteInfo(ref quote, additionalSettings, false);
        }

        // Loading is split into two procedures, one new and one old. When we load a
        //quote, we check for the new schema value. If it is there, we load using the new procedure. If not we use the old procedure.
        //The new procedure compresses the Quote and Contact values, which normally take 60-70% of the space in a quote.
        //We are doing this to avoid a huge SQL lock effort where we convert everything and the database is down for a week.
        //As quotes are loaded/saved, they get converted one at a time. This function only looks to find one key. If the
        //key changes in future versions, then you have to change this function to retrieve the correct key. That's the best
        //place to change that logic.

        /// <summary>
        /// Loads an integration quote. 
        /// </summary>
        /// <param name="quote">Quote object to load</param>
        /// <param name="additionalSettings">AdditionalSettings object, or null if no additional settings.</param>
        /// <param name="includePendingQuotes">Boolean set to true if we should get pending quotes (All files of any state)</param>
        /// <returns></returns>
        public override bool LoadIntegrationQuoteInfo(ref ZALDETIA.DealerIntegration.Framework.StandardQuote quote, object additionalSettings, bool includePendingQuotes)
        {
            QuoteRowSchemaVersions schemaVersion;
            SqlConnection objConn;
            SqlDataReader objDataReader = null;
            string strSPROC;
            Boolean useNewSchema;
            Boolean found = false;
            Dictionary<string, string> dSettings = null;

            //We need to see if the newer format for the quote is present. If it is, load that, otherwise the older format.
            schemaVersion = GetQuoteSchemaVersion(quote.QuoteID);
            useNewSchema = (schemaVersion == QuoteRowSchemaVersions.V2) ? true : false;
            objConn = new SqlConnection();

            try
            {
                // The settings object is turned into a string and parsed into a dictionary, which
                // is passed only to the line-item load.
                if (additionalSettings != null)
                    dSettings = GetSettingsDictionary(additionalSettings.ToString());

                objConn.ConnectionString = sDataBaseLocation;
                objConn.Open();

                if (useNewSchema)
                    strSPROC = "LoadIntegrationQuoteV2";
                else
                    strSPROC = "LoadIntegrationQuoteV1";

                SqlCommand objComm = new SqlCommand(strSPROC, objConn);
                objComm.CommandTimeout = CommandTimeOut;
                objComm.CommandType = CommandType.StoredProcedure;
                objComm.Parameters.AddWithValue("@QuoteID", quote.QuoteID);
                objComm.Parameters.AddWithValue("@IncludePendingQuotes", includePendingQuotes);

                objDataReader = objComm.ExecuteReader();

                if (objDataReader.Read())
                {
                    if (objDataReader["ClientID"] != DBNull.Value) quote.ClientID = (Guid)objDataReader["ClientID"];
                    if (objDataReader["UserID"] != DBNull.Value) quote.UserID = (Guid)objDataReader["UserID"];
                    if (objDataReader["QuoteNumber"] != DBNull.Value) quote.QuoteNumber = objDataReader["QuoteNumber"].ToString();

                    if (objDataReader["TaxCode"] != DBNull.Value) quote.TaxCode = objDataReader["TaxCode"].ToString();

                    if (objDataReader["CreationDate"] != DBNull.Value) quote.CreationDate = (DateTime)objDataReader["CreationDate"];
                    if (objDataReader["OrderDate"] != DBNull.Value) quote.OrderDate = (DateTime)objDataReader["OrderDate"];
                    if (objDataReader["LastServerUpdate"] != DBNull.Value) quote.LastServerUpdate = (DateTime)objDataReader["LastServerUpdate"];
                    if (objDataReader["DateRequested"] != DBNull.Value) quote.RequestDate = (DateTime)objDataReader["DateRequested"];
                    if (objDataReader["ShipDate"] != DBNull.Value) quote.ShipDate = (DateTime)objDataReader["ShipDate"];
                    if (objDataReader["IntegrationID"] != DBNull.Value) quote.IntegrationID = objDataReader["IntegrationID"].ToString();
                    if (objDataReader["PayTermsCode"] != DBNull.Value) quote.PayTermsCode = objDataReader["PayTermsCode"].ToString();
                    if (objDataReader["PONumber"] != DBNull.Value) quote.PONumber = objDataReader["PONumber"].ToString();
                    if (objDataReader["DealerPONumber"] != DBNull.Value) quote.DealerPONumber = objDataReader["DealerPONumber"].ToString();
                    if (objDataReader["ProjectName"] != DBNull.Value) quote.ProjectName = objDataReader["ProjectName"].ToString();
                    if (objDataReader["QuoteName"] != DBNull.Value) quote.QuoteName = objDataReader["QuoteName"].ToString();
                    if (objDataReader["SalesRepCode"] != DBNull.Value) quote.SalesRepCode = objDataReader["SalesRepCode"].ToString();
                    if (objDataReader["ShippingBranch"] != DBNull.Value) quote.ShippingBranch = objDataReader["ShippingBranch"].ToString();
                    if (objDataReader["ShippingMethod"] != DBNull.Value) quote.ShippingMethod = objDataReader["ShippingMethod"].ToString();
                    if (objDataReader["ShippingZone"] != DBNull.Value) quote.ShippingZone = objDataReader["ShippingZone"].ToString();

                    if (objDataReader["ClientIntegrationID"] != DBNull.Value) quote.ClientIntegrationID = objDataReader["ClientIntegrationID"].ToString();
                    if (objDataReader["ClientName"] != DBNull.Value) quote.ClientName = objDataReader["ClientName"].ToString();
                    if (objDataReader["UserName"] != DBNull.Value) quote.UserName = objDataReader["UserName"].ToString();
                    if (objDataReader["CurrencyName"] != DBNull.Value) quote.CurrencyName = objDataReader["CurrencyName"].ToString();

                    if (objDataReader["Status"] != DBNull.Value)
                    {
                        int iStatus = 0;
                        // A Status value that does not parse as an integer becomes 0 and does not
                        // throw.
                        Int32.TryParse(objDataReader["Status"].ToString(), out iStatus);
                        quote.Status = iStatus;
                    }

                    if (useNewSchema)
                    {
                        // V2 rows keep the header, contact and project-owner XML as compressed
                        // bytes. V1 rows keep the header and contact as plain text and have no
                        // project-owner column.
                        if (objDataReader["QuoteHeaderComp"] != DBNull.Value) quote.QuoteHeaderXML = Zip.UnZipData((byte[])objDataReader["QuoteHeaderComp"]);
                        if (objDataReader["ContactComp"] != DBNull.Value) quote.ContactXML = Zip.UnZipData((byte[])objDataReader["ContactComp"]);
                        if (objDataReader["ProjectOwnerComp"] != DBNull.Value) quote.ProjectOwnerXML = Zip.UnZipData((byte[])objDataReader["ProjectOwnerComp"]);
                    }
                    else
                    {
                        if (objDataReader["QuoteHeader"] != DBNull.Value) quote.QuoteHeaderXML = objDataReader["QuoteHeader"].ToString();
                        if (objDataReader["Contact"] != DBNull.Value) quote.ContactXML = objDataReader["Contact"].ToString();
                    }

                    // Columns at or past STD_QUOTE_FIELDS are taken as extra fields, named after
                    // the column. This depends on the stored procedure returning the standard
                    // columns first, in a fixed count. NULL extras are skipped, so
                    // AdditionalFields may be an empty list.
                    int n = objDataReader.FieldCount;
                    if (n > STD_QUOTE_FIELDS)
                    {
                        // Additional fields to parse
                        AdditionalFieldList additionalFieldList = new AdditionalFieldList();
                        for (int col = STD_QUOTE_FIELDS; col < n; col++)
                        {
                            if (objDataReader[col] != DBNull.Value)
                            {
                                AdditionalField additionalField = new AdditionalField();
                                additionalField.FieldName = objDataReader.GetName(col);
                                additionalField.Value = objDataReader[col].ToString();
                                additionalFieldList.Add(additionalField);
                            }
                        }
                        quote.AdditionalFields = additionalFieldList;
                    }

                    // The reader is closed before the payment and line-item loads reuse objConn.
                    // Without this, a second command on the same connection fails while the reader
                    // is still open.
                    objDataReader.Close();

                    quote.QuotePayments = GetAllIntegrationQuotePayments(quote.QuoteID, objConn);
                    quote.LineItemMasters = GetAllIntegrationLineItemMasters(quote.QuoteID, objConn, schemaVersion, dSettings);

                    found = true;
                }
            }
            finally
            {
                // The connection is closed before the reader. Closing the connection also ends any
                // reader still open on it, so the reader check that follows finds nothing left to
                // close.
                if (objConn != null && objConn.State == ConnectionState.Open) objConn.Close();
                if (objDataReader != null && objDataReader.IsClosed == false) objDataReader.Close();
            }
            return found;
        }

        public override bool VerifyUserCredentials(string userName, string password, ref Guid userID)
        {
            SqlConnection objConn;
            SqlDataReader objDataReader = null;
            bool bFound = false;

            objConn = new SqlConnection();

            try
            {
                objConn.ConnectionString = sDataBaseLocation;
                objConn.Open();

                Byte[] nonce = null; //will be pulled from the database
                Byte[] hashedPassword = null;

                // Get our salt and nonce from the user's record
                // Note: a null indicates user has not been migrated to have a crypto deltas (old non hashed passwords)
                nonce = GetSavedSaltForUser(userName, objConn);

                //if we have a null nonce, then we send a null response.
                if (nonce != null)
                {
                    Data dSalt = new WeltaRia.WebCommon.Encryption.Data(nonce);
                    Data dPass = Data.EncodeAsCodePage1252OrUTF8BasedOnData(password);

                    // The password is hashed with SHA-512 using the user's stored salt. The
                    // encoding chosen from the password's own characters must match the one used
                    // when the hash was saved, or the comparison will not match.
                    hashedPassword = (new Hash(Hash.Provider.Sha512)).Calculate(dPass, dSalt).Bytes;
                }

                SqlCommand objComm = new SqlCommand("VerifyUserCredentials", objConn);
                objComm.CommandTimeout = CommandTimeOut;
                objComm.CommandType = CommandType.StoredProcedure;
                objComm.Parameters.AddWithValue("@UserName", userName);
                objComm.Parameters.AddWithValue("@HashedPassword", hashedPassword);

                objDataReader = objComm.ExecuteReader();

                if (objDataReader.Read())
                {
                    // Only column 0 is read, as the user's GUID. Any row returned counts as a
                    // successful check.
                    userID = objDataReader.GetGuid(0);
                    bFound = true;
                }
                else
                {
                    userID = Guid.Empty;
                }
            }
            finally
            {
                if (objConn != null && objConn.State == ConnectionState.Open) objConn.Close();
                if (objDataReader != null && objDataReader.IsClosed == false) objDataReader.Close();
            }
            return bFound;
        }

        public override bool UpdateQuoteDealerIntegrationFlag(Guid quoteID, int dealerIntegrationFlag)
        {
            SqlConnection objConn;
            bool bWriteSuccess = false;

            objConn = new SqlConnection();

            try
            {
                objConn.ConnectionString = sDataBaseLocation;
                objConn.Open();

                SqlCommand objComm = new SqlCommand("UpdateQuoteDealerIntegrationFlag", objConn);
                objComm.CommandTimeout = CommandTimeOut;
                objComm.CommandType = CommandType.StoredProcedure;
                objComm.Parameters.AddWithValue("@QuoteID", quoteID);
                objComm.Parameters.AddWithValue("@DealerIntegrationFlag", dealerIntegrationFlag);

                objComm.ExecuteNonQuery();
                // Success means only that no exception was thrown. The number of affected rows is
                // not checked, so an unknown QuoteID still returns true.
                bWriteSuccess = true;
            }
            finally
            {
                if (objConn != null && objConn.State == ConnectionState.Open) objConn.Close();
            }
            return bWriteSuccess;
        }

        public override void UpdateQuoteErrorStatusAndMessage(Guid quoteID, QuoteErrors errorStatus, string errorStatusMessage)
        {
            using (SqlConnection objConn = GetSqlConnection())
            {
                RemoteDataAccessSQLStatic.UpdateQuoteErrorStatusAndMessage(quoteID, errorStatus, errorStatusMessage, CommandTimeOut, objConn);
            }
        }

        public override List<Guid> GetQuotesForUserByDealerFlag(Guid userID, int quoteStatus, int dealerIntegrationFlag, DateTime minimumOrderDate)
        {
            // The default looks back 24 hours for pending quotes that were missed.
            return GetQuotesForUserByDealerFlag(userID, quoteStatus, dealerIntegrationFlag, minimumOrderDate, 24);
        }

        /// <summary>
        /// Gets the files that match the following criteria:
        /// a) Selected User  (Optional: All Users if not specified)
        /// b) Current State (Open, Order In Progress, Order Failed, Order Complete, MarkDone, Locked, Integration Complete, Integration Complete/Sync Complete w no JDEPO)
        /// c) Dealer Integration Flag state. (On, Off, Error)
        /// d) A Minimum order date.
        /// Does not do anything else.
        /// </summary>
        /// <param name="userID">User ID</param>
        /// <param name="quoteStatus">Current state or Open, Order In Progress, Order Failed, Order Complete, MarkDone, Locked, Integration Complete, Integration Complete/Sync Complete w no JDEPO</param>
        /// <param name="dealerIntegrationFlag">Dealer Integration flag for matching. (On, Off, Error)</param>
        /// <param name="minimumOrderDate">Minimum Order Date</param>
        /// <param name="pendingIntegrationTimeLimit">Number of hours (timezone adjusted) to look for 'missed' quotes. 
        /// This will look for quotes with Last Server Update NOT Greater than (now, Local) - the time limit</param>
        /// <returns>List of Files that match the criteria.</returns>
        public override List<Guid> GetQuotesForUserByDealerFlag(Guid userID, int quoteStatus, int dealerIntegrationFlag, DateTime minimumOrderDate, int pendingIntegrationTimeLimit)
        {
            SqlConnection objConn;
            SqlDataReader objDataReader = null;
            SqlCommand objComm;
            List<Guid> fileList = new List<Guid>();

            objConn = new SqlConnection();

            try
            {
                objConn.ConnectionString = sDataBaseLocation;
                objConn.Open();
                objComm = new SqlCommand("GetQuotesForUserByDealerFlag", objConn);
                objComm.CommandTimeout = CommandTimeOut;
                objComm.CommandType = CommandType.StoredProcedure;
                objComm.Parameters.AddWithValue("@UserID", userID);
                objComm.Parameters.AddWithValue("@QuoteStatus", quoteStatus);
                objComm.Parameters.AddWithValue("@DealerIntegrationFlag", dealerIntegrationFlag);

                //To get all qutoes, we send a min date that is the 'first' date we check (see CQuoteImportFlagAllQuotes) function.
                // In which case, we do not want to pass the minimum date, because we will exceed the SQL datetime limit.
                //We could make it null, and then check for it on the SQL side, but this is easier to add by fiat.
                DateTime alwaysReload = new DateTime(1753, 01, 01, 12, 0, 0, 0);

                if (minimumOrderDate > alwaysReload)
                    objComm.Parameters.AddWithValue("@MinimumOrderDate", minimumOrderDate);

                // Zero or a negative number leaves out the pending-integration window. The
                // procedure's own default then applies.
                if (pendingIntegrationTimeLimit > 0)
                    objComm.Parameters.AddWithValue("@PendingIntegrationTimeLimit", pendingIntegrationTimeLimit);

                objDataReader = objComm.ExecuteReader();

                while (objDataReader.Read())
                {
                    fileList.Add(objDataReader.GetGuid(0));
                }
            }
            finally
            {
                if (objConn != null && objConn.State == ConnectionState.Open) objConn.Close();
                if (objDataReader != null && objDataReader.IsClosed == false) objDataReader.Close();
            }
            return fileList;
        }
        #endregion
    }
}
