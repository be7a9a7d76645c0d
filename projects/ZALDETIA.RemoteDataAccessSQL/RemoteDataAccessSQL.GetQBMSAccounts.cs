/*
 * Reads and writes SQL Server rows for integration accounts, client searches, parent/child client
 * links, held item types, line-item held items, retention settings, line-item retentions, password
 * resets, a restore queue and user-to-client links. Most public methods take a connection from
 * GetSqlConnection and run commands on it without calling Open, so they rely on it being returned
 * already open, since ADO.NET refuses to execute on a closed connection. Three public methods
 * instead build a SqlConnection from sDataBaseLocation and open it themselves. The private
 * line-item helpers receive a connection from their caller and run inside whatever scope that
 * caller owns. Save paths send optional parameters only when a value is set, and write the id
 * returned by ExecuteScalar back onto the object, so the next save of that object passes the id.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel.Design;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Linq;
using System.Windows.Forms;
using System.Security.Cryptography;
using System.Text;
using WeltaRia.WebCommon;
using WeltaRia.WebCommon.Encryption;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.StockUnits;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Gets the QBMS accounts information.
        /// </summary>
        /// <returns></returns>
        public override TormeVex.QBMSAccountList GetQBMSAccounts()
        {
            // Starts empty and receives one account per IntegrationGroups row; the account details
            // are filled in by a second pass further down.
            TormeVex.QBMSAccountList retVal = new TormeVex.QBMSAccountList();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                // The first pass only collects group names. The name and ticket for each group are
                // looked up after this reader is disposed, on the same connection.
                SqlCommand sqlComm = new SqlCommand("SELECT GroupName From IntegrationGroups", pplusConn);
                sqlComm.CommandType = System.Data.CommandType.Text;
                sqlComm.CommandTimeout = CommandTimeOut;

                using (SqlDataReader dr = sqlComm.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        TormeVex.QBMSAccount oAccount = new QBMSAccount();
                        // A NULL group name leaves IntegrationGroup at its default, and the
                        // account is still added to the list.
                        if (!(dr.IsDBNull(0)))
                        {
                            oAccount.IntegrationGroup = dr[0].ToString();
                        }
                        retVal.Add(oAccount);
                    }
                }
                // With no groups at all, one blank account is added. The caller therefore always
                // gets at least one entry, and the lookup below runs for it with an empty group
                // name. Example: an empty IntegrationGroups table yields one account whose
                // IntegrationGroup is null, queried as ''.
                if (retVal.Count == 0)
                {
                    retVal.Add(new QBMSAccount());
                }
                // This runs only after the first reader's using block has closed it. Without
                // multiple active result sets, a SqlConnection accepts no new reader while another
                // is open. The loop changes properties of the items but never the list itself, so
                // enumerating it is allowed.
                foreach (TormeVex.QBMSAccount oAccount in retVal)
                {
                    SqlCommand sqlComm1 = new SqlCommand("SELECT QBMSAccountName, ConnectionTicketEnc FROM QBMSAccounts WHERE IntegrationGroup = @IntegrationGroup", pplusConn);
                    sqlComm1.CommandType = System.Data.CommandType.Text;
                    sqlComm1.CommandTimeout = CommandTimeOut;
                    // The ?? turns a null group, from a NULL name or from the placeholder account,
                    // into an empty string. The query then matches an account row stored under an
                    // empty group.
                    sqlComm1.Parameters.AddWithValue("@IntegrationGroup", oAccount.IntegrationGroup ?? string.Empty);
                    using (SqlDataReader dr = sqlComm1.ExecuteReader())
                    {
                        // Only the first matching row is used; further accounts with the same
                        // group are ignored. When nothing matches, the account keeps only its
                        // group name.
                        if (dr.Read())
                        {
                            if (dr["QBMSAccountName"] != DBNull.Value)
                            {
                                oAccount.AccountName = dr["QBMSAccountName"].ToString();
                            }
                            if (dr["ConnectionTicketEnc"] != DBNull.Value)
                            {
                                // The column is binary, cast to byte[] and passed to DeCrypt. It
                                // is the column SaveQBMSAccount fills with the output of EnCrypt.
                                oAccount.ConnectionTicket = DeCrypt((byte[])dr["ConnectionTicketEnc"]);
                            }
                        }
                    }

                }
            }

            return retVal;

        }

        /// <summary>
        /// Saves the QBMS account information.
        /// </summary>
        /// <param name="oAccount">The TormeVex.QBMSAccount object.</param>
        public override void SaveQBMSAccount(TormeVex.QBMSAccount oAccount)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand sqlComm = new SqlCommand("SaveQBMSAccount", pplusConn);
                sqlComm.CommandType = System.Data.CommandType.StoredProcedure;
                sqlComm.CommandTimeout = CommandTimeOut;
                // The group is always sent. The name and ticket below are added only when
                // non-empty, so an empty value reaches the stored procedure as an absent
                // parameter.
                sqlComm.Parameters.AddWithValue("@IntegrationGroup", oAccount.IntegrationGroup);
                if (!string.IsNullOrEmpty(oAccount.AccountName))
                {
                    sqlComm.Parameters.AddWithValue("@AccountName", oAccount.AccountName);
                }

                if (!string.IsNullOrEmpty(oAccount.ConnectionTicket))
                {
                    // The plain ticket is passed through EnCrypt and stored in the
                    // ConnectionTicketEnc column that the two read methods run through DeCrypt.
                    sqlComm.Parameters.AddWithValue("@ConnectionTicketEnc", EnCrypt(oAccount.ConnectionTicket));
                }

                sqlComm.ExecuteNonQuery();
            }



        }

        /// <summary>
        /// Gets the QBMS connection ticket from the client's integration group.
        /// </summary>
        /// <param name="gClientID">The gClientID.</param>
        /// <returns></returns>
        public override string GetQBMSConnectionTicketForClient(Guid gClientID)
        {
            // Stays null when the client has no matching account or the stored ticket is NULL.
            string retVal = null;

            using (SqlConnection pplusConn = GetSqlConnection())
            {

                // The subquery maps the client to its integration group. ISNULL turns a client
                // without a group into '', so such a client matches the account stored under an
                // empty group.
                SqlCommand sqlComm = new SqlCommand("SELECT ConnectionTicketEnc FROM QBMSAccounts WHERE IntegrationGroup = " +
                    "(SELECT ISNULL(Clients.IntegrationGroup, '') FROM Clients WHERE Clients.ClientID = '" + gClientID.ToString() + "')", pplusConn);
                sqlComm.CommandType = System.Data.CommandType.Text;
                sqlComm.CommandTimeout = CommandTimeOut;

                // ExecuteScalar returns null when no row matches and DBNull when the column is
                // NULL. Both are checked so that neither reaches the byte[] cast.
                object scalarReturn = sqlComm.ExecuteScalar();
                if (scalarReturn != DBNull.Value && scalarReturn != null)
                {
                    retVal = DeCrypt((byte[])scalarReturn);
                }

            }

            return retVal;
        }

        /// <summary>
        /// Gets all the client id's that match the search
        /// </summary>
        /// <param name="IntegrationIDSearchString"></param>
        /// <param name="NameSearchString"></param>
        /// <param name="OnlyParentClients"></param>
        /// <param name="RestrictByParentClient"></param>
        /// <returns></returns>
        public override ClientSearchInformationList GetAllClientIDsNamesIIDs(string IntegrationIDSearchString,
            string NameSearchString, bool OnlyParentClients, Guid RestrictByParentClient)
        {
            // Only these four options are set. IsManufacturer, UserID, BillToSearchString and
            // ExtraField4SearchString keep whatever defaults ClientSearchOptions gives them, and
            // those defaults still decide the joins and filters in GetClientSearchResults.
            ClientSearchOptions oSearch = new ClientSearchOptions();
            oSearch.IntegrationIDSearchString = IntegrationIDSearchString;
            oSearch.NameSearchString = NameSearchString;
            oSearch.OnlyParentClients = OnlyParentClients;
            oSearch.RestrictByParentClient = RestrictByParentClient;

            return GetClientSearchResults(oSearch);
        }

        /// <summary>
        /// Gets all the client id's that match the search
        /// </summary>
        /// <param name="oCSO"></param>
        /// <returns></returns>
        public override ClientSearchInformationList GetClientSearchResults(ClientSearchOptions oCSO)
        {
            // The whole query is built as text, one fragment at a time. The joins come first, then
            // each non-empty filter joined by WHERE or AND, then the user restriction.
            StringBuilder strSql = new StringBuilder();

            ClientSearchInformationList Retval = new ClientSearchInformationList();
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                // DISTINCT is needed because the joins below can return a client several times,
                // once per linked user or per parent/child row.
                strSql.Append("Select DISTINCT Clients.ClientName,Clients.ClientID,Clients.IntegrationID,Clients.BillTo,Clients.ExtraField4 from Clients");
                // Clients seen by a non-manufacturer are limited to those linked to a user in
                // UsersToClients; the matching UserID filter is appended near the end.
                if (!oCSO.IsManufacturer)
                {
                    strSql.Append(" INNER JOIN UsersToClients UC WITH (NOLOCK) ON Clients.ClientID = UC.ClientID");
                }
                if (oCSO.OnlyParentClients || oCSO.RestrictByParentClient != Guid.Empty)
                {
                    // With OnlyParentClients the client is matched as a parent
                    // (ClientsToClients.ClientID). Otherwise the client is matched as a child
                    // (ChildClientID), and the RestrictByParentClient filter below picks which
                    // parent.
                    strSql.Append(" INNER JOIN ClientsToClients WITH (NOLOCK) ON Clients.ClientID = ClientsToClients.");
                    if (oCSO.OnlyParentClients)
                        strSql.Append("ClientID");
                    else
                        strSql.Append("ChildClientID");
                }
                // Tracks whether WHERE has been written, so the first active filter writes WHERE
                // and each later one writes AND. Example: name and bill-to set, integration id
                // empty gives " WHERE Clients.ClientName like … AND Clients.BillTo like …".
                bool AppendWhere = false;
                if (!string.IsNullOrEmpty(oCSO.IntegrationIDSearchString))
                {
                    AppendWhere = true;
                    // This is the first possible filter, so it writes WHERE without checking the
                    // flag. Its literal always uses the N prefix, while the name and bill-to
                    // filters ask GetStringLiteralPrefix and the ExtraField4 filter uses none.
                    strSql.Append(" WHERE Clients.IntegrationID like N'");
                    // The search text goes through MakeSQLStatementSafeQuotesAllowed first and
                    // MakeSQLStatementForWildCardSearch second. The result is placed between the
                    // quotes written around it.
                    strSql.Append(SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(oCSO.IntegrationIDSearchString)));
                    strSql.Append("'");
                }
                if (!string.IsNullOrEmpty(oCSO.NameSearchString))
                {
                    if (AppendWhere)
                    {
                        strSql.Append(" AND ");
                    }
                    else
                    {
                        strSql.Append(" WHERE ");
                        AppendWhere = true;
                    }
                    // The literal prefix is derived from sDataBaseLocation and written directly
                    // before the opening quote of the name pattern.
                    string strPrefix = WeltaRia.DetermineI18NStatus.GetStringLiteralPrefix(sDataBaseLocation);
                    strSql.Append("Clients.ClientName like " + strPrefix +  "'");

                    strSql.Append(SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(oCSO.NameSearchString)));
                    strSql.Append("'");
                }
                if (oCSO.RestrictByParentClient != Guid.Empty)
                {
                    if (AppendWhere)
                    {
                        strSql.Append(" AND ");
                    }
                    else
                    {
                        strSql.Append(" WHERE ");
                        AppendWhere = true;
                    }
                    // This compares the parent column. With the ChildClientID join above, it
                    // returns the children of the given parent. When OnlyParentClients is also
                    // set, the join is on ClientID instead, so this filter matches only the given
                    // parent itself.
                    strSql.Append("ClientsToClients.ClientID = '");
                    strSql.Append(oCSO.RestrictByParentClient.ToString());
                    strSql.Append("'");
                }
                if (!string.IsNullOrEmpty(oCSO.BillToSearchString))
                {
                    if (AppendWhere)
                    {
                        strSql.Append(" AND ");
                    }
                    else
                    {
                        strSql.Append(" WHERE ");
                        AppendWhere = true;
                    }
                    string strPrefix = WeltaRia.DetermineI18NStatus.GetStringLiteralPrefix(sDataBaseLocation);
                    strSql.Append("Clients.BillTo like " + strPrefix + "'");

                    strSql.Append(SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(oCSO.BillToSearchString)));
                    strSql.Append("'");
                }
                if (!string.IsNullOrEmpty(oCSO.ExtraField4SearchString))
                {
                    if (AppendWhere)
                    {
                        strSql.Append(" AND ");
                    }
                    else
                    {
                        strSql.Append(" WHERE ");
                        AppendWhere = true;
                    }
                    strSql.Append("Clients.ExtraField4 like '");

                    strSql.Append(SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(oCSO.ExtraField4SearchString)));
                    strSql.Append("'");
                }

                // Only the non-manufacturer path joined UsersToClients, so only it can refer to
                // the UC alias.
                if (!oCSO.IsManufacturer)
                {
                    // The user filter is added whenever UserID's string form is non-empty, and it
                    // is the last condition appended.
                    if (!string.IsNullOrEmpty(oCSO.UserID.ToString()))
                    {
                        if (AppendWhere)
                        {
                            strSql.Append(" AND ");
                        }
                        else
                        {
                            strSql.Append(" WHERE ");
                            AppendWhere = true;
                        }
                        strSql.Append("UC.UserID = '");
                        strSql.Append(oCSO.UserID.ToString());
                        strSql.Append("'");
                    }
                }
                // No CommandTimeout is set here, so the SqlCommand default of 30 seconds applies
                // instead of CommandTimeOut.
                using (SqlCommand sqlComm = new SqlCommand(strSql.ToString(), pplusConn))
                {
                    sqlComm.CommandType = System.Data.CommandType.Text;
                    using (SqlDataReader dr = sqlComm.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            ClientSearchInformation z = new ClientSearchInformation();

                            // ClientID is cast directly and expected to be non-null. Each text
                            // column below becomes "" when NULL, so callers never receive a null
                            // string from this list.
                            z.ClientID = (Guid)dr["ClientID"];
                            if (dr["IntegrationID"] != DBNull.Value)
                            {
                                z.IntegrationID = (string)dr["IntegrationID"];
                            }
                            else
                            {
                                z.IntegrationID = "";
                            }
                            if (dr["ClientName"] != DBNull.Value)
                            {
                                z.ClientName = (string)dr["ClientName"];
                            }
                            else
                            {
                                z.ClientName = "";
                            }
                            if (dr["BillTo"] != DBNull.Value)
                            {
                                z.BillTo = (string)dr["BillTo"];
                            }
                            else
                            {
                                z.BillTo = "";
                            }
                            if (dr["ExtraField4"] != DBNull.Value)
                            {
                                z.ExtraField4 = (string)dr["ExtraField4"];
                            }
                            else
                            {
                                z.ExtraField4 = "";
                            }
                            Retval.Add(z);
                        }
                    }
                }
            }
            return Retval;
        }

        /// <summary>
        /// Checks to see if Parent Child Relationships are being used
        /// </summary>
        /// <returns></returns>
        public override bool AreParentChildClientRelationshipsUsed()
        {
            // Becomes true only when ClientsToClients holds at least one row.
            bool retVal = false;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand sqlComm = new SqlCommand("SELECT TOP 1 1 FROM ClientsToClients WITH (NOLOCK)", pplusConn))
                {
                    sqlComm.CommandType = System.Data.CommandType.Text;
                    object scalarValue = sqlComm.ExecuteScalar();
                    // TOP 1 1 returns 1 when any row exists and no row otherwise. ExecuteScalar
                    // yields null for an empty table, which the null check turns into false.
                    retVal = (scalarValue != null && Convert.ToInt32(scalarValue) == 1);
                }
            }
            return retVal;
        }
        /// <summary>
        /// Checks whether the client has a parent and/or child relationship
        /// </summary>
        /// <returns></returns>
        public override bool ClientRelationshipExists(Guid clientID, bool checkForParent, bool checkForChildren)
        {
            bool retVal = false;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand sqlComm = new SqlCommand("ClientRelationshipExists", pplusConn);
                // Checking for children passes the client as @ClientID, the parent side. Checking
                // for a parent passes it as @ChildClientID. Either or both may be sent; with both
                // flags false the procedure runs without parameters.
                if (checkForChildren)
                    sqlComm.Parameters.AddWithValue("@ClientID", clientID);
                if (checkForParent)
                    sqlComm.Parameters.AddWithValue("@ChildClientID", clientID);

                sqlComm.CommandType = CommandType.StoredProcedure;
                sqlComm.CommandTimeout = CommandTimeOut;

                object scalarValue = sqlComm.ExecuteScalar();
                // A null scalar, meaning no row came back, gives false. Otherwise the first column
                // is converted to bool.
                retVal = (scalarValue != null && Convert.ToBoolean(scalarValue));
            }
            return retVal;
        }
        /// <summary>
        /// Gets the list of Held Item Type Configurations
        /// </summary>
        /// <returns></returns>
        public override TormeVex.HeldItemTypeList GetHeldItemTypes()
        {
            TormeVex.HeldItemTypeList oHeldItems = new HeldItemTypeList();
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                // SELECT * is read by column name below, so only HeldItemTypeID, Name and Inactive
                // are mapped.
                SqlCommand sqlComm1 = new SqlCommand("SELECT * From HeldItemTypes", pplusConn);
                sqlComm1.CommandType = System.Data.CommandType.Text;
                sqlComm1.CommandTimeout = CommandTimeOut;

                using (SqlDataReader dr1 = sqlComm1.ExecuteReader())
                {
                    while (dr1.Read())
                    {
                        TormeVex.HeldItemType oHeldItem = new TormeVex.HeldItemType();
                        oHeldItem.HeldItemTypeID = Convert.ToInt32(dr1["HeldItemTypeID"]);
                        // HeldItemTypeID and Name are read without a NULL check. A NULL Name
                        // becomes "" because DBNull.ToString returns an empty string.
                        oHeldItem.Name = dr1["Name"].ToString();
                        if (dr1["Inactive"] != DBNull.Value)
                        {
                            // The table stores Inactive and the model stores Active, so the value
                            // is inverted. A NULL Inactive leaves Active at the HeldItemType
                            // default.
                            oHeldItem.Active = !Convert.ToBoolean(dr1["Inactive"]);
                        }
                        oHeldItems.Add(oHeldItem);
                    }
                }
            }
            return oHeldItems;
        }
        /// <summary>
        /// Saves the held item type configurations
        /// </summary>
        /// <param name="lHeldItems"></param>
        /// <returns></returns>
        public override bool SaveHeldItemTypes(TormeVex.HeldItemTypeList lHeldItems)
        {
            // Every item is saved on this one connection with no transaction. If one save throws,
            // the items before it stay saved and UpdateUsersLastServerUpdate is skipped.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                foreach (TormeVex.HeldItemType oHeldItem in lHeldItems)
                {
                    SqlCommand sqlComm1 = new SqlCommand("SaveHeldItemType", pplusConn);
                    sqlComm1.CommandType = System.Data.CommandType.StoredProcedure;
                    sqlComm1.CommandTimeout = CommandTimeOut;
                    // New items carry an id of 0 or less and are sent without @HeldItemTypeID. The
                    // id the procedure returns is written back below.
                    if (oHeldItem.HeldItemTypeID > 0)
                    {
                        sqlComm1.Parameters.AddWithValue("@HeldItemTypeID", oHeldItem.HeldItemTypeID);
                    }
                    sqlComm1.Parameters.AddWithValue("@Name", oHeldItem.Name);
                    // @Inactive is sent only for inactive items, so active items leave the
                    // parameter to the procedure's default.
                    if (!oHeldItem.Active)
                    {
                        sqlComm1.Parameters.AddWithValue("@Inactive", true);
                    }
                    // The cast expects the procedure to return the item's id as an int in its
                    // first column. Storing it means saving the list again passes the id.
                    oHeldItem.HeldItemTypeID = (int)sqlComm1.ExecuteScalar();
                }
                // Called once, after all items are saved, on the same connection.
                UpdateUsersLastServerUpdate(pplusConn, true, null);
            }

            // Returns true whenever no exception was thrown; a failure surfaces as an exception,
            // never as false.
            return true;
        }

        /// <summary>
        /// Runs on the caller's connection and appends to oLI.HeldItems without clearing it, so
        /// loading the same line item twice duplicates its held items.
        /// </summary>
        void LoadLineItemHeldItems(clsLineItem oLI, SqlConnection pplusConn)
        {
            SqlCommand sqlComm = new SqlCommand("dbo.LoadLineItemHeldItems", pplusConn);
            sqlComm.CommandType = System.Data.CommandType.StoredProcedure;
            sqlComm.CommandTimeout = CommandTimeOut;
            sqlComm.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);

            using (SqlDataReader dr = sqlComm.ExecuteReader())
            {
                while (dr.Read())
                {
                    TormeVex.LineItemHeldItem oHeldItem = new TormeVex.LineItemHeldItem();
                    oHeldItem.LineItemHeldItemID = Convert.ToInt32(dr["LineItemHeldItemID"]);
                    oHeldItem.HeldItemTypeID = Convert.ToInt32(dr["HeldItemTypeID"]);
                    oHeldItem.Name = dr["Name"].ToString();
                    // Selected is set to false explicitly when NULL. The other optional columns
                    // below keep the LineItemHeldItem defaults instead.
                    if (dr["Selected"] != DBNull.Value)
                    {
                        oHeldItem.Selected = Convert.ToBoolean(dr["Selected"]);
                    }
                    else
                    {
                        oHeldItem.Selected = false;
                    }
                    if (dr["DeliveryMethod"] != DBNull.Value)
                    {
                        // The stored integer is cast straight to the enum, so any number in the
                        // column becomes an enum value, named or not.
                        oHeldItem.DeliveryMethod = (TormeVex.HeldItemDeliveryMethods)Convert.ToInt32(dr["DeliveryMethod"]);
                    }
                    if (dr["TiedToRetention"] != DBNull.Value)
                    {
                        oHeldItem.TiedToRetention = Convert.ToBoolean(dr["TiedToRetention"]);
                    }
                    if (dr["Status"] != DBNull.Value)
                    {
                        oHeldItem.Status = (TormeVex.HeldItemStatuses)Convert.ToInt32(dr["Status"]);
                    }
                    if (dr["AppointmentID"] != DBNull.Value)
                    {
                        oHeldItem.AppointmentID = Convert.ToInt32(dr["AppointmentID"]);
                    }
                    oLI.HeldItems.Add(oHeldItem);
                }
            }
        }
        /// <summary>
        /// The reverse of LoadLineItemHeldItems: each held item of the line item is saved on the
        /// caller's connection, and its returned id is written back.
        /// </summary>
        void SaveLineItemHeldItems(clsLineItem oLI, SqlConnection pplusConn)
        {
            foreach (LineItemHeldItem oHeldItem in oLI.HeldItems)
            {
                SqlCommand sqlCommheldItem = new SqlCommand("SaveLineItemHeldItem", pplusConn);
                sqlCommheldItem.CommandType = System.Data.CommandType.StoredProcedure;
                sqlCommheldItem.CommandTimeout = CommandTimeOut;

                // A held item not yet saved (id 0 or less) goes without @LineItemHeldItemID, and
                // the procedure's returned id is then stored on it.
                if (oHeldItem.LineItemHeldItemID > 0)
                {
                    sqlCommheldItem.Parameters.AddWithValue("@LineItemHeldItemID", oHeldItem.LineItemHeldItemID);
                }
                sqlCommheldItem.Parameters.AddWithValue("@HeldItemTypeID", oHeldItem.HeldItemTypeID);
                sqlCommheldItem.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                // Only true, non-zero or positive values are sent for these five fields. False, 0
                // and unset appointment ids appear to the procedure as missing parameters.
                if (oHeldItem.Selected)
                {
                    sqlCommheldItem.Parameters.AddWithValue("@Selected", oHeldItem.Selected);
                }
                if (oHeldItem.DeliveryMethod != 0)
                {
                    sqlCommheldItem.Parameters.AddWithValue("@DeliveryMethod", ((int)oHeldItem.DeliveryMethod));
                }
                if (oHeldItem.TiedToRetention)
                {
                    sqlCommheldItem.Parameters.AddWithValue("@TiedToRetention", oHeldItem.TiedToRetention);
                }
                if (oHeldItem.Status != 0)
                {
                    sqlCommheldItem.Parameters.AddWithValue("@Status", ((int)oHeldItem.Status));
                }
                if (oHeldItem.AppointmentID > 0)
                {
                    sqlCommheldItem.Parameters.AddWithValue("@AppointmentID", oHeldItem.AppointmentID);
                }
                // The cast expects an int id in the first column of the procedure's result.
                oHeldItem.LineItemHeldItemID = (int)sqlCommheldItem.ExecuteScalar();
            }

        }

        /// <summary>
        /// Gets the client retention defaults; which are RetentionBillDateTimespan and DefaultHeldItemDeliveryMethodID
        /// </summary>
        /// <param name="gClientID"></param>
        /// <param name="iRetentionBillDateTimespan"></param>
        /// <param name="eDeliveryMethod"></param>
        public override void GetClientRetentionDefaults(Guid gClientID, out int iRetentionBillDateTimespan, out HeldItemDeliveryMethods eDeliveryMethod)
        {
            // Both out parameters are assigned before any database work, so they hold 0 when the
            // client is not found or a column is NULL.
            iRetentionBillDateTimespan = 0;
            eDeliveryMethod = 0;

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                string strSQL = "SELECT RetentionBillDateTimespan, DefaultHeldItemDeliveryMethod FROM Clients WITH (NOLOCK) " +
                                "WHERE ClientID = @ClientID";
                SqlCommand sqlComm = new SqlCommand(strSQL, pplusConn);
                // The client id is sent as a typed uniqueidentifier parameter rather than inferred
                // by AddWithValue.
                SqlParameter paramClientID = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                paramClientID.Value = gClientID;
                sqlComm.Parameters.Add(paramClientID);

                sqlComm.CommandType = System.Data.CommandType.Text;

                using (SqlDataReader drAI = sqlComm.ExecuteReader())
                {
                    if (drAI.Read())
                    {
                        if (drAI["RetentionBillDateTimespan"] != DBNull.Value)
                            iRetentionBillDateTimespan = Convert.ToInt32(drAI["RetentionBillDateTimespan"]);
                        if (drAI["DefaultHeldItemDeliveryMethod"] != DBNull.Value)
                            eDeliveryMethod = (HeldItemDeliveryMethods)Convert.ToInt32(drAI["DefaultHeldItemDeliveryMethod"]);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the Default Percentage of Retention billing for this client
        /// </summary>
        /// <param name="gClientID"></param>
        /// <returns></returns>
        public override float GetDefaultRetentionPct(Guid gClientID)
        {
            // Returned unchanged as 0 when no client row exists or the column is NULL.
            float fDefaultRetentionPct = 0.0f;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                string strSQL = "SELECT DefaultRetentionPct FROM Clients WITH (NOLOCK) " +
                    "WHERE ClientID = '" + gClientID.ToString() + "'";
                SqlCommand sqlComm = new SqlCommand(strSQL, pplusConn);

                sqlComm.CommandType = System.Data.CommandType.Text;

                using (SqlDataReader drAI = sqlComm.ExecuteReader())
                {
                    if (drAI.Read())
                    {
                        if (drAI["DefaultRetentionPct"] != DBNull.Value)
                            fDefaultRetentionPct = Convert.ToSingle(drAI["DefaultRetentionPct"]);
                    }
                }
            }
            return fDefaultRetentionPct;
        }

        /// <summary>
        /// Checks to see if the client requires retention
        /// </summary>
        /// <param name="gClientID">ClientID</param>
        /// <returns>boolean with true meaning that the client requires retention</returns>
        public override bool DoesClientRequireRetention(Guid gClientID)
        {
            // Stays false when no client row matches or RequiresRetention is NULL.
            bool retVal = false;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                string strSQL = "SELECT RequiresRetention FROM Clients WITH (NOLOCK) " +
                    "WHERE ClientID = '" + gClientID.ToString() + "'";
                SqlCommand sqlComm = new SqlCommand(strSQL, pplusConn);

                sqlComm.CommandType = System.Data.CommandType.Text;

                using (SqlDataReader drAI = sqlComm.ExecuteReader())
                {
                    if (drAI.Read())
                    {
                        if (drAI["RequiresRetention"] != DBNull.Value)
                            retVal = Convert.ToBoolean(drAI["RequiresRetention"]);
                    }
                }
            }
            return retVal;

        }

        /// <summary>
        /// Checks to see if the order type requires retention
        /// </summary>
        /// <returns>boolean with true meaning that the ordertype requires retention</returns>
        public override bool DoesOrderTypeRequireRetention(int iOrderTypeID)
        {
            // Stays false when no order type matches or its RequiresRetention column is NULL.
            bool retVal = false;

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                string strSQL = "SELECT RequiresRetention FROM OrderTypes WITH (NOLOCK) " +
                    "WHERE ID = '" + iOrderTypeID.ToString() + "'";
                SqlCommand sqlComm = new SqlCommand(strSQL, pplusConn);

                sqlComm.CommandType = System.Data.CommandType.Text;

                using (SqlDataReader dr = sqlComm.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        if (dr["RequiresRetention"] != DBNull.Value)
                            retVal = Convert.ToBoolean(dr["RequiresRetention"]);
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Works on the caller's connection. Retentions not marked deleted are saved, and those
        /// marked deleted are removed by id. Items are never taken out of oLI.Retentions here, so
        /// the caller keeps the deleted entries in the list.
        /// </summary>
        void SaveLineItemRetentions(clsLineItem oLI, SqlConnection pplusConn)
        {
            foreach (TormeVex.LineItemRetention oLIRet in oLI.Retentions)
            {
                if (oLIRet.Deleted == false)
                {
                    SqlCommand sqlCommRetention = new SqlCommand("SaveLineItemRetention", pplusConn);
                    sqlCommRetention.CommandType = System.Data.CommandType.StoredProcedure;
                    sqlCommRetention.CommandTimeout = CommandTimeOut;
                    // A new retention (id 0 or less) is sent without @RetentionID, and the
                    // returned id is stored on it below.
                    if (oLIRet.LineItemRetentionID > 0)
                    {
                        sqlCommRetention.Parameters.AddWithValue("@RetentionID", oLIRet.LineItemRetentionID);
                    }
                    sqlCommRetention.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                    // The percentage is always sent. The option quote, quantity, invoice and value
                    // are sent only when set (non-empty Guid or value above 0).
                    sqlCommRetention.Parameters.AddWithValue("@RetentionPercentage", oLIRet.Percentage);
                    if (oLIRet.OptionQuoteID != Guid.Empty)
                    {
                        sqlCommRetention.Parameters.AddWithValue("@OptionQuoteID", oLIRet.OptionQuoteID);
                    }
                    if (oLIRet.Quantity > 0)
                    {
                        sqlCommRetention.Parameters.AddWithValue("@LineItemQuantity", oLIRet.Quantity);
                    }
                    if (oLIRet.InvoiceID != Guid.Empty)
                    {
                        sqlCommRetention.Parameters.AddWithValue("@InvoiceID", oLIRet.InvoiceID);
                    }
                    if (oLIRet.RetentionValue > 0)
                    {
                        sqlCommRetention.Parameters.AddWithValue("@RetentionValue", oLIRet.RetentionValue);
                    }
                    // The cast expects the procedure to return the retention id as an int.
                    oLIRet.LineItemRetentionID = (int)sqlCommRetention.ExecuteScalar();
                }
                else // if deleted then delete from the database
                {
                    // The id is written into the DELETE text. A retention deleted before it was
                    // ever saved still carries id 0, so the command matches RetentionID 0.
                    SqlCommand sqlCommRetention = new SqlCommand("DELETE FROM LineItemRetentions WHERE RetentionID = '" +
                        oLIRet.LineItemRetentionID.ToString() + "'", pplusConn);
                    sqlCommRetention.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Appends to oLI.Retentions without clearing it, using the caller's connection.
        /// </summary>
        void LoadLineItemRetentions(clsLineItem oLI, SqlConnection pplusConn)
        {
            SqlCommand sqlComm = new SqlCommand("dbo.LoadLineItemRetentions", pplusConn);
            sqlComm.CommandType = System.Data.CommandType.StoredProcedure;
            sqlComm.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
            sqlComm.CommandTimeout = CommandTimeOut;

            using (SqlDataReader dr = sqlComm.ExecuteReader())
            {
                while (dr.Read())
                {
                    LineItemRetention oLIRet = new LineItemRetention();
                    // RetentionID and RetentionPercentage are read without NULL checks. The
                    // optional columns below keep the LineItemRetention defaults when NULL.
                    oLIRet.LineItemRetentionID = Convert.ToInt32(dr["RetentionID"]);
                    oLIRet.Percentage = Convert.ToSingle(dr["RetentionPercentage"]);
                    if (dr["OptionQuoteID"] != DBNull.Value)
                    {
                        // Guid columns are turned into strings and parsed back into Guid values.
                        oLIRet.OptionQuoteID = new Guid(dr["OptionQuoteID"].ToString());
                    }
                    if (dr["LineItemQuantity"] != DBNull.Value)
                    {
                        oLIRet.Quantity = Convert.ToSingle(dr["LineItemQuantity"]);
                    }
                    if (dr["InvoiceID"] != DBNull.Value)
                    {
                        oLIRet.InvoiceID = new Guid(dr["InvoiceID"].ToString());
                    }
                    if (dr["RetentionValue"] != DBNull.Value)
                    {
                        oLIRet.RetentionValue = Convert.ToDouble(dr["RetentionValue"]);
                    }

                    oLI.Retentions.Add(oLIRet);
                }
            }
        }

        /// <summary>
        /// Re-sets the password for a given username
        /// </summary>
        public void ResetPassword(string sUser, string sNewPwd)
        {
            // Stays null unless the user is found with a non-NULL salt. In that case the second
            // step is skipped and the call returns without changing anything or reporting it.
            WeltaRia.WebCommon.Encryption.Data EncryptedPwd = null;

            // get salt and hash password
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                using (SqlCommand sqlComm = new SqlCommand("Select Salt from users where UserName = @User", pplusConn))
                {
                    sqlComm.CommandType = System.Data.CommandType.Text;
                    sqlComm.CommandTimeout = CommandTimeOut;
                    sqlComm.Parameters.AddWithValue("@User", sUser);
                    using (SqlDataReader dr = sqlComm.ExecuteReader())
                    {
                        if (dr.Read())
                        {
                            if (dr["Salt"] != DBNull.Value)
                            {
                                // The stored salt bytes are wrapped in a Data object so they can
                                // be passed to Hash.Calculate together with the encoded password.
                                WeltaRia.WebCommon.Encryption.Data Salt = new WeltaRia.WebCommon.Encryption.Data();
                                Salt.Bytes = (byte[])dr["Salt"];
                                // The password is encoded to bytes before hashing. The hash
                                // depends on those exact bytes, so this encoding step must match
                                // the one used wherever the stored hash is compared.
                                WeltaRia.WebCommon.Encryption.Data dataToEncrypt = WeltaRia.WebCommon.Encryption.Data.EncodeAsCodePage1252OrUTF8BasedOnData(sNewPwd);
                                // A salted SHA256 hash of the new password. Only these hash bytes
                                // are sent to the database, never the plain text.
                                EncryptedPwd = new WeltaRia.WebCommon.Encryption.Hash(WeltaRia.WebCommon.Encryption.Hash.Provider.SHA256).Calculate(dataToEncrypt, Salt);
                            }
                        }
                        dr.Close();
                    }
                }
            }
            // update password in database
            if (EncryptedPwd != null)
            {
                // A second connection is used for the write. The first one was already disposed
                // when its using block ended.
                using (SqlConnection pplusConn = GetSqlConnection())
                {
                    using (SqlCommand sqlComm = new SqlCommand("ResetPassword", pplusConn))
                    {
                        sqlComm.CommandType = System.Data.CommandType.StoredProcedure;
                        sqlComm.CommandTimeout = CommandTimeOut;
                        sqlComm.Parameters.AddWithValue("@User", sUser);
                        sqlComm.Parameters.AddWithValue("@NewPwd", EncryptedPwd.Bytes);
                        sqlComm.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Adds a quote or quotes to the restore queue
        /// </summary>
        /// <param name="quoteID">Quote to restore</param>
        /// <param name="userID">UserID</param>
        /// <param name="machineID">MachineID</param>
        /// <returns></returns>
        public bool AddToRestoreQuoteQueue(Guid quoteID, Guid userID, Guid machineID)
        {
            bool retVal = false;
            // Unlike most methods here, this one builds its connection from sDataBaseLocation and
            // opens it itself.
            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                try
                {
                    pplusConn.Open();
                    using (SqlCommand sqlComm = new SqlCommand("AddToRestoreQueue", pplusConn))
                    {
                        sqlComm.CommandType = System.Data.CommandType.StoredProcedure;

                        // Each queue entry gets a fresh random id, so queueing the same quote
                        // twice creates two rows.
                        sqlComm.Parameters.AddWithValue("@ID", Guid.NewGuid());
                        sqlComm.Parameters.AddWithValue("@QuoteID", quoteID);
                        sqlComm.Parameters.AddWithValue("@UserID", userID);
                        sqlComm.Parameters.AddWithValue("@MachineID", machineID);

                        sqlComm.ExecuteNonQuery();
                    }
                    retVal = true;
                }
                catch (Exception e)
                {
                    // Any failure, including opening the connection, is rethrown with this message
                    // and the original as InnerException. The method therefore returns true or
                    // throws, never false.
                    throw new Exception("Error adding to Restore Queue", e);
                }
            }
            return retVal;
        }

        /// <summary>
        /// Retrieves the client list matching the given contact information (name, address or phone).
        /// </summary>
        /// <param name="ContactInfo">Contact info is stored in a ClientStruct and the ClientStruct is passed into this database call for the look up</param>
        /// <returns>A Client List of key data about clients is returned</returns>
        public override ClientDataList GetClientListForContactInfo(ClientsStruct ContactInfo)
        {
            ClientDataList retVal = new ClientDataList();
            // Opens its own connection from sDataBaseLocation.
            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();
                SqlCommand sqlComm = new SqlCommand("LoadClientsForNameOrAddressOrPhone", pplusConn);
                sqlComm.CommandType = System.Data.CommandType.StoredProcedure;
                sqlComm.CommandTimeout = CommandTimeOut;
                // The six contact fields are passed to LoadClientsForNameOrAddressOrPhone, which
                // decides how they are matched.
                sqlComm.Parameters.AddWithValue("@BillName", ContactInfo.GenName);
                sqlComm.Parameters.AddWithValue("@BillPhone", ContactInfo.GenPhone);
                sqlComm.Parameters.AddWithValue("@BillAddress", ContactInfo.GenAddress);
                sqlComm.Parameters.AddWithValue("@BillCity", ContactInfo.GenCity);
                sqlComm.Parameters.AddWithValue("@BillState", ContactInfo.GenState);
                sqlComm.Parameters.AddWithValue("@BillZip", ContactInfo.GenZip);
                using (SqlDataReader dr = sqlComm.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        ClientData oClient = new ClientData();
                        // ClientID is parsed from its string form. Every text column goes through
                        // ToString, so a NULL value becomes "".
                        oClient.ClientID = new Guid(dr["ClientID"].ToString());
                        oClient.ClientName = dr["ClientName"].ToString();
                        oClient.BillName = dr["BillName"].ToString();
                        oClient.BillAddress1 = dr["BillAddress1"].ToString();
                        oClient.BillCity = dr["BillCity"].ToString();
                        oClient.BillState = dr["BillState"].ToString();
                        oClient.BillZip = dr["BillZip"].ToString();
                        oClient.BillPhone = dr["BillPhone"].ToString();
                        oClient.Email = dr["Email"].ToString();
                        retVal.Add(oClient);
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Inserts a record into the UsersToClients table.
        /// That table ties what users have restricted access to which clients.
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="ClientID"></param>
        public void InsertUsersToClientsRecord(Guid UserID, Guid ClientID)
        {
            // Adds one link row allowing UserID access to ClientID, on its own opened connection;
            // the same join table restricts results in GetClientSearchResults.
            using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
            {
                pplusConn.Open();
                SqlCommand sqlComm = new SqlCommand("InsertUsersToClientsRecord", pplusConn);
                sqlComm.CommandType = System.Data.CommandType.StoredProcedure;
                sqlComm.CommandTimeout = CommandTimeOut;
                sqlComm.Parameters.AddWithValue("@UserID", UserID);
                sqlComm.Parameters.AddWithValue("@ClientID", ClientID);

                sqlComm.ExecuteNonQuery();
            }
        }
    }
}
