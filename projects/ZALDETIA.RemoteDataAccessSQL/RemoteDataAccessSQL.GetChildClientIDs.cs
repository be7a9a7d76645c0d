/*
 * Reads client links, quote owners, client lookups, shipping addresses and special-order line
 * items from SQL Server through ADO.NET. Each public method opens its own connection from
 * sDataBaseLocation, runs one command, turns the rows into lists, Guids or DataSets, and disposes
 * everything before returning. The three client-link readers serialize on the shared
 * m_oLockObject; the other methods take no lock. Link rows in ClientsToClients count as live when
 * Deleted is NULL or 0. GetSpecialOrderLines builds its SQL from the SwitchToLatestDBSchemaVersion
 * flag, an AppConfig switch and a fragment supplied by the caller.
 */
using System;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia;
using ZALDETIA.RemoteDataAccess;
using System.Collections.Generic;
using System.Data;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns the child IDs of every live link whose ClientID equals ParentClientID. Duplicate
        /// links produce duplicate IDs, since the query has no DISTINCT. The result is an empty
        /// list, never null, when nothing matches.
        /// </summary>
        public override List<Guid> GetChildClientIDs(Guid ParentClientID)
        {
            // GetParentClients and GetChildClients take the same lock object, so these three reads
            // never run at the same time on one instance.
            lock (m_oLockObject)
            {
                var guidList = new List<Guid>();
                using (var sqlConnection = new SqlConnection {ConnectionString = sDataBaseLocation})
                {
                    sqlConnection.Open();
                    using (var sqlCommand = new SqlCommand("SELECT ChildClientID FROM ClientsToClients WHERE (Deleted IS NULL OR Deleted = 0) AND ClientID = @ClientID", sqlConnection))
                    {
                        sqlCommand.Parameters.AddWithValue("@ClientID", ParentClientID);
                        sqlCommand.CommandTimeout = CommandTimeOut;
                        sqlCommand.CommandType = CommandType.Text;
                        using (var sqlDataReader = sqlCommand.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                // A NULL ChildClientID is skipped rather than passed to GetGuid,
                                // which would throw on DBNull.
                                if (!sqlDataReader.IsDBNull(0))
                                    guidList.Add(sqlDataReader.GetGuid(0));
                            }
                            sqlDataReader.Close();
                            sqlConnection.Close();
                            return guidList;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns each client that is a parent in at least one live link, as an ID and name pair.
        /// When IsManufacturer is false, the list is limited to clients tied to the current UserID
        /// through UsersToClients.
        /// </summary>
        public override NameGUIDList GetParentClients(bool IsManufacturer)
        {
            lock (m_oLockObject)
            {
                string str;
                var nameGuidList = new NameGUIDList();
                using (var sqlConnection = new SqlConnection())
                {
                    sqlConnection.ConnectionString = sDataBaseLocation;
                    sqlConnection.Open();
                    // The trailing space in this text matters: the non-manufacturer branch appends
                    // "INNER JOIN" with no leading space, so the space here is all that separates
                    // the two parts.
                    str =
                        "SELECT DISTINCT ClientsToClients.ClientID, Clients.ClientName FROM ClientsToClients INNER JOIN Clients ON ClientsToClients.ClientID = Clients.ClientID ";
                    // Both branches keep the Deleted filter. Only the user branch adds the
                    // UsersToClients join and the @UserID condition.
                    if (!IsManufacturer)
                        str = str + "INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID WHERE UsersToClients.UserID = @UserID AND (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0)";
                    else
                        str += " WHERE (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0)";
                    using (var sqlCommand = new SqlCommand(str, sqlConnection))
                    {
                        // This test must match the one that built the SQL. @UserID is declared
                        // only when the text refers to it; otherwise SQL Server rejects the
                        // command for a missing parameter.
                        if (!IsManufacturer)
                            sqlCommand.Parameters.AddWithValue("@UserID", UserID);
                        sqlCommand.CommandTimeout = CommandTimeOut;
                        sqlCommand.CommandType = CommandType.Text;
                        using (var sqlDataReader = sqlCommand.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                // Rows with a NULL ID or a NULL name are dropped. Clients
                                // therefore appear only when both values exist.
                                if (!sqlDataReader.IsDBNull(0) && !sqlDataReader.IsDBNull(1))
                                {
                                    NameGUID nameGuid = new NameGUID();
                                    nameGuid.ID = sqlDataReader.GetGuid(0);
                                    nameGuid.Name = sqlDataReader.GetString(1);
                                    nameGuidList.Add(nameGuid);
                                }
                            }
                            sqlDataReader.Close();
                            sqlConnection.Close();
                            return nameGuidList;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Mirrors GetParentClients, but it lists clients that appear as ChildClientID in a live
        /// link. The name is looked up for the child. In the non-manufacturer branch, the user
        /// filter applies to the child client's UsersToClients rows.
        /// </summary>
        public override NameGUIDList GetChildClients(bool IsManufacturer)
        {
            lock (m_oLockObject)
            {
                string str;
                var nameGuidList = new NameGUIDList();
                using (var sqlConnection = new SqlConnection())
                {
                    sqlConnection.ConnectionString = sDataBaseLocation;
                    sqlConnection.Open();
                    // The join is on ChildClientID, so Clients.ClientID here, and in the appended
                    // UsersToClients join, refers to the child and not the parent.
                    str =
                        "SELECT DISTINCT ClientsToClients.ChildClientID, Clients.ClientName FROM ClientsToClients INNER JOIN Clients ON ClientsToClients.ChildClientID = Clients.ClientID ";
                    if (!IsManufacturer)
                        str = str + "INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID WHERE UsersToClients.UserID = @UserID AND (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0)";
                    else
                        str += " WHERE (ClientsToClients.Deleted IS NULL OR ClientsToClients.Deleted = 0)";
                    using (var sqlCommand = new SqlCommand(str, sqlConnection))
                    {
                        if (!IsManufacturer)
                            sqlCommand.Parameters.AddWithValue("@UserID", UserID);
                        sqlCommand.CommandTimeout = CommandTimeOut;
                        sqlCommand.CommandType = CommandType.Text;
                        using (var sqlDataReader = sqlCommand.ExecuteReader())
                        {
                            while (sqlDataReader.Read())
                            {
                                if (!sqlDataReader.IsDBNull(0) && !sqlDataReader.IsDBNull(1))
                                {
                                    NameGUID nameGuid = new NameGUID();
                                    nameGuid.ID = sqlDataReader.GetGuid(0);
                                    nameGuid.Name = sqlDataReader.GetString(1);
                                    nameGuidList.Add(nameGuid);
                                }
                            }
                            sqlDataReader.Close();
                            sqlConnection.Close();
                            return nameGuidList;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Runs the DeleteClientsToClients stored procedure on a connection the caller supplies and
        /// must already have opened. A parameter is added only when its nullable ID has a value.
        /// Passing only a child ID removes that child's links, whatever their parent. No
        /// CommandTimeout is set, so the SqlCommand default of 30 seconds applies.
        /// </summary>
        private void DeleteClientsToClients(Guid? gClientID, Guid? gChildClientID, SqlConnection pplusConn)
        {
            var sqlCommand = new SqlCommand("DeleteClientsToClients", pplusConn);
            sqlCommand.CommandType = CommandType.StoredProcedure;
            if (gClientID.HasValue)
                sqlCommand.Parameters.AddWithValue("@ClientID", gClientID);
            if (gChildClientID.HasValue)
                sqlCommand.Parameters.AddWithValue("@ChildClientID", gChildClientID);
            sqlCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Wraps the three-argument overload with a connection from GetSqlConnection and disposes
        /// it afterwards, so callers without a connection of their own can use it.
        /// </summary>
        private void UpdateParentClient(Guid gClientID, Guid gChildClientID)
        {
            using (var sqlConn = GetSqlConnection())
                this.UpdateParentClient(gClientID, gChildClientID, sqlConn);
        }

        /// <summary>
        /// Replaces a child's parent link only when the child has at most one link row. The count
        /// includes deleted rows because the query has no Deleted filter. With 0 or 1 rows, every
        /// link for the child is deleted and, if both IDs are non-empty, one new link is added
        /// through AddClientsToClients. With 2 or more rows nothing changes. Passing Guid.Empty as
        /// gClientID removes the single existing link and adds nothing.
        /// </summary>
        private void UpdateParentClient(Guid gClientID, Guid gChildClientID, SqlConnection sqlConn)
        {
            var flag = false;
            var sqlCommand = new SqlCommand("SELECT COUNT(*) FROM ClientsToClients WHERE ChildClientID = @ChildClientID",
                sqlConn);
            sqlCommand.CommandTimeout = CommandTimeOut;
            sqlCommand.CommandType = CommandType.Text;
            sqlCommand.Parameters.AddWithValue("@ChildClientID", gChildClientID);
            // COUNT(*) always yields exactly one row, so the loop sets flag once. For example, a
            // count of 2 sets flag to true, and the method returns without touching the links.
            using (var sqlDataReader = sqlCommand.ExecuteReader())
            {
                while (sqlDataReader.Read())
                {
                    if (!sqlDataReader.IsDBNull(0))
                        flag = sqlDataReader.GetInt32(0) > 1;
                }
            }
            if (flag)
                return;
            // The empty Guid? for the parent leaves @ClientID out, so the delete targets the
            // child's links alone.
            this.DeleteClientsToClients(new Guid?(), new Guid?(gChildClientID), sqlConn);
            // Both IDs must be non-empty before a link is added. Otherwise the method stops after
            // the delete.
            if (!(gClientID != Guid.Empty) || !(gChildClientID != Guid.Empty))
                return;
            // The insert runs on the same connection as the count and the delete. It is not
            // wrapped in a transaction here, so each statement commits on its own.
            var pplusConn = new SqlCommand("AddClientsToClients", sqlConn);
            pplusConn.CommandType = CommandType.StoredProcedure;
            pplusConn.Parameters.AddWithValue("@ClientID", gClientID);
            pplusConn.Parameters.AddWithValue("@ChildClientID", gChildClientID);
            pplusConn.ExecuteNonQuery();
        }

        /// <summary>
        /// Returns the UserID stored on the quote, or Guid.Empty when no quote has that ID. A row
        /// whose UserID is NULL makes the Guid cast throw InvalidCastException.
        /// </summary>
        public override Guid GetUserID(Guid QuoteID)
        {
            DataSet dataSet;
            var empty = Guid.Empty;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand =
                    new SqlCommand("select UserID from quotes where quoteid = @QuoteID", sqlConnection))
                {
                    // The parameter is typed UniqueIdentifier explicitly instead of being inferred
                    // by AddWithValue.
                    var sqlParameter = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    sqlParameter.Value = (object) QuoteID;
                    selectCommand.Parameters.Add(sqlParameter);
                    selectCommand.CommandTimeout = CommandTimeOut;
                    selectCommand.CommandType = CommandType.Text;
                    dataSet = new DataSet();
                    // The connection is already open, so Fill leaves it open. The table is named
                    // "ClientsShipAddresses" whatever the query, and Tables[0] refers to that
                    // single table.
                    new SqlDataAdapter(selectCommand).Fill(dataSet, "ClientsShipAddresses");
                    if (dataSet.Tables[0].Rows.Count > 0)
                        empty = (Guid) dataSet.Tables[0].Rows[0][0];
                    sqlConnection.Close();
                }
            }
            return empty;
        }

        /// <summary>
        /// Same pattern as GetUserID, but it returns the quote's ClientID. The result is Guid.Empty
        /// when the quote is missing, and a NULL ClientID throws on the cast.
        /// </summary>
        public override Guid GetClientID(Guid QuoteID)
        {
            DataSet dataSet;
            var empty = Guid.Empty;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand = new SqlCommand("select ClientID from quotes where quoteid = @QuoteID",
                    sqlConnection))
                {
                    var sqlParameter = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    sqlParameter.Value = (object) QuoteID;
                    selectCommand.Parameters.Add(sqlParameter);
                    selectCommand.CommandTimeout = CommandTimeOut;
                    selectCommand.CommandType = CommandType.Text;
                    dataSet = new DataSet();
                    new SqlDataAdapter(selectCommand).Fill(dataSet, "ClientsShipAddresses");
                    if (dataSet.Tables[0].Rows.Count > 0)
                        empty = (Guid) dataSet.Tables[0].Rows[0][0];
                    sqlConnection.Close();
                }
            }
            return empty;
        }

        /// <summary>
        /// Finds client IDs by name without regard to case, by uppercasing both the column and the
        /// search text. When SQLHelper.NeedsLikeClause accepts the text, it becomes a LIKE pattern
        /// through MakeSQLStatementForWildCardSearch; otherwise it is compared for equality. The
        /// text is escaped by MakeSQLStatementSafeQuotesAllowed and embedded as a literal, not
        /// passed as a parameter. The literal prefix comes from DetermineI18NStatus for this
        /// database. Escaping runs first, then the wildcard conversion, uppercasing and trimming.
        /// </summary>
        public override List<Guid> GetClientIDsByClientName(string SearchText)
        {
            var guidList = new List<Guid>();
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                string selectClientIDs = "SELECT ClientID FROM Clients WHERE ";
                var stringLiteralPrefix = DetermineI18NStatus.GetStringLiteralPrefix(this.sDataBaseLocation);
                string commandText;
                if (CommonLibrary.SQLHelper.NeedsLikeClause(SearchText))
                    commandText = selectClientIDs + "UPPER(Clients.ClientName) LIKE " + stringLiteralPrefix + "'" + CommonLibrary.SQLHelper.MakeSQLStatementForWildCardSearch(CommonLibrary.SQLHelper.MakeSQLStatementSafeQuotesAllowed(SearchText)).ToUpper().Trim() + "'";
                else
                    commandText = selectClientIDs + "UPPER(Clients.ClientName) = " + stringLiteralPrefix + "'" + CommonLibrary.SQLHelper.MakeSQLStatementSafeQuotesAllowed(SearchText).ToUpper().Trim() + "'";
                using (var sqlCommand = new SqlCommand(commandText, sqlConnection))
                {
                    sqlCommand.CommandTimeout = CommandTimeOut;
                    sqlCommand.CommandType = CommandType.Text;
                    using (var sqlDataReader = sqlCommand.ExecuteReader())
                    {
                        while (sqlDataReader.Read())
                            guidList.Add(sqlDataReader.GetGuid(0));
                        sqlDataReader.Close();
                        sqlConnection.Close();
                        return guidList;
                    }
                }
            }
        }

        /// <summary>
        /// Same as GetClientIDsByClientName, but it matches Clients.IntegrationID. It always uses
        /// the N'' Unicode literal prefix instead of asking DetermineI18NStatus.
        /// </summary>
        public override List<Guid> GetClientIDsByIntegrationID(string IntegrationID)
        {
            var guidList = new List<Guid>();
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                string selectClientIDs = "SELECT ClientID FROM Clients WHERE ";
                string commandText = CommonLibrary.SQLHelper.NeedsLikeClause(IntegrationID) ? selectClientIDs + "UPPER(Clients.IntegrationID) LIKE N'" + CommonLibrary.SQLHelper.MakeSQLStatementForWildCardSearch(CommonLibrary.SQLHelper.MakeSQLStatementSafeQuotesAllowed(IntegrationID)).ToUpper().Trim() + "'" : selectClientIDs + "UPPER(Clients.IntegrationID) = N'" + CommonLibrary.SQLHelper.MakeSQLStatementSafeQuotesAllowed(IntegrationID).ToUpper().Trim() + "'";
                using (var sqlCommand = new SqlCommand(commandText, sqlConnection))
                {
                    sqlCommand.CommandTimeout = CommandTimeOut;
                    sqlCommand.CommandType = CommandType.Text;
                    using (var sqlDataReader = sqlCommand.ExecuteReader())
                    {
                        while (sqlDataReader.Read())
                            guidList.Add(sqlDataReader.GetGuid(0));
                        sqlDataReader.Close();
                        sqlConnection.Close();
                        return guidList;
                    }
                }
            }
        }

        public override List<Guid> GetClientIDsByClientName(string SearchText, bool SubClients)
        {
            return null;
        }

        /// <summary>
        /// Returns the first client whose IntegrationID equals the given value exactly, using the
        /// column's collation, or Guid.Empty when none does. If several clients share the value,
        /// the row SQL Server returns first wins, because there is no ORDER BY.
        /// </summary>
        public override Guid GetClientID(string IntegrationID)
        {
            DataSet dataSet;
            var empty = Guid.Empty;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand = new SqlCommand(
                    "select ClientID from Clients where IntegrationID = @IntegrationID",
                    sqlConnection))
                {
                    // A null IntegrationID is sent as an empty string. AddWithValue with a null
                    // value would leave the parameter unsent, and the command would fail.
                    selectCommand.Parameters.AddWithValue("@IntegrationID", (object) IntegrationID ?? (object) string.Empty);
                    selectCommand.CommandTimeout = CommandTimeOut;
                    selectCommand.CommandType = CommandType.Text;
                    dataSet = new DataSet();
                    new SqlDataAdapter(selectCommand).Fill(dataSet, "ClientsShipAddresses");
                    if (dataSet.Tables[0].Rows.Count > 0)
                        empty = (Guid) dataSet.Tables[0].Rows[0][0];
                    sqlConnection.Close();
                }
            }
            return empty;
        }

        /// <summary>
        /// Picks one address ID for the client, sorted by DefaultShipAddress descending, so the row
        /// with the highest flag value comes first. If no address is flagged, some other address of
        /// the client is still returned. A client with no addresses yields Guid.Empty.
        /// </summary>
        public override Guid GetIDForDefaultShippingAddress(Guid clientID)
        {
            var empty = Guid.Empty;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand = new SqlCommand(
                    "select top 1 ClientsShipAddresses.ID from ClientsShipAddresses where clientID = @ClientID" +
                    "  order by DefaultShipAddress desc", sqlConnection))
                {
                    selectCommand.Parameters.AddWithValue("@ClientID", clientID);
                    selectCommand.CommandTimeout = CommandTimeOut;
                    selectCommand.CommandType = CommandType.Text;
                    using (var sqlDataReader = selectCommand.ExecuteReader())
                    {
                        if (sqlDataReader.Read())
                            empty = sqlDataReader.GetGuid(0);
                    }
                }
            }
            return empty;
        }

        /// <summary>
        /// Returns whatever the dbo.GetClientShipAddr stored procedure selects for the client. The
        /// first result set lands in a table named "ClientsShipAddresses".
        /// </summary>
        public override DataSet GetClientShipping(Guid ClientID)
        {
            DataSet dataSet;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand = new SqlCommand("dbo.GetClientShipAddr", sqlConnection))
                {
                    selectCommand.CommandType = CommandType.StoredProcedure;
                    selectCommand.Parameters.AddWithValue("@ClientID", ClientID);
                    selectCommand.CommandTimeout = CommandTimeOut;
                    dataSet = new DataSet();
                    new SqlDataAdapter(selectCommand).Fill(dataSet, "ClientsShipAddresses");
                    sqlConnection.Close();
                }
            }
            return dataSet;
        }

        /// <summary>
        /// Returns the client's addresses that carry the given IntegrationID, with the default
        /// address first. Null IntegrationID is sent as an empty string. The parameter's SQL type
        /// comes from DetermineI18NStatus, and its size is fixed at 50, so longer values are cut to
        /// that size when sent.
        /// </summary>
        public override DataSet GetClientShipping(Guid ClientID, string IntegrationID)
        {
            DataSet dataSet;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand = new SqlCommand(
                    "select ClientsShipAddresses.* from ClientsShipAddresses where clientID = @ClientID AND IntegrationID = @IntegrationID order by DefaultShipAddress desc",
                    sqlConnection))
                {
                    selectCommand.Parameters.AddWithValue("@ClientID", ClientID);
                    selectCommand.Parameters.Add("@IntegrationID", DetermineI18NStatus.GetVarCharType(this.sDataBaseLocation), 50).Value = (object) IntegrationID ?? (object) string.Empty;
                    selectCommand.CommandTimeout = CommandTimeOut;
                    selectCommand.CommandType = CommandType.Text;
                    dataSet = new DataSet();
                    new SqlDataAdapter(selectCommand).Fill(dataSet, "ClientsShipAddresses");
                }
            }
            return dataSet;
        }

        /// <summary>
        /// Loads the single address row with this ID. The DataSet holds an empty
        /// "ClientsShipAddresses" table when no row matches.
        /// </summary>
        public override DataSet GetClientShipping2(Guid ID)
        {
            DataSet dataSet;
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                using (var selectCommand = new SqlCommand(
                    "select ClientsShipAddresses.* from ClientsShipAddresses where ID = @ID", sqlConnection))
                {
                    selectCommand.Parameters.AddWithValue("@ID", ID);
                    selectCommand.CommandTimeout = CommandTimeOut;
                    selectCommand.CommandType = CommandType.Text;
                    dataSet = new DataSet();
                    new SqlDataAdapter(selectCommand).Fill(dataSet, "ClientsShipAddresses");
                    sqlConnection.Close();
                }
            }
            return dataSet;
        }

        /// <summary>
        /// Returns the quote's BookDate, or DateTime.MinValue when the quote is missing or its
        /// BookDate is NULL. No CommandTimeout is set here, so the default applies.
        /// </summary>
        public override DateTime GetQuoteBookDate(Guid QuoteID)
        {
            var dateTime = DateTime.MinValue;
            using (var sqlConnection = new SqlConnection(sDataBaseLocation))
            {
                sqlConnection.Open();
                using (var sqlCommand = new SqlCommand("Select BookDate from Quotes where QuoteID = @QuoteID",
                    sqlConnection))
                {
                    var sqlParameter = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    sqlParameter.Value = (object) QuoteID;
                    sqlCommand.Parameters.Add(sqlParameter);
                    sqlCommand.CommandType = CommandType.Text;
                    using (var sqlDataReader = sqlCommand.ExecuteReader())
                    {
                        if (sqlDataReader.Read() && !sqlDataReader.IsDBNull(0))
                            dateTime = sqlDataReader.GetDateTime(0);
                        sqlDataReader.Close();
                        sqlConnection.Close();
                        return dateTime;
                    }
                }
            }
        }

        /// <summary>
        /// Builds and runs the special-order line query. Lines must have status 15 and a
        /// special-order-unit flag, and must not be in the Test status. SearchCriteria is appended
        /// as raw SQL right after these conditions, so it must start with a connector such as "
        /// and". It may refer only to the date parameters actually added from DateParameters.
        /// Results are ordered by quote number, master line number and line number.
        /// </summary>
        public override SpecialOrderDisplayList GetSpecialOrderLines(int SpecialUnitStatus, string SearchCriteria,
            DateTime[] DateParameters)
        {
            string str;
            var specialOrderDisplayList = new SpecialOrderDisplayList();
            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();
                // HaveDescriptionColumn decides whether lineitems.Description is selected. The
                // same flag guards the read of that column further down, so the two must stay in
                // step.
                var flag = this.HaveDescriptionColumn();
                str =
                    "select Lineitems.lineitemid, quotes.quotenumber, quotes.ClientID, lineitems.LineNumber, lineitemmaster.linenumber as masternumber, lineitemmaster.ItemID, SpecialOrderStatus, quotes.quoteid, lineitemmaster.lineitemmasterid, quotes.userid,  Quotes.EngineeringDate, Quotes.SpecialOrderAssignedToUserID, Quotes.SpecialOrderOwnerUserID, Quotes.Token, Quotes.OrderDate, Quotes.FirstSentToEngineeringDate, ";
                // The newer schema keeps approval, work status and the compressed changes document
                // in LineItemsSpecialOrderUnit; the older one keeps approval and an uncompressed
                // changes document on Lineitems. The reader code below reads columns by these
                // names.
                if (SwitchToLatestDBSchemaVersion)
                    str +=
                        " LineItemsSpecialOrderUnit.SpecialOrderApproval, LineItemsSpecialOrderUnit.SpecialOrderWorkStatus, LineItemsSpecialOrderUnit.SpecialOrderChangesDocumentComp, ";
                else
                    str += " Lineitems.SpecialOrderApproval, Lineitems.SpecialOrderChangesDocument, ";
                if (flag)
                    str += "lineitems.Description, lineitems.DescriptionComp ";
                else
                    str += "lineitems.DescriptionComp ";
                // With this setting on, the outer query returns every line of any master that has
                // at least one matching special-order line. The filters below go into the IN
                // subquery opened here, and the ")" appended after SearchCriteria closes it. The
                // outer LEFT JOIN lets lines with no special-order-unit row still appear, with
                // NULL values for those columns.
                if (AppConfig.ShowAllLinesForSpecialOrderLIMsInCustomProcess)
                {
                    str +=
                        " from lineitems with (NOLOCK) inner join lineitemmaster on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid inner join quotes on quotes.quoteid = lineitemmaster.quoteid ";
                    str += " LEFT OUTER JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";
                    if (SwitchToLatestDBSchemaVersion)
                        str +=
                            " left JOIN LineItemsSpecialOrderUnit WITH (NOLOCK) ON LineItemsSpecialOrderUnit.LineItemID = lineitems.lineitemid ";
                    str +=
                        "where lineitems.lineitemmasterid in (select lineitems.lineitemmasterid  from lineitems with (NOLOCK) inner join lineitemmaster on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid inner join quotes on quotes.quoteid = lineitemmaster.quoteid ";
                }
                else
                {
                    // Without the setting, the filters apply straight to the selected lines, so
                    // only the matching special-order lines themselves are returned.
                    str += " FROM LineItems WITH (NOLOCK) INNER JOIN LineItemMaster WITH (NOLOCK) on LineItemMaster.LineItemMasterID = LineItems.LineItemMasterID INNER JOIN Quotes WITH (NOLOCK) ON Quotes.QuoteID = LineItemMaster.QuoteID ";
                }
                // In the subquery branch this INNER JOIN lands inside the subquery. In the direct
                // branch it drops lines that have no LineItemsSpecialOrderUnit row.
                if (SwitchToLatestDBSchemaVersion)
                    str += " INNER JOIN LineItemsSpecialOrderUnit ON LineItemsSpecialOrderUnit.LineItemID = LineItems.LineItemID ";
                // -1 means any special-order status. Any other value must equal SpecialOrderStatus
                // exactly. Both branches exclude the Test status, and the older schema accepts
                // either of the two unit flag columns.
                if (SpecialUnitStatus == -1)
                {
                    str = str + " where status = " + Convert.ToInt32(15).ToString();
                    if (!SwitchToLatestDBSchemaVersion)
                        str += " and (lineitems.SpecialOrderUnit = 1 or lineitems.SpecialOrderUnitTiny = 1) ";
                    else
                        str += " and (lineitems.SpecialOrderUnitTiny = 1) ";
                    str = str + " and SpecialOrderStatus <> " + Convert.ToInt32((object) SpecialOrderStatus.Test).ToString();
                }
                else
                {
                    str = str + " where status = " + Convert.ToInt32(15).ToString();
                    if (!SwitchToLatestDBSchemaVersion)
                        str += " and (lineitems.SpecialOrderUnit = 1 or lineitems.SpecialOrderUnitTiny = 1) ";
                    else
                        str += " and (lineitems.SpecialOrderUnitTiny = 1) ";
                    // For example, SpecialUnitStatus 3 appends " and SpecialOrderStatus = 3 and
                    // SpecialOrderStatus <> " followed by the Test value. The numbers are
                    // formatted into the text, not passed as parameters.
                    str = str + " and SpecialOrderStatus = " + Convert.ToInt32(SpecialUnitStatus).ToString() + " and SpecialOrderStatus <> " + Convert.ToInt32((object) SpecialOrderStatus.Test).ToString();
                }
                // The final text is assembled as base query, caller criteria, optional closing
                // parenthesis, then ORDER BY. Changing this order would break the subquery or the
                // WHERE clause.
                var stringBuilder = new System.Text.StringBuilder();
                stringBuilder.Append(str);
                stringBuilder.Append(SearchCriteria);
                if (AppConfig.ShowAllLinesForSpecialOrderLIMsInCustomProcess)
                    stringBuilder.Append(") ");
                stringBuilder.Append(" order by quotes.quotenumber, lineitemmaster.linenumber, lineitems.linenumber");
                using (var sqlCommand = new SqlCommand(stringBuilder.ToString(), sqlConnection))
                {
                    sqlCommand.CommandTimeout = CommandTimeOut;
                    sqlCommand.CommandType = CommandType.Text;
                    // When DateParameters is not null, it must hold at least six entries, or
                    // indexing throws. Indexes 0 to 5 map to start and end creation date,
                    // engineering date and first engineering date, in that order. An entry equal
                    // to DateTime.MinValue adds no parameter, so the criteria must not refer to
                    // it.
                    if (DateParameters != null)
                    {
                        if (DateParameters[0] != DateTime.MinValue)
                            sqlCommand.Parameters.Add(new SqlParameter("@StartCreationDate", DateParameters[0]));
                        if (DateParameters[1] != DateTime.MinValue)
                            sqlCommand.Parameters.Add(new SqlParameter("@EndCreationDate", DateParameters[1]));
                        if (DateParameters[2] != DateTime.MinValue)
                            sqlCommand.Parameters.Add(new SqlParameter("@StartEngineeringDate", DateParameters[2]));
                        if (DateParameters[3] != DateTime.MinValue)
                            sqlCommand.Parameters.Add(new SqlParameter("@EndEngineeringDate", DateParameters[3]));
                        if (DateParameters[4] != DateTime.MinValue)
                            sqlCommand.Parameters.Add(new SqlParameter("@StartFirstEngineeringDate", DateParameters[4]));
                        if (DateParameters[5] != DateTime.MinValue)
                            sqlCommand.Parameters.Add(new SqlParameter("@EndFirstEngineeringDate", DateParameters[5]));
                    }
                    using (var sqlDataReader = sqlCommand.ExecuteReader())
                    {
                        // ClientID, LineItemID, LineItemMasterID, LineNumber, MasterNumber,
                        // QuoteID, QuoteNumber, SpecialOrderStatus and UserID are cast without
                        // null checks, so a NULL in any of them throws. The other columns fall
                        // back to defaults.
                        while (sqlDataReader.Read())
                        {
                            var specialOrderDisplay = new SpecialOrderDisplay();
                            specialOrderDisplay.ClientID = (Guid) sqlDataReader["Clientid"];
                            specialOrderDisplay.LineItemID = (Guid) sqlDataReader["LineItemID"];
                            specialOrderDisplay.LineItemMasterID = (Guid) sqlDataReader["LineItemMasterID"];
                            specialOrderDisplay.LineNumber = (int) sqlDataReader["LineNumber"];
                            specialOrderDisplay.MasterNumber = (int) sqlDataReader["MasterNumber"];
                            specialOrderDisplay.QuoteID = (Guid) sqlDataReader["QuoteID"];
                            specialOrderDisplay.QuoteNumber = (string) sqlDataReader["QuoteNumber"];
                            // Convert.ToInt32 accepts whatever integer width the column holds
                            // before the value is cast to the enum.
                            specialOrderDisplay.SpecialOrderStatus = (SpecialOrderStatus) Convert.ToInt32(sqlDataReader["SpecialOrderStatus"]);
                            specialOrderDisplay.UserID = (Guid) sqlDataReader["UserID"];
                            if (sqlDataReader["ItemID"] != DBNull.Value)
                                specialOrderDisplay.ItemID = (int) sqlDataReader["ItemID"];
                            if (sqlDataReader["FirstSentToEngineeringDate"] != DBNull.Value)
                                specialOrderDisplay.FirstSentToEngineeringDate =
                                    Convert.ToDateTime(sqlDataReader["FirstSentToEngineeringDate"]);
                            if (sqlDataReader["EngineeringDate"] != DBNull.Value)
                                specialOrderDisplay.EngineeringDate = Convert.ToDateTime(sqlDataReader["EngineeringDate"]);
                            if (sqlDataReader["OrderDate"] != DBNull.Value)
                                specialOrderDisplay.OrderDate = Convert.ToDateTime(sqlDataReader["OrderDate"]);
                            if (sqlDataReader["SpecialOrderAssignedToUserID"] != DBNull.Value)
                                specialOrderDisplay.AssignedToUserID = (Guid) sqlDataReader["SpecialOrderAssignedToUserID"];
                            if (sqlDataReader["SpecialOrderOwnerUserID"] != DBNull.Value)
                                specialOrderDisplay.OwnerUserID = (Guid) sqlDataReader["SpecialOrderOwnerUserID"];
                            if (sqlDataReader["Token"] != DBNull.Value)
                                specialOrderDisplay.Token = sqlDataReader["Token"].ToString();
                            else
                                specialOrderDisplay.Token = string.Empty;
                            // The SpecialOrderWorkStatus column exists only in the newer schema's
                            // query, so the && keeps the old schema from reading it. Both a
                            // missing column and a NULL value give WaitingForAssignment.
                            if (SwitchToLatestDBSchemaVersion && sqlDataReader["SpecialOrderWorkStatus"] != DBNull.Value)
                                specialOrderDisplay.SpecialOrderWorkStatus =
                                    (SpecialOrderWorkStatuses) int.Parse(sqlDataReader["SpecialOrderWorkStatus"].ToString());
                            else
                                specialOrderDisplay.SpecialOrderWorkStatus = SpecialOrderWorkStatuses.WaitingForAssignment;
                            // The newer schema's approval value is read as Int16 and widened; the
                            // older one is converted straight to int.
                            if (sqlDataReader["SpecialOrderApproval"] != DBNull.Value)
                            {
                                if (!this.SwitchToLatestDBSchemaVersion)
                                    specialOrderDisplay.Approval = Convert.ToInt32(sqlDataReader["SpecialOrderApproval"]);
                                else
                                    specialOrderDisplay.Approval = (int) Convert.ToInt16(sqlDataReader["SpecialOrderApproval"]);
                            }
                            // The compressed DescriptionComp is preferred and unpacked with
                            // Zip.UnZipData. Plain Description is used only when the compressed
                            // value is NULL and the column was selected. With neither present,
                            // Description keeps its default.
                            if (flag)
                            {
                                if (sqlDataReader["DescriptionComp"] != DBNull.Value)
                                    specialOrderDisplay.Description =
                                        Zip.UnZipData((byte[]) sqlDataReader["DescriptionComp"]);
                                else if (sqlDataReader["Description"] != DBNull.Value)
                                    specialOrderDisplay.Description = (string) sqlDataReader["Description"];
                            }
                            else if (sqlDataReader["DescriptionComp"] != DBNull.Value)
                            {
                                specialOrderDisplay.Description = Zip.UnZipData((byte[]) sqlDataReader["DescriptionComp"]);
                            }
                            // User comments come from the compressed changes document in the newer
                            // schema and from the plain-text column in the older one. A NULL
                            // leaves UserComments unset.
                            if (SwitchToLatestDBSchemaVersion)
                            {
                                if (sqlDataReader["SpecialOrderChangesDocumentComp"] != DBNull.Value)
                                    specialOrderDisplay.UserComments =
                                        Zip.UnZipData((byte[]) sqlDataReader["SpecialOrderChangesDocumentComp"]);
                            }
                            else if (sqlDataReader["SpecialOrderChangesDocument"] != DBNull.Value)
                                specialOrderDisplay.UserComments =
                                    sqlDataReader["SpecialOrderChangesDocument"].ToString();
                            specialOrderDisplayList.Add(specialOrderDisplay);
                        }
                        sqlDataReader.Close();
                        sqlConnection.Close();
                        return specialOrderDisplayList;
                    }
                }
            }
        }
    }
}
