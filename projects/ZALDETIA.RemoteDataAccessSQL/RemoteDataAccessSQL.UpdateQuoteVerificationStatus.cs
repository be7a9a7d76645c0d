/*
 * Reads and writes quote verification status, client lists, client shipping defaults, job sites,
 * discount effective dates and client grouping data in SQL Server through ADO.NET. Most methods
 * open a connection, run one stored procedure or parameterized text query, and map the reader rows
 * into the list or object they return. When no rows match, they return an empty list, a default
 * value or null. Methods that take m_oLockObject serialize their database work on this instance,
 * while the shipping, job site, discount and grouping methods run without it. Every GetAllClients
 * overload funnels into MasterGetAllClients, which builds one SELECT from its flags, and the
 * grouping version and hierarchy reads wrap private overloads that take a connection owned by the
 * public method's using block.
 */
using System;

using System.Collections.Generic;
using System.IO.Compression;
using System.Data;
using System.Data.SqlClient;
using System.Text;

using TormeVex;
using ZALDETIA.IDataAccess;
using TormeVex.NameValue;
using TormeVex.Quotation;
using System.IO.Compression;


using Newtonsoft.Json;
using System.Security.Policy;
using System.Linq;
using System.Security.Cryptography;
using System.Web.Hosting;
using Newtonsoft.Json.Converters;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Runs the UpdateQuoteVerificationStatus stored procedure with the quote, the new status
        /// and the acting user, then optionally writes a StatusChanged history entry on the same
        /// open connection, and finally records the quote's last update time. The whole sequence
        /// runs inside m_oLockObject, so no other locked method on this instance can interleave
        /// between the status write, the history write and the timestamp.
        /// </summary>
        public override void UpdateQuoteVerificationStatus(System.Guid QuoteID, QuoteVerificationStatuses Status, System.Guid UserID, bool AddHistoryEntry)
        {
            lock (m_oLockObject)
            {
                using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(sDataBaseLocation))
                {
                    conn.Open();

                    using (System.Data.SqlClient.SqlCommand cmd = new System.Data.SqlClient.SqlCommand("UpdateQuoteVerificationStatus", conn))
                    {
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = CommandType.StoredProcedure;

                        CreateParams(cmd, "@QuoteID", SqlDbType.UniqueIdentifier, QuoteID);
                        // The enum is converted to a byte to match the TinyInt parameter, so a
                        // status whose underlying value falls outside 0 to 255 would raise an
                        // OverflowException before the procedure runs.
                        CreateParams(cmd, "@VerificationStatus", SqlDbType.TinyInt, Convert.ToByte(Status));
                        CreateParams(cmd, "@VerificationStatusUserID", SqlDbType.UniqueIdentifier, UserID);

                        cmd.ExecuteNonQuery();
                    }

                    // The history entry is saved only after ExecuteNonQuery has returned, so if
                    // the status update throws, no history row is written. SaveQuoteHistory
                    // receives the still open connection rather than opening its own.
                    if (AddHistoryEntry)
                    {
                        HistoryEntry newHistoryEntry = new HistoryEntry();
                        newHistoryEntry.ID = Guid.NewGuid();
                        newHistoryEntry.QuoteID = QuoteID;
                        newHistoryEntry.HistoryAction = HistoryAction.StatusChanged;
                        // The note uses the enum member name, so a Status of New produces "Quote
                        // verification status changed to: New".
                        newHistoryEntry.Note = "Quote verification status changed to: " + Status.ToString();
                        SaveQuoteHistory(newHistoryEntry, conn, DateTime.MinValue);
                    }

                    conn.Close();
                }
                // This runs after the connection's using block has disposed it but still inside
                // the lock, stamping the quote with the server's time rather than the local clock
                // and tagging the call with this method's name.
                this.SetLastUpdateTime(QuoteID, GetServerTime(), "UpdateQuoteVerificationStatus");
            }
        }

        public override QuoteVerificationStatuses GetQuoteVerificationStatus(Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                // Starts as New, so a quote for which the procedure returns no rows reports New
                // instead of failing.
                var ret = QuoteVerificationStatuses.New;
                using (var conn = new SqlConnection(sDataBaseLocation))
                {
                    conn.Open();
                    using (SqlCommand command = new SqlCommand("GetQuoteVerificationStatus", conn))
                    {
                        command.CommandType = CommandType.StoredProcedure;

                        command.Parameters.Add("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
                        command.Parameters[0].Value = QuoteID;


                        command.CommandTimeout = CommandTimeOut;

                        using (System.Data.SqlClient.SqlDataReader reader = command.ExecuteReader())
                        {
                            // Every returned row overwrites ret, so if the procedure yields
                            // several rows, the last one read decides the result.
                            while (reader.Read())
                            {
                                // The column value is converted to a byte and cast to the enum,
                                // mirroring how UpdateQuoteVerificationStatus stores the status as
                                // a TinyInt.
                                ret = (QuoteVerificationStatuses)Convert.ToByte(reader["QuoteVerificationStatus"]);
                            }

                            reader.Close();

                            conn.Close();
                        }
                    }
                }

                return ret;
            }
        }

        public override QuoteStatus GetQuoteStatus(Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                // The actual query lives in the static helper. This wrapper only supplies a
                // connection, the command timeout and the lock, and the using block disposes the
                // connection once the helper has returned.
                using (SqlConnection conn = this.GetSqlConnection())
                {
                    return RemoteDataAccessSQLStatic.GetQuoteStatus(conn, CommandTimeOut, QuoteID);
                }
            }

        }

        public override string GetClientName(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                string sClientName = "";
                // An empty Guid skips the database entirely and returns the empty string, which is
                // also what callers get when the client has no row or a null name.
                if (ClientID != Guid.Empty)
                {
                    // Uses m_sFENMEROConnectionNoEnlist rather than sDataBaseLocation, so this lookup
                    // may target a different connection than the other methods in this class.
                    using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(m_sFENMEROConnectionNoEnlist))
                    {
                        conn.Open();

                        using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("dbo.GetClientName", conn))
                        {

                            command.CommandType = CommandType.StoredProcedure;
                            command.Parameters.AddWithValue("@ClientID", ClientID);

                            using (System.Data.SqlClient.SqlDataReader reader = command.ExecuteReader())
                            {
                                // Only the first row and its first column are read. A DBNull there
                                // leaves sClientName as the empty string rather than throwing from
                                // GetString.
                                if (reader.Read())
                                {
                                    if (!reader.IsDBNull(0)) sClientName = reader.GetString(0);
                                }

                                reader.Close();

                                conn.Close();
                            }
                        }
                    }
                }

                return sClientName;
            }
        }


        /// <summary>
        /// Retrieves active RemoteAccess Clients.
        /// 
        /// Remote Access has its own logic on what can be viewed. 
        /// This function was created so an accurate list of Remote Access clients can be returned.
        /// </summary>
        /// <param name="isManufacturer">Manufacturer clients or distributor clients</param>
        /// <param name="filter">Account filter</param>
        /// <returns>Dataset of ClientInfo</returns>
        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, TormeVex.NameValue.SqlSearchList searchFields)
        {

            // The GetAllClients overloads differ only in which MasterGetAllClients flags they fix.
            // This one passes doBilling false, so the query selects Clients.* with the search
            // fields applied and no parent filter.
            return this.MasterGetAllClients(IsManufacturer, filter, searchFields, false, false, false, System.Guid.Empty, false);
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter Filter, TormeVex.NameValue.SqlSearchList searchFields,
          bool CheckForSubAccounts, bool SearchShipAddresses)
        {
            // Passing doBilling true selects the explicit billing column list. With
            // SearchShipAddresses also true, MasterGetAllClients forces CheckForSubAccounts on,
            // whatever the caller passed.
            return this.MasterGetAllClients(IsManufacturer, Filter, searchFields, true, CheckForSubAccounts, SearchShipAddresses, System.Guid.Empty, false);
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter Filter, TormeVex.NameValue.SqlSearchList searchFields, bool CheckForSubAccounts)
        {
            // Billing columns with an optional sub-account join, but ship addresses are never
            // searched from this overload.
            return this.MasterGetAllClients(IsManufacturer, Filter, searchFields, true, CheckForSubAccounts, false, System.Guid.Empty, false);
        }

        public override ActiveReportList GetAllConformanceTestActiveReports()
        {
            // Delegates to the shared report loader, naming the stored procedure that returns the
            // conformance test reports.
            return GetAllActiveReportsByStoredProcedure("GetAllConformanceTestActiveReports");
        }

        /// <summary>
        /// Doubles each single quote and turns every asterisk into the SQL LIKE wildcard. For
        /// example, "O'Brien*" becomes "O''Brien%". A null input is returned unchanged as null.
        /// </summary>
        private string SearchString(string input)
        {
            string output = input;

            if ((input != null))
            {
                output = input.Replace("'", "''");
                output = output.Replace("*", "%");
            }
            return output;
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter)
        {

            // No search fields and doBilling false give the plain Clients.* query filtered only by
            // status and, for non-manufacturers, by the current user.
            return this.MasterGetAllClients(IsManufacturer, filter, null, false, false, false, System.Guid.Empty, false);
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter Filter, bool CheckForSubAccounts)
        {
            return this.MasterGetAllClients(IsManufacturer, Filter, null, true, CheckForSubAccounts, false, System.Guid.Empty, false);
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, System.Guid ParentClientID)
        {
            // A non-empty ParentClientID makes MasterGetAllClients join through ClientsToClients
            // and add an EXISTS test, so only children of that parent are returned.
            return this.MasterGetAllClients(IsManufacturer, filter, null, false, false, false, ParentClientID, false);
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, TormeVex.NameValue.SqlSearchList searchFields, System.Guid ParentClientID, bool ExcludeParent)
        {
            // ExcludeParent adds a clause that drops the parent's own row, which only has an
            // effect when ParentClientID is not empty, because the clause is appended inside the
            // parent branch.
            return this.MasterGetAllClients(IsManufacturer, filter, searchFields, false, false, false, ParentClientID, ExcludeParent);
        }

        public override System.Data.DataSet GetAllClients(bool IsManufacturer, TormeVex.ClientFilter filter, System.Guid ParentClientID, bool ExcludeParent)
        {
            return this.MasterGetAllClients(IsManufacturer, filter, null, false, false, false, ParentClientID, ExcludeParent);
        }

        /// <summary>
        /// Builds one text SELECT in three parts: a column list chosen by doBilling, a FROM clause
        /// chosen by doBilling, parentClientID and isManufacturer, and a WHERE clause chosen by
        /// filter plus optional search, parent and exclusion terms, always ordered by
        /// IntegrationID. Parameters are collected on cmdWhere while the text grows. The result is
        /// filled into a DataSet table named "Clients" under m_oLockObject.
        /// </summary>
        public DataSet MasterGetAllClients(bool isManufacturer, ClientFilter filter, SqlSearchList searchFields, bool doBilling, bool checkForSubAccounts, bool searchShipAddresses, Guid parentClientID, bool excludeParent)
        {
            lock (m_oLockObject)
            {
                using (SqlConnection conn = this.GetSqlConnection())
                {
                    string where = null;
                    // The command is created before the SQL text exists so that each branch can
                    // add its parameters to it as it appends the matching clause. It only gets its
                    // text and connection at the end.
                    SqlCommand cmdWhere = new SqlCommand();

                    // Searching ship addresses with billing columns turns on the sub-account join
                    // as well, so the ParentClientID column and the ClientsToClients left join are
                    // added in that case.
                    if (doBilling & searchShipAddresses)
                    {
                        checkForSubAccounts = true;
                    }

                    // build where clause
                    if (doBilling)
                    {
                        where = "SELECT Clients.ClientID, Clients.IntegrationID, Clients.ClientName, Clients.BillAddress1, Clients.BillAddress2, Clients.BillAddress3, Clients.BillCity, Clients.BillState, Clients.BillZip, Clients.BillPhone, Clients.BillFax, Clients.BillName, Clients.Comment, Clients.BillCountry, Clients.Status, Clients.BillCounty, Clients.ExtraField1, Clients.ExtraField2, Clients.ExtraField3, Clients.ExtraField4, Clients.BillTo, Clients.CreditBalance, Clients.IntegrationID2, Clients.OrderIntegrationAssembly, Clients.OrderIntegrationClass, Clients.OrderIntegrationCaption ";
                        // The extra ParentClientID column refers to ClientsToClients, so it is
                        // only valid together with the LEFT OUTER JOIN that the FROM section adds
                        // under the same flag.
                        if (checkForSubAccounts)
                        {
                            where += ", ClientsToClients.ClientID AS ParentClientID ";
                        }
                    }
                    else
                    {
                        where = "SELECT Clients.* ";
                    }

                    // In the billing branch the joins are stacked independently: UsersToClients
                    // for non-manufacturers, ClientsToClients for sub-accounts and
                    // ClientsShipAddresses for ship address search. Each join is present only when
                    // the WHERE or search text below can refer to it.
                    if (doBilling)
                    {
                        where += "FROM Clients WITH (NOLOCK) ";

                        // Non-manufacturer WHERE clauses filter on UsersToClients.UserID, so this
                        // join must be present whenever isManufacturer is false.
                        if (!isManufacturer)
                        {
                            where += "INNER JOIN UsersToClients WITH (NOLOCK) ON Clients.ClientID = UsersToClients.ClientID ";
                        }
                        if (checkForSubAccounts)
                        {
                            where += "LEFT OUTER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.ChildClientID ";
                        }
                        if (searchShipAddresses)
                        {
                            where += "LEFT OUTER JOIN ClientsShipAddresses WITH (NOLOCK) ON Clients.DefaultShipAddressID = ClientsShipAddresses.ID ";
                        }
                    }
                    else if (parentClientID != System.Guid.Empty)
                    {
                        // In the non-billing parent case, ClientsToClients is inner joined on the
                        // child side. Non-manufacturers also get UsersToClients so their user
                        // filter below can bind.
                        if (isManufacturer == true)
                        {
                            where += "FROM Clients WITH (NOLOCK) INNER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.ChildClientID ";
                        }
                        else
                        {
                            where += "FROM Clients WITH (NOLOCK) INNER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.ChildClientID INNER JOIN UsersToClients WITH (NOLOCK) ON UsersToClients.ClientID = Clients.ClientID ";
                        }
                    }
                    else
                    {
                        // Without billing or a parent, manufacturers read Clients directly, while
                        // other users reach Clients through Users and UsersToClients, limiting the
                        // rows to clients linked to a user.
                        if (isManufacturer)
                        {
                            where += "FROM Clients WITH (NOLOCK) ";
                        }
                        else
                        {
                            where += "FROM Users WITH (NOLOCK) INNER JOIN (Clients WITH (NOLOCK) INNER JOIN UsersToClients WITH (NOLOCK) ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID ";
                        }
                    }

                    // Manufacturers filter only on status, whereas every other caller is also
                    // restricted to clients linked to this instance's UserID. Each branch emits
                    // exactly one WHERE, which the later AND clauses depend on.
                    if (isManufacturer)
                    {
                        switch (filter)
                        {
                            case ClientFilter.ActiveOnly:
                                // ActiveOnly treats a null Status as active, so clients that never
                                // had a status set still appear.
                                cmdWhere.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.Active));
                                where += "WHERE (Clients.Status IS NULL OR Clients.Status = @Status) ";
                                break;

                            case ClientFilter.InactiveOnly:
                                cmdWhere.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.InActive));
                                where += "WHERE Clients.Status = @Status ";
                                break;

                            // All for manufacturers still requires Status to equal the active or
                            // inactive value, so rows with a null Status are left out here even
                            // though ActiveOnly includes them.
                            case ClientFilter.All:
                                cmdWhere.Parameters.AddWithValue("@StatusActive", Convert.ToInt32(StatusTypes.Active));
                                cmdWhere.Parameters.AddWithValue("@StatusInactive", Convert.ToInt32(StatusTypes.InActive));
                                where += "WHERE Clients.Status = @StatusActive or Clients.Status = @StatusInactive ";
                                break;

                            // Any other filter value yields the always-true WHERE 1=1, so the
                            // search, parent and exclusion clauses appended afterwards can start
                            // with AND and still form valid SQL.
                            default:
                                where += "WHERE 1=1 ";
                                break;
                        }
                    }
                    else
                    {
                        // The user ID is bound as its string form. Every non-manufacturer branch
                        // references @UserID, so it is added before the switch.
                        cmdWhere.Parameters.AddWithValue("@UserID", this.UserID.ToString());
                        switch (filter)
                        {
                            case ClientFilter.ActiveOnly:
                                cmdWhere.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.Active));
                                where += "WHERE UsersToClients.UserID = @UserID AND (Clients.Status IS NULL OR Clients.Status = @Status) ";
                                break;
                            case ClientFilter.InactiveOnly:
                                cmdWhere.Parameters.AddWithValue("@Status", Convert.ToInt32(StatusTypes.InActive));
                                where += "WHERE UsersToClients.UserID = @UserID AND Clients.Status = @Status ";
                                break;
                            // There is no All case in this switch, so All and any other value
                            // restrict the rows only to the current user's clients, with no status
                            // test.
                            default:
                                where += "WHERE UsersToClients.UserID = @UserID ";
                                break;
                        }
                    }

                    // The search helper receives where by reference and may append its own
                    // conditions to it. Ship address searching is passed through so it can refer
                    // to the ClientsShipAddresses join added above.
                    if ((searchFields != null))
                    {
                        bool bbrackets = true;
                        TormeVex.Clients.GetWhereCondition(ref where, searchFields, ref bbrackets, searchShipAddresses, TormeVex.DataProviderType.SqlServer);
                    }

                    // The EXISTS subquery ignores ClientsToClients links whose Deleted flag is set
                    // and keeps only clients that are children of the given parent.
                    if ((parentClientID != System.Guid.Empty))
                    {
                        cmdWhere.Parameters.AddWithValue("@ParentClientID", parentClientID);
                        where += "AND EXISTS (SELECT ChildClientID FROM ClientsToClients WITH (NOLOCK) WHERE (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0) AND ClientsToClients.ClientID = @ParentClientID AND Clients.ClientID = ClientsToClients.ChildClientID) ";

                        // The parent's own ID is bound a second time under @ClientID so the parent
                        // row is filtered out of its own child list.
                        if (excludeParent)
                        {
                            cmdWhere.Parameters.AddWithValue("@ClientID", parentClientID);
                            where += "AND Clients.ClientID <> @ClientID ";
                        }
                    }

                    where += "ORDER BY Clients.IntegrationID";

                    // For example, a manufacturer with ActiveOnly, doBilling false, no search
                    // fields and an empty parent ends with "SELECT Clients.* FROM Clients WITH
                    // (NOLOCK) WHERE (Clients.Status IS NULL OR Clients.Status = @Status) ORDER BY
                    // Clients.IntegrationID".
                    cmdWhere.CommandText = where;
                    cmdWhere.Connection = conn;
                    cmdWhere.CommandType = CommandType.Text;

                    // SqlDataAdapter.Fill opens the connection itself when it is closed and
                    // restores its prior state afterwards, so the method works whether or not
                    // GetSqlConnection returns an open connection.
                    SqlDataAdapter adapter = new SqlDataAdapter(cmdWhere);
                    DataSet dsClients = new DataSet();
                    adapter.Fill(dsClients, "Clients");

                    return dsClients;
                }
            }

        }


        /// <summary>
        /// Call the sp to clear the client default shipping. This can be called by external applications to update the database
        /// 
        /// </summary>
        /// <param name="ClientID">Client GUID value to update</param>
        public override void ResetClientShippingDefault(System.Guid ClientID)
        {
            // Unlike the quote and client list methods above, this one opens its connection
            // outside m_oLockObject, so concurrent calls on the same instance are not serialized
            // by that lock.
            using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("dbo.ClearClientShippingDefault", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ClientID", ClientID);
                    command.ExecuteNonQuery();
                }
                conn.Close();
            }
        }

        /// <summary>
        /// Call the sp to store the client default shipping. This can be called by external applications to update the database
        /// </summary>
        public override void SetClientShippingDefault(System.Guid ID, bool flag)
        {
            // The flag is bound to @Default and the ID to @ID, both passed straight to the stored
            // procedure. Like the reset method, it runs without m_oLockObject.
            using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("dbo.SetClientShippingDefault", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ID", ID);
                    command.Parameters.AddWithValue("@Default", flag);
                    command.ExecuteNonQuery();
                    conn.Close();
                }
            }
        }

        /// <summary>
        /// Gets a collection of JobSite objects for a specific client.
        /// 
        /// If no job site records are found, an empty collection is returned.
        /// </summary>
        /// <param name="ClientID">ID of the client</param>
        /// <returns>JobSiteColletion</returns>
        public override JobSiteList GetJobSitesForClient(System.Guid ClientID)
        {
            // The list is created before the query, so a client with no job sites gets an empty
            // list, never null.
            JobSiteList ret = new JobSiteList();

            using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("dbo.GetJobSitesForClient", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ClientID", ClientID);

                    using (System.Data.SqlClient.SqlDataReader dr = command.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            // Each row is mapped by FillJobSite, so the column mapping for a job
                            // site is shared with GetJobSite.
                            JobSite row = FillJobSite(dr);
                            ret.Add(row);
                        }

                        dr.Close();

                        conn.Close();
                    }
                }
            }

            return ret;
        }

        public override JobSite GetJobSite(System.Guid JobSiteID)
        {
            // A missing job site yields a freshly constructed JobSite rather than null, so callers
            // cannot test for null to detect that no row matched.
            JobSite ret = new JobSite();

            using (System.Data.SqlClient.SqlConnection conn = new System.Data.SqlClient.SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (System.Data.SqlClient.SqlCommand command = new System.Data.SqlClient.SqlCommand("dbo.GetJobSite", conn))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.AddWithValue("@JobSiteID", JobSiteID);

                    using (System.Data.SqlClient.SqlDataReader dr = command.ExecuteReader())
                    {
                        // Only the first row is read, even if the procedure returns several.
                        if (dr.Read())
                        {
                            ret = FillJobSite(dr);
                        }

                        dr.Close();

                        conn.Close();
                    }
                }
            }

            return ret;
        }

        public override DataSet GetAllClients(bool IsManufacturer)
        {

            // default(ClientFilter) is the enum's zero value, which goes through the same status
            // switch in MasterGetAllClients as any explicit filter.
            TormeVex.ClientFilter fFilter = default(TormeVex.ClientFilter);
            return this.MasterGetAllClients(IsManufacturer, fFilter, null, false, false, false, System.Guid.Empty, false);
        }
        /// <summary>
        /// Groups the client's discount effective date rows by discount name. Each key maps to
        /// every effective date row for discounts carrying that name, in reader order.
        /// </summary>
        public override Dictionary<string, List<ClientDiscountEffectiveDate>> GetClientDiscountEffectiveDates(Guid clientId)
        {
            var ret = new Dictionary<string, List<ClientDiscountEffectiveDate>>();

            var query = @"SELECT d.DiscountName, ed.DiscountID, ed.Value, ed.PresetDiscountID, ed.StartDate, ed.EndDate
                                FROM Discounts d
                                INNER JOIN ClientDiscountEffectiveDates ed
                                ON ed.DiscountID = d.DiscountID
                                WHERE ed.ClientID = @ClientId";

            using (var conn = new SqlConnection(this.ConnectionString))
            {
                using (var cmd = new SqlCommand(query, conn))
                {
                    // The client ID is bound as a parameter rather than concatenated into the
                    // query text.
                    cmd.Parameters.Add(new SqlParameter("ClientId", clientId));

                    conn.Open();

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var discountName = string.Empty;
                            // Rows whose DiscountName is null are skipped entirely, so they never
                            // appear in the dictionary under any key.
                            if (reader[0] != DBNull.Value)
                            {
                                discountName = reader[0].ToString();


                                List<ClientDiscountEffectiveDate> discountItemsByName = null;
                                // The first row for a name creates its list, and later rows append
                                // to it. For example, two rows named "Volume" and one named
                                // "Promo" give two keys, with lists of two and one entries.
                                if (!ret.TryGetValue(discountName, out discountItemsByName))
                                {
                                    discountItemsByName = new List<ClientDiscountEffectiveDate>();
                                    ret.Add(discountName, discountItemsByName);
                                }

                                var customEffectiveDate = new ClientDiscountEffectiveDate();
                                customEffectiveDate.ClientID = clientId;

                                if (reader[1] != DBNull.Value)
                                {
                                    customEffectiveDate.DiscountID = (Guid)reader[1];
                                }
                                if (reader[2] != DBNull.Value)
                                {
                                    // The Value column is stored as the entry's Percent, converted
                                    // to a float. Null columns leave the corresponding property at
                                    // its default.
                                    customEffectiveDate.Percent = Convert.ToSingle(reader[2]);
                                }
                                if (reader[3] != DBNull.Value)
                                {
                                    customEffectiveDate.PresetDiscountID = (Guid)reader[3];
                                }
                                if (reader[4] != DBNull.Value)
                                {
                                    customEffectiveDate.StartDate = Convert.ToDateTime(reader[4]);
                                }
                                if (reader[5] != DBNull.Value)
                                {
                                    customEffectiveDate.EndDate = Convert.ToDateTime(reader[5]);
                                }

                                discountItemsByName.Add(customEffectiveDate);
                            }
                        }
                    }

                }
            }
            return ret;
        }

        public override PresetDiscountEffectiveDateList GetEffectiveDatesForPresetDiscount(Guid presetId)
        {
            var ret = new PresetDiscountEffectiveDateList();

            // Percent, StartDate and LastUpdated are read without a DBNull check, so a null in any
            // of them makes the Convert call throw. Only EndDate may be null.
            var query = @"SELECT [Percent], StartDate, EndDate, LastUpdated
                                FROM PresetDiscountEffectiveDate
                                WHERE PresetDiscountID = @PresetId";

            using (var conn = new SqlConnection(this.ConnectionString))
            {
                using (var cmd = new SqlCommand(query, conn))
                {
                    cmd.Parameters.Add(new SqlParameter("PresetId", presetId));

                    conn.Open();

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var presetEffectiveDate = new PresetDiscountEffectiveDate();
                            // Each entry is stamped with the requested preset ID rather than one
                            // read from the row, because the query does not select that column.
                            presetEffectiveDate.PresetDiscountID = presetId;

                            presetEffectiveDate.Percent = Convert.ToSingle(reader[0]);
                            presetEffectiveDate.StartDate = Convert.ToDateTime(reader[1]);
                            if (reader[2] != DBNull.Value)
                            {
                                presetEffectiveDate.EndDate = Convert.ToDateTime(reader[2]);
                            }
                            presetEffectiveDate.LastUpdated = Convert.ToDateTime(reader[3]);

                            ret.Add(presetEffectiveDate);
                        }
                    }

                }
            }
            return ret;
        }


        public override ClientGroupingVersionList GetAllClientVersions(Guid groupID)
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                // The public wrapper owns the connection's lifetime, and the private overload only
                // uses it.
                return GetAllClientVersions(conn, groupID);
            }
        }


        /// <summary>
        /// The private query orders versions by VersionNumber descending, so the first element is
        /// the highest numbered version. A grouping with no versions returns null.
        /// </summary>
        public override ClientGroupingVersion GetCurrentClientVersion(Guid groupID)
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                ClientGroupingVersionList groupVersions = this.GetAllClientVersions(conn, groupID);

                if (groupVersions.Count > 0)
                {
                    return (groupVersions[0]);
                }
                else
                {
                    return null;
                }
            }
        }

        /// <summary>
        /// Executes directly on conn, so conn must already be open. Rows come back newest version
        /// number first, and each supplies the ID, number and date. GetInt32 and GetDateTime throw
        /// on a null column.
        /// </summary>
        private ClientGroupingVersionList GetAllClientVersions(SqlConnection conn, Guid groupID)
        {
            ClientGroupingVersionList ret = new ClientGroupingVersionList();

            using (SqlCommand cmd = new SqlCommand("Select ClientGroupVersionID, ClientGroupVersionNumber, ClientGroupVersionDate From ClientGroupVersions Where ClientGroupingID = @groupID Order By ClientGroupVersionNumber Desc", conn))
            {
                cmd.Parameters.AddWithValue("@groupID", groupID);

                using (System.Data.SqlClient.SqlDataReader drGroupVersions = cmd.ExecuteReader())
                {
                    while (drGroupVersions.Read())
                    {
                        ClientGroupingVersion clientGroupingVersion = new ClientGroupingVersion();

                        clientGroupingVersion.VersionID = drGroupVersions.GetInt32(0);
                        clientGroupingVersion.VersionNumber = drGroupVersions.GetInt32(1);
                        clientGroupingVersion.VersionDate = drGroupVersions.GetDateTime(2);

                        ret.Add(clientGroupingVersion);
                    }
                }
            }

            return ret;
        }

        public override ClientGroupingVersion GetClientVersion(int versionID)
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                return GetClientVersion(conn, versionID);
            }
        }

        /// <summary>
        /// Returns null when no version has the given ID. Otherwise it fills the ID, number and
        /// date from the single matching row.
        /// </summary>
        private ClientGroupingVersion GetClientVersion(SqlConnection conn, int versionID)
        {
            ClientGroupingVersion ret = null;

            using (SqlCommand cmd = new SqlCommand("SELECT ClientGroupVersionID, ClientGroupVersionNumber, ClientGroupVersionDate, ClientGroupVersionInfo\r\n                                                        FROM ClientGroupVersions WHERE(ClientGroupVersionID = @versionID)", conn))
            {
                cmd.Parameters.AddWithValue("@versionID", versionID);

                using (System.Data.SqlClient.SqlDataReader drGroupVersions = cmd.ExecuteReader())
                {
                    if (drGroupVersions.Read())
                    {
                        ret = new ClientGroupingVersion();

                        ret.VersionID = drGroupVersions.GetInt32(0);
                        ret.VersionNumber = drGroupVersions.GetInt32(1);
                        ret.VersionDate = drGroupVersions.GetDateTime(2);
                    }
                }
            }

            return ret;
        }

        public override ClientGroupingHierarchyList GetAllClientGroupingHierarchies()
        {
            using (SqlConnection conn = this.GetSqlConnection())
            {
                // Passing -1 means no distributor filter, because the private overload adds its
                // WHERE clause only for IDs above zero.
                return GetAllClientGroupingHierarchies(conn, -1);
            }
        }

        private ClientGroupingHierarchyList GetAllClientGroupingHierarchies(SqlConnection conn, int distributorID)
        {
            ClientGroupingHierarchyList retList = new ClientGroupingHierarchyList();
            using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, LastUpdated FROM ClientGroupingHierarchies", conn))
            {
                // Zero and negative IDs load every hierarchy. A positive ID restricts the list to
                // that distributor.
                if (distributorID > 0)
                {
                    cmd.CommandText += " WHERE DistributorID = @DistributorID";
                    cmd.Parameters.AddWithValue("@DistributorID", distributorID);
                }

                using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        ClientGroupingHierarchy clientGroupingHierarchy = new ClientGroupingHierarchy();

                        clientGroupingHierarchy.ID = dr.GetInt32(0);
                        // Name is read with GetString without a null check, so a hierarchy with a
                        // null name makes this call throw. A null LastUpdated just leaves the
                        // property unset.
                        clientGroupingHierarchy.Name = dr.GetString(1);
                        if (!dr.IsDBNull(2))
                        {
                            clientGroupingHierarchy.LastUpdated = dr.GetDateTime(2);
                        }
                        retList.Add(clientGroupingHierarchy);
                    }
                }
            }

            return retList;
        }

        /// <summary>
        /// Loads the client groupings in one pass, then reuses the same command to attach client
        /// IDs and child grouping IDs through a dictionary keyed by grouping ID. Only groupings
        /// returned by the first query receive links. hierarchyID -1 selects groupings with no
        /// hierarchy, a positive value selects one hierarchy, and zero or any other negative value
        /// applies no hierarchy filter.
        /// </summary>
        public override ClientGroupingForAdminList GetAllClientGroupings(bool forVendorExport, bool loadChildGroupIDs, bool loadClientIDs, int hierarchyID)
        {
            ClientGroupingForAdminList retList = new ClientGroupingForAdminList();
            using (SqlConnection conn = this.GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("" +
                        "SELECT " +
                        "ClientGroupingID, " +
                        "GroupBackendName, " +
                        "GroupType, " +
                        "IntegrationID, " +
                        "IntegrationID2, " +
                        "Deleted, " +
                        "HierarchyID, " +
                        "HierarchyLevel, " +
                        "ExcludeFromVendorExport, " +
                        "GroupHierarchyID " +
                        "FROM " +
                        "ClientGroupings", conn))
                {
                    // For vendor export, only the export exclusion flag is tested and the Deleted
                    // flag is not, so deleted groupings that are not excluded from export are
                    // still returned. Otherwise, deleted groupings are removed.
                    if (forVendorExport)
                    {
                        cmd.CommandText += " WHERE (ExcludeFromVendorExport IS NULL OR ExcludeFromVendorExport = 0)";
                    }
                    else
                    {
                        cmd.CommandText += " WHERE (Deleted IS NULL OR Deleted = 0)";
                    }

                    // Both branches start with AND because the vendor or deleted test above always
                    // supplies the WHERE.
                    if (hierarchyID == -1)
                    {
                        cmd.CommandText += " AND HierarchyID IS NULL";
                    }
                    else if (hierarchyID > 0)
                    {
                        cmd.CommandText += " AND HierarchyID = @HierarchyID";
                        cmd.Parameters.AddWithValue("@HierarchyID", hierarchyID);
                    }

                    // The dictionary lets the later link queries find a grouping by ID in constant
                    // time, and it is filled only when at least one of the link loads is
                    // requested.
                    Dictionary<Guid, ClientGroupingForAdmin> dictionary = new Dictionary<Guid, ClientGroupingForAdmin>();

                    using (System.Data.SqlClient.SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            ClientGroupingForAdmin clientGroupingForAdmin = new ClientGroupingForAdmin();

                            clientGroupingForAdmin.ClientGroupingID = dr.GetGuid(0);

                            if (!dr.IsDBNull(1))
                            {
                                clientGroupingForAdmin.GroupBackendName = dr.GetString(1);
                            }

                            if (!dr.IsDBNull(2))
                            {
                                clientGroupingForAdmin.GroupType = dr.GetString(2);
                            }

                            if (!dr.IsDBNull(3))
                            {
                                clientGroupingForAdmin.IntegrationID = dr.GetString(3);
                            }

                            if (!dr.IsDBNull(4))
                            {
                                clientGroupingForAdmin.IntegrationID2 = dr.GetString(4);
                            }

                            if (!dr.IsDBNull(5))
                            {
                                clientGroupingForAdmin.Deleted = dr.GetBoolean(5);
                            }

                            if (!dr.IsDBNull(6))
                            {
                                clientGroupingForAdmin.HierarchyID = dr.GetInt32(6);
                            }

                            if (!dr.IsDBNull(7))
                            {
                                // HierarchyLevel is read as a byte, so the column must be a
                                // tinyint for GetByte to succeed.
                                clientGroupingForAdmin.HierarchyLevel = dr.GetByte(7);
                            }

                            if (!dr.IsDBNull(8))
                            {
                                clientGroupingForAdmin.ExcludeFromVendorExport = dr.GetBoolean(8);
                            }

                            if (!dr.IsDBNull(9))
                            {
                                clientGroupingForAdmin.GroupHierarchyID = dr.GetInt32(9);
                            }

                            retList.Add(clientGroupingForAdmin);

                            if (loadClientIDs || loadChildGroupIDs)
                            {
                                // Dictionary.Add throws on a repeated key, so two rows with the
                                // same ClientGroupingID would abort the load whenever links are
                                // requested.
                                dictionary.Add(clientGroupingForAdmin.ClientGroupingID, clientGroupingForAdmin);
                            }
                        }
                    }

                    // The command is reused for the link queries, which take no parameters, so
                    // @HierarchyID is removed before the text changes. The first reader's using
                    // block has already closed it, which the same command and connection need
                    // before they execute again.
                    cmd.Parameters.Clear();

                    if (loadClientIDs)
                    {
                        // When selecting groupings without a hierarchy, every client link is
                        // loaded. In all other cases, links marked CreatedByFlattening are
                        // skipped.
                        if (hierarchyID == -1)
                        {
                            cmd.CommandText = "select ClientGroupingID, ClientID from ClientsToClientGroupings";
                        }
                        else
                        {
                            cmd.CommandText = "select ClientGroupingID, ClientID from ClientsToClientGroupings where (CreatedByFlattening is null or CreatedByFlattening = 0)";
                        }
                        using (SqlDataReader drIDs = cmd.ExecuteReader())
                        {
                            Guid clientGroupingID;
                            Guid clientID;
                            ClientGroupingForAdmin clientGroup;

                            while (drIDs.Read())
                            {
                                clientGroupingID = drIDs.GetGuid(0);
                                clientID = drIDs.GetGuid(1);

                                // Links whose grouping was filtered out of the first query are
                                // read but dropped, because TryGetValue finds no entry for them.
                                if (dictionary.TryGetValue(clientGroupingID, out clientGroup))
                                {
                                    clientGroup.ClientIDs.Add(clientID);
                                }
                            }
                        }
                    }

                    if (loadChildGroupIDs)
                    {
                        // Child links are attached to the parent grouping's ChildGroupingIDs, and
                        // again only parents present in the dictionary receive them.
                        cmd.CommandText = "select ParentID, ChildID from ClientGroupingsToClientGroupings";

                        using (SqlDataReader drIDs = cmd.ExecuteReader())
                        {
                            Guid clientGroupingID;
                            Guid childGroupID;
                            ClientGroupingForAdmin clientGroup;

                            while (drIDs.Read())
                            {
                                clientGroupingID = drIDs.GetGuid(0);
                                childGroupID = drIDs.GetGuid(1);

                                if (dictionary.TryGetValue(clientGroupingID, out clientGroup))
                                {
                                    clientGroup.ChildGroupingIDs.Add(childGroupID);
                                }
                            }
                        }
                    }
                }
            }
            return retList;
        }
    }
}
