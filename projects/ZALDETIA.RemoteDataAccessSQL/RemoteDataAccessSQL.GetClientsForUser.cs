/*
 * Reads client lists, user visibility and markup limits from SQL Server for this data-access
 * class. The listing and lookup methods each open a connection from sDataBaseLocation, run one
 * parameterized query with CommandTimeOut, and map the rows into NameGUID lists, UserDataMgt lists
 * or a single result. Whether the user is a manufacturer decides between querying every client and
 * querying only the clients linked to the user through UsersToClients. GetCorrespondingToQuery
 * builds the SQL that both GetUsersCorrespondingTo and DoesUserCorrespondTo send.
 * GetMarginAmtRange and GetMarginPctRange start from system settings and narrow the bounds in a
 * fixed order (user, two-step company, client), with double.MinValue/double.MaxValue meaning "no
 * bound" and 0/0 treated as unset.
 */
using System;
using System.Web;
using System.Data;
using System.Data.SqlClient;
using Microsoft.SqlServer.Server;
using System.Text;


using UserDataMgt = WeltaRia.WebCommon.UserDataMgt;
using UserDataMgtList = WeltaRia.WebCommon.UserDataMgtList;
using TwoStepCompanyMarkupTypes = WeltaRia.WebCommon.TwoStepCompanyMarkupTypes;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns the user's selectable clients as ID plus display name, sorted by ClientName. The
        /// SQL is assembled in a StringBuilder from a base query and an optional status clause
        /// chosen by filter. With DisplayIntegrationID, a non-empty IntegrationID is joined to the
        /// name: name "Acme" and ID "A7" give "Acme - A7", or "A7 - Acme" when
        /// AppConfig.PrependClientIDToClientNameInSearch is set.
        /// </summary>
        public override CommonLibrary.NameValue.NameGUIDList GetClientsForUser(System.Guid UserID, bool bManufacturer, bool DisplayIntegrationID, CommonLibrary.ClientFilter filter)
        {
            using (SqlConnection dbConnUsers = new SqlConnection())
            {
                SqlDataReader readerUsers;
                SqlCommand readerCommand;
                string sSQL;
                CommonLibrary.NameValue.NameGUID ar;
                string stmp;

                dbConnUsers.ConnectionString = sDataBaseLocation;
                dbConnUsers.Open();

                CommonLibrary.NameValue.NameGUIDList Clients = new CommonLibrary.NameValue.NameGUIDList();

                StringBuilder sb = new StringBuilder();

                // The non-manufacturer query already ends in a WHERE on the user. This is why each
                // filter case below appends AND for it and WHERE for the manufacturer query, which
                // has no WHERE yet.
                if (!bManufacturer)
                {
                    sb.AppendLine("SELECT Clients.ClientID, Clients.ClientName, Clients.IntegrationID ");
                    sb.AppendLine("FROM Users INNER JOIN (Clients INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID ");
                    sb.AppendLine("WHERE (((Users.UserID)=@UserID)) ");
                }
                else
                {
                    sb.AppendLine("SELECT Clients.ClientID, Clients.ClientName, Clients.IntegrationID FROM Clients ");
                }

                // Based on Client status
                switch (filter)
                {
                    case CommonLibrary.ClientFilter.Active:
                        if (!bManufacturer)
                        {
                            sb.Append(" AND ");
                        }
                        else
                        {
                            sb.Append(" WHERE ");
                        }

                        // A NULL status counts as active. Clients that never got a status
                        // therefore show in the Active list and never in the Inactive list. The
                        // enum values are written into the SQL as integers through
                        // Convert.ToInt32.
                        sb.Append(" (Clients.Status IS NULL OR Clients.Status = " +
                            Convert.ToInt32(CommonLibrary.StatusTypes.Active).ToString() + ") ");

                        break;
                    case CommonLibrary.ClientFilter.Inactive:
                        if (!bManufacturer)
                        {
                            sb.Append(" AND ");
                        }
                        else
                        {
                            sb.Append(" WHERE ");
                        }

                        sb.Append(" Clients.Status = " +
                            Convert.ToInt32(CommonLibrary.StatusTypes.Inactive).ToString() + " ");

                        break;
                    case CommonLibrary.ClientFilter.ActiveInactive:
                        if (!bManufacturer)
                        {
                            sb.Append(" AND ");
                        }
                        else
                        {
                            sb.Append(" WHERE ");
                        }

                        // The parentheses keep the OR inside the status test. Without them, the OR
                        // would bypass the AND with the user condition, and clients of other users
                        // would be returned.
                        sb.Append(" (Clients.Status = " +
                            Convert.ToInt32(CommonLibrary.StatusTypes.Active).ToString() + 
                            " or Clients.Status = " + Convert.ToInt32(CommonLibrary.StatusTypes.Inactive).ToString()
                            + ") ");

                        break;
                }

                // This goes after any status clause. Its leading space keeps it apart from the
                // text appended before it.
                sb.AppendLine(" order by ClientName");

                sSQL = sb.ToString();
                using (readerCommand = new SqlCommand(sSQL, dbConnUsers))
                {
                    // @UserID is added in both cases, though only the non-manufacturer query
                    // refers to it.
                    readerCommand.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                    readerCommand.CommandType = CommandType.Text;
                    readerCommand.CommandTimeout = CommandTimeOut;
                    using (readerUsers = readerCommand.ExecuteReader())
                    {
                        while (readerUsers.Read())
                        {
                            ar = new CommonLibrary.NameValue.NameGUID();
                            // ClientID is cast directly, so every returned row must carry a
                            // non-null uniqueidentifier here.
                            ar.ID = (Guid)readerUsers["ClientID"];
                            if (readerUsers["ClientName"] != System.DBNull.Value)
                            {
                                ar.Name = (string)readerUsers["ClientName"];
                            }
                            else
                            {
                                // A NULL ClientName gets a fixed placeholder, so every entry has a
                                // non-empty name before the IntegrationID is added.
                                ar.Name = "No Name";
                            }
                            // The && order makes sure the string cast runs only after the DBNull
                            // check, and the column must hold text for the cast to succeed. An
                            // empty IntegrationID is treated like NULL and leaves the name as it
                            // is.
                            if (DisplayIntegrationID && readerUsers["IntegrationID"] != System.DBNull.Value &&
                                ((string)readerUsers["IntegrationID"]).Length > 0)
                            {
                                stmp = (string)readerUsers["IntegrationID"];
                                // When AppConfig is null the suffix form is used.
                                if (AppConfig != null && AppConfig.PrependClientIDToClientNameInSearch)
                                {
                                    ar.Name = stmp + " - " + ar.Name;
                                }
                                else
                                {
                                    ar.Name += " - " + stmp;
                                }
                            }
                            Clients.Add(ar);
                        }
                        // Returning inside the using blocks disposes the reader, command and
                        // connection anyway. The Close calls end them just before that happens.
                        readerUsers.Close();
                        dbConnUsers.Close();

                        return Clients;
                    }
                }
            }
        }

        /// returns the first Client assigned to the user,
        /// Guid.Empty if there is none
        public override Guid GetClientForUser(Guid UserID)
        {
            // Stays Guid.Empty when the user has no UsersToClients row, so callers can tell "no
            // client" apart from a real ID.
            Guid clientId = Guid.Empty;
            using (SqlConnection dbConnClient = new SqlConnection())
            {

                dbConnClient.ConnectionString = sDataBaseLocation;
                dbConnClient.Open();

                // TOP 1 has no ORDER BY. When the user is linked to several clients, the database
                // decides which link comes back.
                using (SqlCommand commandClient =
                        new SqlCommand("select top 1 clientid from UsersToClients where userid = @UserID",
                                            dbConnClient))
                {
                    commandClient.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                    commandClient.CommandType = CommandType.Text;
                    commandClient.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader readerUsers = commandClient.ExecuteReader())
                    {
                        // The query selects lower-case clientid, yet the "ClientID" lookup still
                        // works, because SqlDataReader falls back to a case-insensitive name
                        // match.
                        if (readerUsers.Read())
                             clientId = (Guid) readerUsers["ClientID"];
                        return clientId;
                    }
                }
            }
        }

        /// <summary>
        /// Lists the user's clients (every client for a manufacturer), ordered by ClientName, with
        /// the IntegrationID rather than the client name in Name. A NULL IntegrationID becomes
        /// "None". The connection is disposed in the finally block, so it is released even when
        /// Open or the query throws.
        /// </summary>
        public override CommonLibrary.NameValue.NameGUIDList GetClientsIntegrationIDForUser(System.Guid UserID, bool bManufacturer)
        {
            string sSQL;
            CommonLibrary.NameValue.NameGUID ar;
            SqlConnection dbConnClient = new SqlConnection();
            try
            {
                dbConnClient.ConnectionString = sDataBaseLocation;
                dbConnClient.Open();
                CommonLibrary.NameValue.NameGUIDList Clients = new CommonLibrary.NameValue.NameGUIDList();
                if (!bManufacturer)
                {
                    sSQL = "SELECT Clients.ClientID, Clients.IntegrationID FROM Users INNER JOIN (Clients INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID WHERE (((Users.UserID)=@UserID)) order by ClientName";
                }
                else
                {
                    // Ordering by ClientName works without selecting it, because SQL Server allows
                    // ORDER BY on FROM columns when there is no DISTINCT.
                    sSQL = "SELECT Clients.ClientID, Clients.IntegrationID FROM Clients ORDER BY ClientName";
                }
                using (SqlCommand commandClient = new SqlCommand(sSQL, dbConnClient))
                {
                    // The parameter is supplied even for the manufacturer query, which does not
                    // use it.
                    commandClient.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                    commandClient.CommandType = CommandType.Text;
                    commandClient.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader readerClient = commandClient.ExecuteReader())
                    {
                        while (readerClient.Read())
                        {
                            ar = new CommonLibrary.NameValue.NameGUID();
                            ar.ID = (Guid)readerClient["ClientID"];
                            if (readerClient["IntegrationID"] != System.DBNull.Value)
                            {
                                // Convert.ToString accepts whatever type the IntegrationID column
                                // holds, unlike the string cast used in GetClientsForUser.
                                ar.Name = Convert.ToString(readerClient["IntegrationID"]);
                            }
                            else
                            {
                                ar.Name = "None";
                            }
                            Clients.Add(ar);
                        }
                        readerClient.Close();
                        dbConnClient.Close();
                        return Clients;
                    }
                }
            }
            finally
            {
                dbConnClient.Dispose();
            }
        }

        /// <summary>
        /// True only when a Users row with this UserID has Manufacturer = 1. An unknown user gives
        /// false.
        /// </summary>
        public override Boolean UserIsManufacturer(System.Guid UserID)
        {
            string sSQL;
            Boolean bManufacturer = false;
            SqlConnection dbConnClient = new SqlConnection();
            try
            {
                dbConnClient.ConnectionString = sDataBaseLocation;
                dbConnClient.Open();

                sSQL = "SELECT userid from users where userid = @UserID and Manufacturer = 1";
                // With AllowInternalUserClientAssociations on, a manufacturer whose
                // ManufacturerRestrictedClients is set is reported as not a manufacturer. A caller
                // that passes this result as bManufacturer to the listing methods here then gets
                // only that user's linked clients.
                if (AppConfig != null && AppConfig.AllowInternalUserClientAssociations)
                {
                    sSQL += " and ManufacturerRestrictedClients = 0";
                }

                using (SqlCommand commandClient =
                        new SqlCommand(sSQL, dbConnClient))
                {

                    SqlParameter parm = new SqlParameter("@UserID", System.Data.SqlDbType.UniqueIdentifier);
                    parm.Value = UserID;
                    commandClient.Parameters.Add(parm);

                    commandClient.CommandType = CommandType.Text;
                    commandClient.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader readerClient = commandClient.ExecuteReader())
                    {
                        // Only the presence of a row matters; the selected value is never read.
                        if (readerClient.Read())
                        {
                            bManufacturer = true;
                        }
                        readerClient.Close();
                        dbConnClient.Close();
                        return bManufacturer;
                    }
                }
            }
            finally
            {
                dbConnClient.Dispose();
            }
        }

        /// <summary>
        /// Returns the same rows and order as GetClientsIntegrationIDForUser, but Name is the
        /// trimmed IntegrationID.
        /// </summary>
        public override CommonLibrary.NameValue.NameGUIDList GetAllClientsForUser2(Guid UserID, bool bManufacturer)
        {
            string sSQL;
            CommonLibrary.NameValue.NameGUIDList Clients = new CommonLibrary.NameValue.NameGUIDList();
            CommonLibrary.NameValue.NameGUID ar;
            SqlConnection dbConnClient = new SqlConnection();
            try
            {
                dbConnClient.ConnectionString = sDataBaseLocation;
                dbConnClient.Open();

                if (!bManufacturer)
                {
                    sSQL = "SELECT Clients.ClientID, Clients.IntegrationID FROM Users INNER JOIN (Clients INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID WHERE (((Users.UserID)=@UserID)) order by ClientName";
                }
                else
                {
                    sSQL = "SELECT Clients.ClientID, Clients.IntegrationID FROM Clients ORDER BY ClientName";
                }

                using (SqlCommand commandClient = new SqlCommand(sSQL, dbConnClient))
                {
                    commandClient.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                    commandClient.CommandType = CommandType.Text;
                    commandClient.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader readerClient = commandClient.ExecuteReader())
                    {
                        while (readerClient.Read())
                        {
                            ar = new CommonLibrary.NameValue.NameGUID();
                            ar.ID = (Guid)readerClient["ClientID"];
                            // A NULL IntegrationID becomes an empty string here rather than
                            // "None", because Convert.ToString of DBNull returns "". Trim removes
                            // padding, such as that of a fixed-width column.
                            ar.Name = Convert.ToString(readerClient["IntegrationID"]).Trim();

                            Clients.Add(ar);
                        }
                        readerClient.Close();
                        dbConnClient.Close();
                        return Clients;
                    }
                }
            }
            finally
            {
                dbConnClient.Dispose();
            }
        }

        public override CommonLibrary.NameValue.NameGUIDList GetAllClientsForUser(System.Guid UserID, bool bManufacturer)
        {
            // Any non-zero sort value means ordering by client name; 1 is passed for that.
            return GetAllClientsForUser(UserID, bManufacturer, 1);  // dropdown ordered by customer name
        }

        /// <summary>
        /// Builds display labels from IntegrationID, ClientName and BillCity. iSortBy 0 orders by
        /// IntegrationID and puts it first in the label. Any other value orders by ClientName and
        /// puts the name first, so the label's leading part matches the sort order the user sees.
        /// </summary>
        public override CommonLibrary.NameValue.NameGUIDList GetAllClientsForUser(System.Guid UserID, bool bManufacturer, int iSortBy)
        {
            string sSQL;
            System.Data.SqlClient.SqlConnection dbConnClient = new System.Data.SqlClient.SqlConnection();
            CommonLibrary.NameValue.NameGUIDList Clients = new CommonLibrary.NameValue.NameGUIDList();
            CommonLibrary.NameValue.NameGUID ar;
            try
            {
                dbConnClient.ConnectionString = sDataBaseLocation;
                dbConnClient.Open();

                if (!bManufacturer)
                {
                    sSQL = "SELECT Clients.IntegrationID, Clients.ClientID, Clients.ClientName, Clients.BillCity FROM Users INNER JOIN (Clients INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID WHERE (((Users.UserID)=@UserID)) ";
                }
                else
                {
                    sSQL = "SELECT Clients.IntegrationID, Clients.ClientID, Clients.ClientName, Clients.BillCity FROM Clients ";
                }
                // Only 0 is checked, so negative or large values all fall into the ClientName
                // ordering.
                if (iSortBy == 0)
                {
                    sSQL += " ORDER BY Clients.IntegrationID ";
                }
                else
                {
                    sSQL += " ORDER BY Clients.ClientName";
                }
                using (System.Data.SqlClient.SqlCommand commandClient = new System.Data.SqlClient.SqlCommand(sSQL, dbConnClient))
                {
                    commandClient.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                    commandClient.CommandType = System.Data.CommandType.Text;
                    commandClient.CommandTimeout = CommandTimeOut;
                    using (System.Data.SqlClient.SqlDataReader readerClient = commandClient.ExecuteReader())
                    {
                        while (readerClient.Read())
                        {
                            ar = new CommonLibrary.NameValue.NameGUID();
                            ar.ID = (Guid)readerClient["ClientID"];
                            // Example: with IntegrationID "A7", name "Acme" and city "Rome", sort
                            // 0 gives "A7 - Acme - Rome" and any other value gives "Acme - Rome -
                            // A7". Without a city the middle part is dropped, e.g. "A7 - Acme" or
                            // "Acme - A7".
                            if (iSortBy == 0)
                            {
                                if (readerClient["ClientName"] != System.DBNull.Value && readerClient["BillCity"] != System.DBNull.Value && readerClient["IntegrationID"] != System.DBNull.Value)
                                {
                                    ar.Name = Convert.ToString(readerClient["IntegrationID"]).Trim() + " - " + readerClient["ClientName"].ToString().Trim() + " - " + readerClient["BillCity"].ToString().Trim();
                                }
                                else if (readerClient["ClientName"] != System.DBNull.Value && readerClient["IntegrationID"] != System.DBNull.Value)
                                {
                                    ar.Name = Convert.ToString(readerClient["IntegrationID"]).Trim() + " - " + readerClient["ClientName"].ToString().Trim();
                                }
                                else
                                {
                                    // Reached when ClientName or IntegrationID is NULL, and
                                    // BillCity is then ignored. A NULL ClientName yields an empty
                                    // label, because DBNull.ToString() returns "".
                                    ar.Name = readerClient["ClientName"].ToString().Trim();
                                }
                            }
                            else
                            {
                                if (readerClient["ClientName"] != System.DBNull.Value && readerClient["BillCity"] != System.DBNull.Value && readerClient["IntegrationID"] != System.DBNull.Value)
                                {
                                    ar.Name = readerClient["ClientName"].ToString().Trim() + " - " + readerClient["BillCity"].ToString().Trim() + " - " + Convert.ToString(readerClient["IntegrationID"]).Trim();
                                }
                                else if (readerClient["ClientName"] != System.DBNull.Value && readerClient["IntegrationID"] != System.DBNull.Value)
                                {
                                    ar.Name = readerClient["ClientName"].ToString().Trim() + " - " + Convert.ToString(readerClient["IntegrationID"]).Trim();
                                }
                                else if (readerClient["ClientName"] != System.DBNull.Value)
                                {
                                    ar.Name = readerClient["ClientName"].ToString().Trim();
                                }
                            }

                            Clients.Add(ar);
                        }
                        readerClient.Close();
                        dbConnClient.Close();
                        return Clients;
                    }
                }
            }
            finally
            {
                dbConnClient.Dispose();
            }
        }

        /// <summary>
        /// Gets all Users to which the given User corresponds (i.e. can see).
        ///  </summary>
        public override UserDataMgtList GetUsersCorrespondingTo(Guid userID, Boolean isManufacturer)
        {
            // Passing null as the filter lists every visible user.
            return GetUsersCorrespondingTo(userID, isManufacturer, null);
        }


        /// <param name="filterByUserId">Optionally check if corresponding to a specific user.</param>
        public override UserDataMgtList GetUsersCorrespondingTo(Guid userID, Boolean isManufacturer, Guid? filterByUserId)
        {
            UserDataMgtList users = new UserDataMgtList();

            // A null filter and a Guid.Empty filter both mean "no filter". The same flag drives
            // both the extra SQL predicate and the extra parameter, so the query never names a
            // parameter that was not added.
            var hasUserFilter = filterByUserId != null && filterByUserId != Guid.Empty;
            using (SqlConnection dbConn = new SqlConnection()) 
            {
                dbConn.ConnectionString = sDataBaseLocation;
                dbConn.Open();
                using (SqlCommand dbCommand = new SqlCommand(GetCorrespondingToQuery(isManufacturer, hasUserFilter, false), dbConn))
                {
                    SqlParameter parm = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
                    parm.Value = userID;
                    dbCommand.Parameters.Add(parm);

                    if (hasUserFilter)
                    {
                        // A non-null Guid? boxes to its Guid value, so AddWithValue infers a
                        // uniqueidentifier parameter.
                        dbCommand.Parameters.AddWithValue("@FilterByUserID", filterByUserId);
                    }

                    dbCommand.CommandType = System.Data.CommandType.Text;
                    dbCommand.CommandTimeout = CommandTimeOut;
                    using (SqlDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            UserDataMgt user =
                                new UserDataMgt();

                            // Positions follow the SELECT list built by GetCorrespondingToQuery: 0
                            // userid, 1 UserName, 2 first name, 3 last name, 4 groupSecurityLevel,
                            // 5 TwoStep. Column 4 is not read. Reordering that SELECT list means
                            // changing these indexes too.
                            if (!dataReader.IsDBNull(0))
                            {
                                user.UserID = dataReader.GetGuid(0);
                            }
                            if (!dataReader.IsDBNull(1))
                            {
                                user.UserName = dataReader.GetString(1);
                            }
                            if (!dataReader.IsDBNull(2))
                            {
                                user.FirstName = dataReader.GetString(2);
                            }
                            if (!dataReader.IsDBNull(3))
                            {
                                user.LastName = dataReader.GetString(3);
                            }

                            if (!dataReader.IsDBNull(5))
                            {
                                // Convert.ToBoolean accepts a bit or a numeric value, where 0 is
                                // false.
                                user.TwoStep = Convert.ToBoolean(dataReader[5]);
                            }
                            users.Add(user);
                        }
                        dataReader.Close();
                        dbConn.Close();
                    }
                }
            }

            return users;
        }

        /// <summary>
        /// Tells whether lookForUserId is among the users userID can see. It uses the EXISTS form
        /// of the query, so the server returns a single 1 or 0 instead of user rows.
        /// </summary>
        public override bool DoesUserCorrespondTo(Guid userID, bool isManufacturer, Guid lookForUserId) 
        {
            string sql = GetCorrespondingToQuery(isManufacturer, true, true);
            using (SqlConnection dbConn = new SqlConnection()) 
            {
                // The command is created before the connection string is set. That is fine,
                // because the command only holds the connection object, which is opened before the
                // query runs.
                using (SqlCommand dbCommand = dbConn.CreateCommand()) 
                {
                    dbConn.ConnectionString = sDataBaseLocation;
                    dbConn.Open();
                    dbCommand.CommandText = sql;
                    dbCommand.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = userID;
                    dbCommand.Parameters.Add("@FilterByUserID", SqlDbType.UniqueIdentifier).Value = lookForUserId;
                    // CommandTimeout is not set here, so SqlCommand's default of 30 seconds
                    // applies instead of CommandTimeOut. CommandType keeps its default, Text.
                    return Convert.ToBoolean(dbCommand.ExecuteScalar());
                }
            }
        }

        private static string GetCorrespondingToQuery(bool isManufacturer, bool filterByUser, bool checkRelationshipExists)
        {
            var sql = new StringBuilder();

            if (checkRelationshipExists)
            {
                sql.Append("SELECT CASE WHEN EXISTS (");
            }

            sql.Append("SELECT ");


            // we only need a number to represent the result
            if (checkRelationshipExists)
            {
                sql.Append("1");
            }
            else if (isManufacturer)
            {
                sql.Append("Users.userid,Users.UserName,Users.userFirstName,Users.userLastName,Groups.groupSecurityLevel,Users.TwoStep");
            }
            else
            {
                // DISTINCT is needed because a user who shares several clients with the caller
                // matches once per shared client. If both are linked to clients X and Y, the join
                // yields two rows for that user, and DISTINCT merges them.
                sql.Append("DISTINCT UTC.userid,UTC.UserName,UTC.userFirstName,UTC.userLastName,UTC.groupSecurityLevel,UTC.TwoStep");
            }

            if (isManufacturer)
            {
                // Manufacturer: every user whose group security level is at most the caller's, so
                // a caller at level 5 sees levels 1 to 5 but not 6, and sees themselves. If the
                // caller has no Users row, the subquery gives NULL, the comparison is never true
                // and no rows return.
                sql.Append(" FROM Users \r\n                             INNER JOIN Groups ON Users.GroupId = Groups.groupId \r\n                             WHERE Groups.groupSecurityLevel <= (\r\n                               SELECT Groups.groupSecurityLevel FROM Groups WHERE Groups.groupId = (\r\n                                 SELECT GroupId FROM Users WHERE Users.userid = @UserID\r\n                               )\r\n                             )");
                if (filterByUser)
                {
                    // The space on either side keeps this fragment apart from the subquery text
                    // before it and the ORDER BY after it.
                    sql.Append(" AND Users.UserID = @FilterByUserID ");
                }
                if (!checkRelationshipExists)
                {
                    sql.Append(" ORDER BY Users.UserName");
                }
            }
            else
            {
                // Non-manufacturer: UTC holds every user-client link together with that user's
                // group level, and UTC2 holds the caller's own client links. Joining them on
                // ClientID keeps users who share at least one client with the caller, and the same
                // security-level cap applies. A caller with any client therefore sees themselves.
                sql.Append(" FROM (\r\n                                        SELECT UG.*, UsersToClients.ClientID \r\n                                        FROM (\r\n                                            SELECT Users.*, Groups.groupSecurityLevel \r\n                                            FROM Users \r\n                                            INNER JOIN Groups ON Users.GroupId = Groups.groupId\r\n                                        ) AS UG\r\n                                        INNER JOIN UsersToClients ON UG.userid = UsersToClients.userid\r\n                                    ) AS UTC \r\n                                    INNER JOIN (\r\n                                        SELECT Clients.ClientID, UsersToClients.userid, Clients.ClientName \r\n                                        FROM Clients \r\n                                        INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID \r\n                                        WHERE userid = @UserID\r\n                                    ) AS UTC2 ON UTC.ClientID = UTC2.ClientID \r\n                                    WHERE UTC.groupSecurityLevel <= (\r\n                                        SELECT Groups.groupSecurityLevel \r\n                                        FROM Groups \r\n                                        WHERE Groups.groupId = (\r\n                                            SELECT GroupId \r\n                                            FROM Users \r\n                                            WHERE Users.userid = @UserID\r\n                                        )\r\n                                    )");
                if (filterByUser)
                {
                    sql.Append(" AND UTC.UserID = @FilterByUserID ");
                }
                if (!checkRelationshipExists)
                {
                    // ORDER BY UserName is valid alongside DISTINCT because UserName is in the
                    // select list.
                    sql.Append("  ORDER BY UserName");
                }
            }

            if (checkRelationshipExists)
            {
                // Closes the EXISTS opened at the start, so the statement returns exactly one row
                // with 1 or 0.
                sql.Append(") THEN 1 ELSE 0 END");
            }


            return sql.ToString();
        }

        /// <summary>
        /// Computes the allowed markup amount range by layering sources in order: system settings,
        /// then the current user, then the two-step company, then the client. Each later source can
        /// narrow the bounds or fill them when they are unset. A result of 0 and 0 is what remains
        /// when no usable bounds exist.
        /// </summary>
        public override void GetMarginAmtRange(System.Guid ClientID, Guid twoStepCompanyID, out double dMinAmt, out double dMaxAmt)
        {
            double systemMinDefault, systemMaxDefault;
            // The third and fourth outputs of GetSystemMarginSettings are taken as the amount
            // bounds here. The first two land in variables that are not used later.
            GetSystemMarginSettings(out systemMinDefault, out systemMaxDefault, out dMinAmt, out dMaxAmt);

            double dUserMin, dUserMax;
            // Reads the bounds of the user held by this object's UserID member. They come back as
            // double.MinValue/double.MaxValue when the row or a column is missing.
            GetUserMarginAmtRange(out dUserMin, out dUserMax);

            // 0 and 0 count as "no range yet", so the user's bounds, sentinels included, are taken
            // whole.
            if (dMinAmt == 0 && dMaxAmt == 0)
            {
                dMinAmt = dUserMin;
                dMaxAmt = dUserMax;
            }
            else
            {
                // A user with both bounds at 0 leaves the system range untouched. A missing user
                // row gives the two sentinels, which are non-zero, but Math.Max and Math.Min with
                // them keep the current bounds.
                if (dUserMin != 0 || dUserMax != 0)
                {
                    if (dMinAmt == double.MinValue)
                    {
                        dMinAmt = dUserMin;
                    }
                    else
                    {
                        // Narrowing keeps the tighter side of each bound. System 10 to 100 with
                        // user 20 to 150 gives 20 to 100.
                        dMinAmt = System.Math.Max(dMinAmt, dUserMin);
                    }
                    if (dMaxAmt == double.MaxValue)
                    {
                        dMaxAmt = dUserMax;
                    }
                    else
                    {
                        dMaxAmt = System.Math.Min(dMaxAmt, dUserMax);
                    }
                }
            }

            // Applies only when the config enables two-step company pricing and a company ID is
            // given. A company whose markup type is NoRestriction is skipped.
            if (AppConfig != null && AppConfig.EnableTwoStepCompanyPricingFields && twoStepCompanyID!=Guid.Empty)
            {
                var twoStepCompany = this.GetCompany(twoStepCompanyID);
                if (twoStepCompany != null && twoStepCompany.MarkupType!= TwoStepCompanyMarkupTypes.NoRestriction)
                {
                    double min = Convert.ToDouble(twoStepCompany.MinMarkupAmount);
                    double max = Convert.ToDouble(twoStepCompany.MaxMarkupAmount);
                    // A range that is unset (both 0) or unbounded (both sentinels) is replaced by
                    // the company's amounts outright.
                    if ((dMinAmt == 0 && dMaxAmt == 0) || (dMinAmt == double.MinValue && dMaxAmt == double.MaxValue))
                    {
                        dMinAmt = min;
                        dMaxAmt = max;
                    }
                    else
                    {
                        if (min != 0 || max != 0)
                        {
                            // Here a min of 0 is also taken as unset and replaced, unlike in the
                            // user and client steps, where 0 is a real lower bound.
                            if (dMinAmt == 0 || dMinAmt == double.MinValue)
                            {
                                dMinAmt = min;
                            }
                            else
                            {
                                dMinAmt = System.Math.Max(dMinAmt, min);
                            }
                            // A max of 0 takes the company maximum. A double.MaxValue max is
                            // narrowed by Math.Min to the company maximum.
                            if (dMaxAmt == 0 || dMaxAmt == double.MinValue)
                            {
                                dMaxAmt = max;
                            }
                            else
                            {
                                dMaxAmt = System.Math.Min(dMaxAmt, max);
                            }
                        }
                    }
                }
            }

            // Guid.Empty skips the client step. Otherwise the client's MinMarkupAmt/MaxMarkupAmt
            // are merged the same way the user's were.
            if (ClientID != System.Guid.Empty)
            {
                double dClientMin, dClientMax;
                GetClientMarginAmtRange(ClientID, out dClientMin, out dClientMax);
                if (dMinAmt == 0 && dMaxAmt == 0)
                {
                    dMinAmt = dClientMin;
                    dMaxAmt = dClientMax;
                }
                else
                {
                    if (dClientMin != 0 || dClientMax != 0)
                    {
                        if (dMinAmt == double.MinValue)
                        {
                            dMinAmt = dClientMin;
                        }
                        else
                        {
                            dMinAmt = System.Math.Max(dMinAmt, dClientMin);
                        }
                        if (dMaxAmt == double.MaxValue)
                        {
                            dMaxAmt = dClientMax;
                        }
                        else
                        {
                            dMaxAmt = System.Math.Min(dMaxAmt, dClientMax);
                        }
                    }
                }
            }
            // Any sentinel still left means one side was never bounded, and then both bounds are
            // cleared to 0. For example, min 10 with max double.MaxValue ends as 0 and 0.
            if (dMinAmt == double.MinValue || dMaxAmt == double.MaxValue)
            {
                dMinAmt = 0;
                dMaxAmt = 0;
            }
        }

        /// <summary>
        /// Same layering as GetMarginAmtRange, applied to percentage columns and the company's
        /// percentage fields.
        /// </summary>
        public override void GetMarginPctRange(System.Guid ClientID, Guid twoStepCompanyID, out double dMinPct, out double dMaxPct)
        {
            double systemMinDefault, systemMaxDefault;
            // The first two outputs of GetSystemMarginSettings are the percentage bounds here; the
            // other two are not used.
            GetSystemMarginSettings(out dMinPct, out dMaxPct, out systemMinDefault, out systemMaxDefault);

            double dUserMin, dUserMax;
            GetUserMarginPctRange(out dUserMin, out dUserMax);
            // Like the amount version, 0 and 0 means unset, so the user's bounds replace it
            // entirely.
            if (dMinPct == 0 && dMaxPct == 0)
            {
                dMinPct = dUserMin;
                dMaxPct = dUserMax;
            }
            else
            {
                if (dUserMin != 0 || dUserMax != 0)
                {
                    if (dMinPct == double.MinValue)
                    {
                        dMinPct = dUserMin;
                    }
                    else
                    {
                        // System 5 to 40 with user 10 to 50 narrows to 10 to 40.
                        dMinPct = System.Math.Max(dMinPct, dUserMin);
                    }
                    if (dMaxPct == double.MaxValue)
                    {
                        dMaxPct = dUserMax;
                    }
                    else
                    {
                        dMaxPct = System.Math.Min(dMaxPct, dUserMax);
                    }
                }
            }

            if (AppConfig != null && AppConfig.EnableTwoStepCompanyPricingFields && twoStepCompanyID != Guid.Empty)
            {
                var twoStepCompany = this.GetCompany(twoStepCompanyID);
                if (twoStepCompany != null && twoStepCompany.MarkupType != TwoStepCompanyMarkupTypes.NoRestriction)
                {
                    var min = Convert.ToDouble(twoStepCompany.MinMarkupPercentage);
                    var max = Convert.ToDouble(twoStepCompany.MaxMarkupPercentage);
                    // Both the unset and the fully unbounded cases take the company percentages
                    // whole.
                    if ((dMinPct == 0 && dMaxPct == 0) || (dMinPct == double.MinValue && dMaxPct == double.MaxValue))
                    {
                        dMinPct = min;
                        dMaxPct = max;
                    }
                    else
                    {
                        if (min != 0 || max != 0)
                        {
                            // As with amounts, a zero min is replaced by the company minimum here,
                            // not compared with it.
                            if (dMinPct == 0 || dMinPct == double.MinValue)
                            {
                                dMinPct = min;
                            }
                            else
                            {
                                dMinPct = System.Math.Max(dMinPct, min);
                            }
                            if (dMaxPct == 0 || dMaxPct == double.MinValue)
                            {
                                dMaxPct = max;
                            }
                            else
                            {
                                dMaxPct = System.Math.Min(dMaxPct, max);
                            }
                        }
                    }
                }
            }

            if (ClientID != System.Guid.Empty)
            {
                double dClientMin, dClientMax;
                GetClientMarginPctRange(ClientID, out dClientMin, out dClientMax);
                // The client step follows the user-step rules, with the client's own percentage
                // columns.
                if (dMinPct == 0 && dMaxPct == 0)
                {
                    dMinPct = dClientMin;
                    dMaxPct = dClientMax;
                }
                else
                {
                    if (dClientMin != 0 || dClientMax != 0)
                    {
                        if (dMinPct == double.MinValue)
                        {
                            dMinPct = dClientMin;
                        }
                        else
                        {
                            dMinPct = System.Math.Max(dMinPct, dClientMin);
                        }
                        if (dMaxPct == double.MaxValue)
                        {
                            dMaxPct = dClientMax;
                        }
                        else
                        {
                            dMaxPct = System.Math.Min(dMaxPct, dClientMax);
                        }
                    }
                }
            }
            // One unbounded side clears both percentages to 0, so callers never get a sentinel
            // back.
            if (dMinPct == double.MinValue || dMaxPct == double.MaxValue)
            {
                dMinPct = 0;
                dMaxPct = 0;
            }
        }

        /// <summary>
        /// Reads one client's amount bounds. It starts from the sentinels, so a missing client row
        /// or a NULL column means "no bound" on that side.
        /// </summary>
        private void GetClientMarginAmtRange(System.Guid ClientID, out double dMinAmt, out double dMaxAmt)
        {
            dMinAmt = double.MinValue;
            dMaxAmt = double.MaxValue;
            using (SqlConnection dbConnClient = GetSqlConnection())
            {
                {
                    using (SqlCommand commandClient =
                        new SqlCommand("select MinMarkupAmt, MaxMarkupAmt from clients where ClientID = @ClientID",
                                                                dbConnClient))
                    {
                        commandClient.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier).Value = ClientID;
                        commandClient.CommandType = CommandType.Text;
                        commandClient.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader readerClient = commandClient.ExecuteReader())
                        {
                            if (readerClient.Read())
                            {
                                if (!readerClient.IsDBNull(0))
                                    dMinAmt = Convert.ToDouble(readerClient[0]);
                                if (!readerClient.IsDBNull(1))
                                    dMaxAmt = Convert.ToDouble(readerClient[1]);
                            }
                            // Returning inside the using blocks disposes the reader, command and
                            // connection.
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Percentage twin of GetClientMarginAmtRange, with the same sentinel start and the same
        /// NULL handling.
        /// </summary>
        private void GetClientMarginPctRange(System.Guid ClientID, out double dMinPct, out double dMaxPct)
        {
            dMinPct = double.MinValue;
            dMaxPct = double.MaxValue;
            using (SqlConnection dbConnClient = GetSqlConnection())
            {
                {

                    using (SqlCommand commandClient =
                        new SqlCommand("select MinMarkupPct, MaxMarkupPct from clients where ClientID = @ClientID",
                                                                dbConnClient))
                    {
                        SqlParameter parm = new SqlParameter("@ClientID", System.Data.SqlDbType.UniqueIdentifier);
                        parm.Value = ClientID;
                        commandClient.Parameters.Add(parm);
                        commandClient.CommandType = CommandType.Text;
                        commandClient.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader readerClient = commandClient.ExecuteReader())
                        {
                            if (readerClient.Read())
                            {
                                if (!readerClient.IsDBNull(0))
                                    dMinPct = Convert.ToDouble(readerClient[0]);
                                if (!readerClient.IsDBNull(1))
                                    dMaxPct = Convert.ToDouble(readerClient[1]);
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Uses the class's UserID member rather than a parameter, so the bounds belong to
        /// whichever user this data-access object was set up for.
        /// </summary>
        private void GetUserMarginAmtRange(out double dMinAmt, out double dMaxAmt)
        {
            dMinAmt = double.MinValue;
            dMaxAmt = double.MaxValue;
            using (SqlConnection dbConnUser = GetSqlConnection())
            {
                {
                    string sSQL = "SELECT MinMarkupAmt, MaxMarkupAmt FROM Users WHERE UserID = @UserID";
                    using (SqlCommand commandUser = new SqlCommand(sSQL, dbConnUser))
                    {
                        commandUser.Parameters.Add("@UserID", SqlDbType.UniqueIdentifier).Value = UserID;
                        commandUser.CommandType = CommandType.Text;
                        commandUser.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader readerUser = commandUser.ExecuteReader())
                        {
                            // No matching row leaves both sentinels in place, which the merge in
                            // GetMarginAmtRange treats as having no effect.
                            if (readerUser.Read())
                            {
                                if (!readerUser.IsDBNull(0))
                                    dMinAmt = Convert.ToDouble(readerUser[0]);
                                if (!readerUser.IsDBNull(1))
                                    dMaxAmt = Convert.ToDouble(readerUser[1]);
                            }
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Percentage twin of GetUserMarginAmtRange, also keyed on the UserID member.
        /// </summary>
        private void GetUserMarginPctRange(out double dMinPct, out double dMaxPct)
        {
            dMinPct = double.MinValue;
            dMaxPct = double.MaxValue;
            using (SqlConnection dbConnUser = GetSqlConnection())
            {
                {
                    using (SqlCommand commandUser =
                        new SqlCommand("SELECT MinMarkupPct, MaxMarkupPct FROM Users WHERE UserID = @UserID",
                                                                dbConnUser))
                    {
                        SqlParameter parm = new SqlParameter("@UserID", System.Data.SqlDbType.UniqueIdentifier);
                        parm.Value = UserID;
                        commandUser.Parameters.Add(parm);
                        commandUser.CommandType = CommandType.Text;
                        commandUser.CommandTimeout = CommandTimeOut;
                        using (SqlDataReader readerUser = commandUser.ExecuteReader())
                        {
                            // A NULL in either column leaves that side at its sentinel, so a user
                            // can be bounded on one side only.
                            if (readerUser.Read())
                            {
                                if (!readerUser.IsDBNull(0))
                                    dMinPct = Convert.ToDouble(readerUser[0]);
                                if (!readerUser.IsDBNull(1))
                                    dMaxPct = Convert.ToDouble(readerUser[1]);
                            }
                            return;
                        }
                    }
                }
            }
        }
    }
}
