/*
 * Reads and writes SQL Server rows through ADO.NET for one part of a data-access class: sales
 * reps, shipping methods, client fax and email numbers, users, licenses, brand versions and
 * nomenclature test answers. Most public methods open their own connection from sDataBaseLocation
 * or GetSqlConnection, run a parameterized text query or stored procedure, and map the rows into
 * model objects or hand back a DataSet. Several methods serialize on the shared m_oLockObject, and
 * GetUsersFromIDs and GetAllUsers both funnel into GetUsers. The brand and nomenclature lookups
 * have private overloads that take an already open connection, so a caller can run several queries
 * on one connection. SaveShippingMethod writes through a command builder, then calls
 * UpdateUsersLastServerUpdate and, when the sync setting is on, SendShippingMethodUpdate.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Brands;
using System.Web.Caching;
using System.Text;
using System.Linq;
using ZALDETIA.StockUnitDataAccess;
using System.Security.Cryptography;
using TormeVex.NameValue;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region GetSalesPerson
        /// <summary>
        /// Returns a new SalesRep with only default values unless the query finds exactly one row,
        /// so a missing ID gives back an empty object rather than null or an exception.
        /// </summary>
        public override SalesRep GetSalesPerson(Guid ID)
        {
            SalesRep sp = new SalesRep();
            DataSet objDataSet;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                // The LEFT JOIN keeps a rep who has no matching Users row; in that case
                // WindowStoreDefaultID comes back as DBNull and ExtraData stays unset. NOLOCK lets
                // the read see rows that other transactions have not yet committed.
                using (SqlCommand SqlCmd = new SqlCommand("SELECT SalesRep.*, Users.WindowStoreDefaultID FROM SalesRep WITH (NOLOCK) LEFT JOIN Users WITH (NOLOCK) ON SalesRep.UserID = Users.UserID WHERE SalesRep.SalesRepID = @SalesRepID", conn))
                {
                    SqlParameter myParm = new SqlParameter("@SalesRepID", SqlDbType.UniqueIdentifier);
                    myParm.Value = ID;
                    SqlCmd.Parameters.Add(myParm);

                    SqlCmd.CommandType = CommandType.Text;
                    SqlCmd.CommandTimeout = CommandTimeOut;

                    SqlDataAdapter da = new SqlDataAdapter(SqlCmd);
                    objDataSet = new DataSet();

                    // Because this is the only table filled, the "SalesRep" table is Tables[0]
                    // below.
                    da.Fill(objDataSet, "SalesRep");

                    // Zero rows, and also more than one row, skip all mapping, and the default
                    // SalesRep built above is returned.
                    if (objDataSet.Tables[0].Rows.Count == 1)
                    {
                        DataRow dr = objDataSet.Tables[0].Rows[0];

                        // SalesRepID is cast without a DBNull check because it is the column the
                        // WHERE clause matched on.
                        sp.SalesRepID = (Guid)dr["SalesRepID"];

                        if (dr["SalesRepCode"] != DBNull.Value)
                        {
                            sp.SalesRepCode = (string)dr["SalesRepCode"];
                        }

                        if (dr["RepName"] != DBNull.Value)
                        {
                            sp.RepName = (string)dr["RepName"];
                        }

                        if (dr["Notes"] != DBNull.Value)
                        {
                            sp.Notes = (string)dr["Notes"];
                        }

                        if (dr["UserID"] != DBNull.Value)
                        {
                            sp.UserID = (Guid)dr["UserID"];
                        }

                        if (dr["WindowStoreDefaultID"] != DBNull.Value)
                        {
                            // The default store ID is wrapped in a small XML fragment, for example
                            // a value of 5 gives
                            // "<ExtraData><UserWindowStoreDefaultID>5</UserWindowStoreDefaultID></ExtraData>".
                            // Any ExtraData already on sp is replaced.
                            sp.ExtraData = "<ExtraData><UserWindowStoreDefaultID>" + dr["WindowStoreDefaultID"].ToString() + "</UserWindowStoreDefaultID></ExtraData>";
                        }

                        if (dr["Active"] != DBNull.Value)
                        {
                            // Convert.ToString turns whatever type the Active column holds into
                            // its string form, so callers compare text rather than a typed value.
                            sp.Active = Convert.ToString(dr["Active"]);
                        }

                        if (dr["IntegrationID"] != DBNull.Value)
                        {
                            sp.IntegrationID = Convert.ToString(dr["IntegrationID"]);
                        }
                        if (dr["SalesTerritoryID"] != DBNull.Value)
                        {
                            // Convert.ToInt32 throws if the stored value cannot be read as a
                            // 32-bit integer.
                            sp.SalesTerritoryID = Convert.ToInt32(dr["SalesTerritoryID"]);
                        }
                    }

                    conn.Close();
                }
            }

            return sp;
        }
        #endregion

        #region SaveShippingMethod
        /// <summary>
        /// Works as an upsert keyed on ShippingMethodID. It selects any existing row, edits it or
        /// builds a new one, and lets the command builder turn the change into an UPDATE or INSERT.
        /// Name, Notes, AccountingNote and FreightCode must not be null, because each of them is
        /// trimmed.
        /// </summary>
        public override void SaveShippingMethod(CommonLibrary.Scheduling.ShippingMethod sm)
        {
            bool editMode = false;
            DataSet objDataSet;
            DataRow dr;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();
                using (SqlCommand sqlCmd = new SqlCommand("SELECT ShippingMethods.* FROM ShippingMethods where ShippingMethodID = @ShippingMethodID", conn))
                {
                    // The ID is sent in its string form, and SQL Server converts it to compare it
                    // with the column.
                    sqlCmd.Parameters.AddWithValue("@ShippingMethodID", sm.ShippingMethodID.ToString());
                    sqlCmd.CommandType = CommandType.Text;
                    sqlCmd.CommandTimeout = CommandTimeOut;

                    SqlDataAdapter da = new SqlDataAdapter(sqlCmd);
                    // The builder attaches to da, so the da.Update call further down can generate
                    // INSERT and UPDATE statements from this SELECT. It needs the SELECT to return
                    // the table's key column.
                    SqlCommandBuilder cb = new SqlCommandBuilder(da);
                    // AddWithKey loads the primary key into the filled DataTable along with the
                    // column schema.
                    da.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                    objDataSet = new DataSet();

                    da.Fill(objDataSet, "ShippingMethods");

                    // If more than one row matches, only the first one is edited.
                    if (objDataSet.Tables[0].Rows.Count > 0)
                    {
                        dr = objDataSet.Tables[0].Rows[0];
                        editMode = true;
                    }
                    else
                    {
                        // NewRow only creates a detached row that uses the table's schema; it is
                        // not part of the table until the Rows.Add call further down.
                        dr = objDataSet.Tables[0].NewRow();
                        editMode = false;
                    }

                    dr["ShippingMethodID"] = sm.ShippingMethodID;
                    dr["Name"] = sm.Name.Trim();

                    // Blank or whitespace-only text is stored as NULL, while non-blank text is
                    // stored as given and is not trimmed. For example, "  " becomes DBNull and "
                    // abc " is saved as " abc ". The two fields below follow the same rule.
                    if (sm.Notes.Trim().Length > 0)
                    {
                        dr["Notes"] = sm.Notes;
                    }
                    else
                    {
                        dr["Notes"] = DBNull.Value;
                    }

                    if (sm.AccountingNote.Trim().Length > 0)
                    {
                        // The accounting note is kept in the generic ExtraData1 column, and the
                        // freight code below is kept in ExtraData2.
                        dr["ExtraData1"] = sm.AccountingNote;
                    }
                    else
                    {
                        dr["ExtraData1"] = DBNull.Value;
                    }

                    if (sm.FreightCode.Trim().Length > 0)
                    {
                        dr["ExtraData2"] = sm.FreightCode;
                    }
                    else
                    {
                        dr["ExtraData2"] = DBNull.Value;
                    }

                    // These flag and type values are stored as integers, so a true bool, for
                    // example, is written as 1.
                    dr["VisibleToConsumer"] = Convert.ToInt32(sm.VisibleToConsumer);
                    dr["TrackingNumberType"] = Convert.ToInt32(sm.TrackingNumberType);
                    dr["TruckingMethodType"] = Convert.ToInt32(sm.TruckingMethodType);
                    dr["AlwaysVisible"] = Convert.ToInt32(sm.AlwaysVisible);
                    dr["UseCalender"] = Convert.ToInt32(sm.UseCalender);
                    dr["NeedTrailer"] = Convert.ToInt32(sm.NeedTrailer);
                    dr["DefaultFOB"] = Convert.ToInt32(sm.DefaultFOB);

                    // A new row must be added to the table, or Update sees no change and inserts
                    // nothing. An edited row is already in the table and is marked modified.
                    if (!editMode)
                    {
                        objDataSet.Tables[0].Rows.Add(dr);
                    }

                    // Sends the single pending INSERT or UPDATE, using the commands the builder
                    // generated.
                    da.Update(objDataSet, "ShippingMethods");

                    // Runs on the same still-open connection, after the save has completed.
                    UpdateUsersLastServerUpdate(conn);

                    conn.Close();
                }
            }

            // The ERP push runs after the connection has been disposed and only when the sync
            // setting is on. A failure in the save above throws before this point, so nothing is
            // sent.
            if (AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                SendShippingMethodUpdate(sm);
            }
        }
        #endregion

        #region GetClientFaxNumber
        /// <summary>
        /// Serialized on m_oLockObject. Returns "" when no client row matches or when BillFax is
        /// NULL, and reads only the first row.
        /// </summary>
        public override string GetClientFaxNumber(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                SqlConnection conn = null;
                SqlCommand comm = null;
                SqlDataReader objDataReader = null;
                string sFaxNumber = "";

                try
                {
                    conn = new SqlConnection(sDataBaseLocation);
                    conn.Open();

                    comm = new SqlCommand("select BillFax from clients where clientid = @ClientID", conn);
                    comm.Parameters.AddWithValue("@ClientID", ClientID.ToString());
                    objDataReader = comm.ExecuteReader();

                    if (objDataReader.Read())
                    {
                        if (!objDataReader.IsDBNull(0))
                        {
                            sFaxNumber = objDataReader.GetString(0);
                        }
                    }

                    objDataReader.Close();
                }
                catch (Exception)
                {
                    throw;
                }
                finally
                {
                    // Closing the connection here covers both the normal path and the path where
                    // an exception skipped the reader's Close call.
                    if (conn != null) conn.Close();
                }

                return sFaxNumber;
            }
        }
        #endregion

        #region GetClientEmail
        /// <summary>
        /// Works the same way as GetClientFaxNumber but reads the email column. It returns "" for a
        /// missing client or a NULL email.
        /// </summary>
        public override string GetClientEmail(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                SqlConnection conn = null;
                SqlCommand comm = null;
                SqlDataReader objDataReader = null;
                string sClientEmail = "";

                try
                {
                    conn = new SqlConnection(sDataBaseLocation);
                    conn.Open();

                    comm = new SqlCommand("select email from clients where clientid = @ClientID", conn);
                    comm.Parameters.AddWithValue("@ClientID", ClientID.ToString());
                    objDataReader = comm.ExecuteReader();

                    // The short-circuit means IsDBNull is checked only after a row has actually
                    // been read.
                    if (objDataReader.Read() && !objDataReader.IsDBNull(0))
                            sClientEmail = objDataReader.GetString(0);

                    objDataReader.Close();
                }
                catch (Exception)
                {
                    throw;
                }
                finally
                {

                    if (conn != null) conn.Close();

                }

                return sClientEmail;
            }
        }
        #endregion

        #region GetZALRINEXProductType
        /// <summary>
        /// Returns the ZALRINEXProductType name based on the provided connection string and product type
        /// </summary>
        /// <param name="paradigmPlusUserConnectionString">paradigmPlusUserConnectionString</param>
        /// <param name="zalriNexProductType">zalriNexProductType</param>
        /// <returns>ZALRINEXProductType name</returns>
        public override string GetZALRINEXProductTypes(string paradigmPlusUserConnectionString, int zalriNexProductType)
        {
            // Queries the database named by the caller's connection string, not sDataBaseLocation.
            // Returns an empty string when the string is null or empty, when no row matches, or
            // when every matching row has a NULL Name.
            string type = string.Empty;
            //Make sure we have a connection string
            if (string.IsNullOrEmpty(paradigmPlusUserConnectionString))
            {
                return type;
            }               

            using (var conn = new SqlConnection())
            {
                conn.ConnectionString = paradigmPlusUserConnectionString;
                conn.Open();

                StringBuilder myCommand = new StringBuilder();
                myCommand.Append(@"Select * from ZALRINEXProductTypes where ZALRINEXProductTypeID = @zalriNexProductType");

                using (var myCmd = new SqlCommand(myCommand.ToString(), conn))
                {
                    myCmd.Parameters.AddWithValue("@zalriNexProductType", zalriNexProductType);
                    using (var myReader = myCmd.ExecuteReader())
                    {
                        // Skips rows whose Name is NULL and stops at the first non-null Name, so
                        // if several rows match, the first usable one wins.
                        while (myReader.Read())
                        {
                            if (myReader["Name"] != DBNull.Value)
                            {
                                type = myReader["Name"].ToString();
                                break;
                            }
                        }
                    }
                }
            }

            return type;
        }
        #endregion

        #region GetClientFaxNumbers
        /// <summary>
        /// Builds a fax list from up to three sources, in this order: the client's contacts, the
        /// ship address's contacts, and the ship address's own Fax column. Entries with an empty or
        /// missing number are left out. The two ship-address sources are used only when a ship
        /// address ID is given.
        /// </summary>
        public override FaxNumberForFaxFormList GetClientFaxNumbers(Guid gClientID, Guid gClientShipAddressID, CommonLibrary.EmailAddressOptions DefaultFaxNumberOption)
        {
            FaxNumberForFaxFormList ffffl = new FaxNumberForFaxFormList();
            FaxNumberForFaxForm ffff;
            bool bDefaultFaxFound = false;

            // Contacts are fetched through GetClientContacts rather than a query in this method.
            var  listClientContacts = GetClientContacts(gClientID, true);

            foreach(ParadigmPlus.WebCommon.ClientContact cc in listClientContacts)
            {
                if(!string.IsNullOrEmpty(cc.Fax))
                {
                    ffff = new FaxNumberForFaxForm();
                    ffff.FaxNumber = cc.Fax;
                    ffff.Name = cc.Name;
                    ffff.Role = cc.Role;
                    ffff.Type = FaxNumberForFaxFormType.Client;
                    // A client contact becomes the default fax when it is flagged to receive order
                    // acknowledgements. bDefaultFaxFound records that at least one such contact
                    // exists, and the ship-address entry below checks it.
                    ffff.DefaultFax = cc.SendOrderAckToThisFax;

                    if(ffff.DefaultFax)
                    {
                        bDefaultFaxFound = true;
                    }

                    ffffl.Add(ffff);
                }
            }


            // Guid.Empty means no ship address was chosen, so both ship-address sources are
            // skipped and only client contacts are returned.
            if((gClientShipAddressID != Guid.Empty))
            {
                var lstShipAddr = GetClientContacts(gClientShipAddressID, false);

                foreach (ParadigmPlus.WebCommon.ClientContact cc in lstShipAddr)
                {
                    if (!string.IsNullOrEmpty(cc.Fax))
                    {
                        ffff = new FaxNumberForFaxForm();
                        ffff.FaxNumber = cc.Fax;
                        ffff.Name = cc.Name;
                        ffff.Role = cc.Role;
                        ffff.Type = FaxNumberForFaxFormType.ShippingAddressContact;

                        if (ffff.DefaultFax)
                        {
                            bDefaultFaxFound = true;
                        }

                        ffffl.Add(ffff);
                    }
                }


                using (var conn = new SqlConnection(sDataBaseLocation))
                {
                    string sQuoteQuery = "SELECT ClientsShipAddresses.Fax FROM ClientsShipAddresses ";
                    sQuoteQuery += "WHERE ClientsShipAddresses.ID = @ShipID";

                    conn.Open();
                    using(var comm = new SqlCommand(sQuoteQuery, conn))
                    {
                        comm.CommandType = CommandType.Text;
                        comm.Parameters.AddWithValue("@ShipID", gClientShipAddressID);

                        using (var objDataReader = comm.ExecuteReader())
                        {
                            while (objDataReader.Read())
                            {
                                // The DBNull check must come first, because casting DBNull to
                                // string would throw.
                                if (objDataReader["Fax"] != DBNull.Value && !string.IsNullOrEmpty((string)objDataReader["Fax"]))
                                {
                                    ffff = new FaxNumberForFaxForm();
                                    ffff.FaxNumber = (string)objDataReader["Fax"];
                                    ffff.Type = FaxNumberForFaxFormType.ShippingAddress;

                                    // The address's own fax becomes the default only as a
                                    // fallback. For example, if the option is ShippingAddress and
                                    // a client contact already has SendOrderAckToThisFax set, this
                                    // evaluates to false; if no contact is flagged, it evaluates
                                    // to true.
                                    ffff.DefaultFax = (!bDefaultFaxFound && DefaultFaxNumberOption == CommonLibrary.EmailAddressOptions.ShippingAddress);

                                    ffffl.Add(ffff);
                                }
                            }

                            objDataReader.Close();
                            conn.Close();
                        }
                    }
                }
            }

            return ffffl;
        }
        #endregion

        #region GetUserNamesAndIDs

        /// <summary>
        /// Returns a DataSet named "Paradigm" with one "Users" table holding UserName and UserID.
        /// If the connection is closed, Fill opens it and closes it again.
        /// </summary>
        public override DataSet GetUserNamesAndIDs()
        {
            var dst = new DataSet("Paradigm");
            using (var conn = GetSqlConnection())
            using (var cmd = new SqlCommand("Select UserName, UserID From Users With (NOLOCK)", conn))
            using (SqlDataAdapter da = new SqlDataAdapter(cmd))
            {
                da.Fill(dst, "Users");
            }
            return dst;
        }
        #endregion

        #region GetUsers
        //gets all users if AllUsers = true or the user ids in the UserIDs csv list if AllUsers = false
        public override ZALDETIA.User.clsUserList GetUsers(bool AllUsers, string UserIDs)
        {
            // A null list becomes "", so the stored procedure always receives a string. Lists
            // longer than 8000 characters are rejected before any connection is opened. With
            // GetUsersFromIDs, each GUID plus its comma takes 37 characters, so 216 IDs (7992
            // characters) fit and 217 IDs (8029 characters) throw.
            if (String.IsNullOrEmpty(UserIDs)) UserIDs = "";
            else if (UserIDs.Length > 8000) throw new ArgumentException("Cannot retrieve user list of more than 8000 characters", "UserIDs");

            ZALDETIA.User.clsUserList UserList = new ZALDETIA.User.clsUserList();

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                var cmd = new SqlCommand("dbo.LoadUsers", conn)
                {
                    CommandType = CommandType.StoredProcedure
                };

                SqlParameter myParm = new SqlParameter("@AllUsers", AllUsers);
                cmd.Parameters.Add(myParm);

                myParm = new SqlParameter("@UserIDs", UserIDs);
                cmd.Parameters.Add(myParm);

                using (SqlDataReader objDataReader = cmd.ExecuteReader())
                {
                    // UserID, UserName, QuoteHeaderConfig and LastUpdated are cast without DBNull
                    // checks, so a NULL in any of them throws InvalidCastException. The other
                    // columns are optional.
                    while (objDataReader.Read())
                    {
                        ZALDETIA.User.clsUser NewUser = new ZALDETIA.User.clsUser();
                        NewUser.UserID = (Guid)objDataReader["UserID"];
                        NewUser.UserName = (string)objDataReader["UserName"];

                        if (objDataReader["Manufacturer"] == System.DBNull.Value)
                        {
                            NewUser.Manufacturer = false;
                        }
                        else
                        {
                            NewUser.Manufacturer = Convert.ToBoolean(objDataReader["Manufacturer"]);
                        }

                        NewUser.QuoteHeaderConfigXML = (string)objDataReader["QuoteHeaderConfig"];

                        // ProjectsXML is left unset when the column is NULL, empty or whitespace
                        // only.
                        if (objDataReader["userProjects"] != System.DBNull.Value)
                        {
                            if (objDataReader["userProjects"].ToString().Trim() != "")
                            {
                                NewUser.ProjectsXML = (string)objDataReader["userProjects"];
                            }
                        }

                        NewUser.LastUpdate = (DateTime)objDataReader["LastUpdated"];

                        if (objDataReader["MinMarkupPct"] != DBNull.Value)
                        {
                            NewUser.MinMarkupPct = Convert.ToSingle(objDataReader["MinMarkupPct"]);
                        }

                        if (objDataReader["MaxMarkupPct"] != DBNull.Value)
                        {
                            NewUser.MaxMarkupPct = Convert.ToSingle(objDataReader["MaxMarkupPct"]);
                        }

                        if (objDataReader["MinMarkupAmt"] != DBNull.Value)
                        {
                            NewUser.MinMarkupAmt = Convert.ToSingle(objDataReader["MinMarkupAmt"]);
                        }

                        if (objDataReader["MaxMarkupAmt"] != DBNull.Value)
                        {
                            NewUser.MaxMarkupAmt = Convert.ToSingle(objDataReader["MaxMarkupAmt"]);
                        }

                        if (objDataReader["PasswordExpirationDate"] != DBNull.Value)
                        {
                            // The date is rebuilt by parsing its string form. When the column is
                            // NULL the value is set to DateTime.MaxValue rather than left at the
                            // default.
                            NewUser.PasswordExpirationDate = DateTime.Parse(objDataReader["PasswordExpirationDate"].ToString());
                        }
                        else
                        {
                            NewUser.PasswordExpirationDate = DateTime.MaxValue;
                        }

                        if (objDataReader["FullName"] != DBNull.Value)
                        {
                            NewUser.UserFullName = objDataReader["FullName"].ToString();
                        }

                        if (objDataReader["Engineer"] != DBNull.Value)
                        {
                            // Engineer uses a direct bool cast, which requires a bit column.
                            // Manufacturer and TwoStep go through Convert.ToBoolean, which also
                            // accepts numeric values.
                            NewUser.Engineer = (bool)objDataReader["Engineer"];
                        }

                        if (objDataReader["UserContext"] != DBNull.Value)
                        {
                            // The stored integer is cast to UserContexts without a range check, so
                            // a number with no matching member is kept as it is.
                            NewUser.UserContext = (UserContexts)Convert.ToInt32(objDataReader["UserContext"]);
                        }

                        if (objDataReader["userFirstName"] != DBNull.Value)
                        {
                            NewUser.UserFirstName = objDataReader["userFirstName"].ToString();
                        }

                        if (objDataReader["userLastName"] != DBNull.Value)
                        {
                            NewUser.UserLastName = objDataReader["userLastName"].ToString();
                        }

                        if (objDataReader["TwoStep"] != DBNull.Value)
                        {
                            NewUser.TwoStep = Convert.ToBoolean(objDataReader["TwoStep"]);
                        }

                        if (objDataReader["Email"] != DBNull.Value)
                        {
                            NewUser.Email = objDataReader["Email"].ToString();
                        }

                        UserList.Add(NewUser);
                    }
                }
            }

            return UserList;
        }

        /// <summary>
        /// Maps each license row to a name/value pair whose value is the LicenseID as text, for
        /// example 7 becomes "7".
        /// </summary>
        public clsNameValueList GetUserLicenseIDs(Guid userID)
        {
            var list = new clsNameValueList();

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("GetAllLicenseIDsForUser", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@userID", userID));
                    using (SqlDataReader objDataReader = cmd.ExecuteReader())
                    {
                        while (objDataReader.Read())
                        {
                            clsNameValue NameValue = new clsNameValue();
                            NameValue.Name = (string)objDataReader["Name"];
                            NameValue.Value = ((int)objDataReader["LicenseID"]).ToString();
                            list.Add(NameValue);
                        }
                        objDataReader.Close();
                        conn.Close();
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Fills the list only when the user has at least one configurator license, is not a
        /// manufacturer, and holds no license ID of 0. In every other case the new, empty list is
        /// returned unchanged.
        /// </summary>
        private NameGUIDList GetLicensedClientsForUser(Guid userID, bool manufacturer, string appName)
        {
            NameGUIDList clientList = new NameGUIDList();
            List<int> licenseIDs = GetLicenseIDsForUser(userID, LicensedModules.Configurator.ToString());

            //if the user is not a manufacturer and all of the users client's are not licensed, then we need to make sure those clients aren't showing.  if they are all licensed, we can just skip the license checks
            if(licenseIDs.Count > 0 && !manufacturer && !licenseIDs.Contains(0))
            {
                clientList = GetAllClientsForUser(userID, manufacturer); //then get a list of those clients

                //loop thru the list and check the configurator license of each client, then remove the clients whose license the user doesn't have
                foreach(NameGUID client in new NameGUIDList(clientList))
                {
                    // Each client is looked up one at a time. For example, a user holding licenses
                    // {3, 5} loses a client whose configurator license is 4.
                    int licenseID = GetLicenseIDForClient(client.ID, LicensedModules.Configurator.ToString());

                    if (!licenseIDs.Contains(licenseID)) clientList.Remove(client);
                }
            }

            return clientList;
        }

        /// <summary>
        /// Each row gives one ApplicationID and Name pair; either column being NULL throws on the
        /// cast.
        /// </summary>
        public override NameGUIDList GetLicensedApplications() 
        {
            NameGUIDList lst = new NameGUIDList();
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("GetLicensedApplications", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader objDataReader = cmd.ExecuteReader())
                    {
                        while (objDataReader.Read())
                        {
                            NameGUID NameGUID = new NameGUID();
                            NameGUID.ID = (Guid)objDataReader["ApplicationID"];
                            NameGUID.Name = (string)objDataReader["Name"];
                            lst.Add(NameGUID);
                        }
                        objDataReader.Close();
                        conn.Close();
                    }
                }
            }
            return lst;
        }

        /// <summary>
        /// Pairs each application ID (GuidKey) with a license ID (IntKey), as returned by the
        /// GetLicenses procedure.
        /// </summary>
        public GuidIntList GetLicenses() 
        {
            GuidIntList lst = new GuidIntList();
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("GetLicenses", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    using (SqlDataReader objDataReader = cmd.ExecuteReader())
                    {
                        while (objDataReader.Read())
                        {
                            GuidInt guidInt = new GuidInt();
                            guidInt.GuidKey = (Guid)objDataReader["ApplicationID"];
                            guidInt.IntKey = (int)objDataReader["LicenseID"];
                            lst.Add(guidInt);
                        }
                        objDataReader.Close();
                        conn.Close();
                    }
                }
            }
            return lst;
        }

        /// <summary>
        /// Like GetLicenses, but for one user, and keyed by ClientID instead of ApplicationID.
        /// </summary>
        public GuidIntList GetClientsToLicenses(Guid userID)
        {
            GuidIntList lst = new GuidIntList();
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand cmd = new SqlCommand("GetClientsToLicenses", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(new SqlParameter("@userID", userID));
                    using (SqlDataReader objDataReader = cmd.ExecuteReader())
                    {
                        while (objDataReader.Read())
                        {
                            GuidInt guidInt = new GuidInt();
                            guidInt.GuidKey = (Guid)objDataReader["ClientID"];
                            guidInt.IntKey = (int)objDataReader["LicenseID"];
                            lst.Add(guidInt);
                        }
                        objDataReader.Close();
                        conn.Close();
                    }
                }
            }
            return lst;
        }
        #endregion

        #region Brands
        //returns the brand id, brand name and brand pk version of each brand
        //really just to be used when getting ready to check a cache in server
        //no point in getting all the brand data if we have it all cached already
        public override CPBrandList GetBrandLimitedInfo(int ConfiguratorType, int PKVersion)
        {
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                // The private overload leaves the connection open, and the using block here
                // disposes it once the list is built.
                return GetBrandLimitedInfo(ConfiguratorType, PKVersion, conn); //im breaking this out so they can call it w/o closing the connection used
            }
        }
        /// <summary>
        /// Uses the caller's open connection and never closes it. The reader reads by position, so
        /// the SELECT's column order (BrandID, BrandName, BrandPKVersion) must stay as written, and
        /// a NULL BrandName throws.
        /// </summary>
        private CPBrandList GetBrandLimitedInfo(int ConfiguratorType, int PKVersion, SqlConnection conn)
        {
            var brandList = new CPBrandList();
            using (var comm = new SqlCommand(@"SELECT BrandID, BrandName, BrandPKVersion FROM BrandVersions WHERE ConfiguratorType = @ConfiguratorType AND PKVersion = @PKVersion", conn))
            {
                comm.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                comm.Parameters.AddWithValue("@PKVersion", PKVersion);

                using (SqlDataReader reader = comm.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        brandList.Add(new CPBrand { BrandID = reader.GetInt32(0), DisplayName = reader.GetString(1), BrandPKVersion = reader.GetInt32(2) });
                    }
                }
            }

            return brandList;
        }

        public override Dictionary<int, int> GetBrandPKVersions(int ConfiguratorType, int PKVersion)
        {
            Dictionary<int, int> returnDict = null;
            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                // The dictionary is fully built before the using block disposes the connection.
                returnDict = GetBrandPKVersions(ConfiguratorType, PKVersion, conn);
            }
            return returnDict;
        }
        /// <summary>
        /// Maps BrandID to BrandPKVersion. Dictionary.Add throws if the query returns the same
        /// BrandID twice.
        /// </summary>
        private Dictionary<int, int> GetBrandPKVersions(int ConfiguratorType, int PKVersion, SqlConnection conn)
        {
            var dictBrands = new Dictionary<int, int>();

            var brandList = GetBrandLimitedInfo(ConfiguratorType, PKVersion, conn);
            foreach (var brandInfo in brandList)
            {
                dictBrands.Add(brandInfo.BrandID, brandInfo.BrandPKVersion);
            }

            // When no brand rows match, the result still has one entry. For example, PKVersion 12
            // with no rows gives {0: 12}.
            if (dictBrands.Count == 0) dictBrands.Add(0, PKVersion);            //you _should_ always have a value, if not, have something

            return dictBrands;
        }
        #endregion

        #region Nomenclature
        public override NomenclaturePKTestResultData GetNomenclatureTestResultData(int PKTestId)
        {
            using (var conn = GetSqlConnection())
            {
                return GetNomenclatureTestResultData(PKTestId, conn);
            }
        }
        /// <summary>
        /// Loads every row for the test into a DataTable and splits the questions, answers and
        /// versions into three lists. Index i of each list comes from the same row, so the lists
        /// must stay aligned. Field&lt;string&gt; turns a NULL into null rather than throwing.
        /// </summary>
        private NomenclaturePKTestResultData GetNomenclatureTestResultData(int PKTestId, SqlConnection conn)
        {
            using (var dtNomenclatureData = new DataTable())
            {
                var commandText = "SELECT PKTestGroupID, PKTestID, Question, Answer, ProductSearchVersion FROM PKTestNomenclature WHERE PKTestID = @TestID";
                // The command comes from CreateCommand on the given connection, which this method
                // does not close.
                using (var cmd = CreateCommand(conn, commandText, CommandType.Text))
                {
                    cmd.Parameters.AddWithValue("@TestID", PKTestId);
                    using (var reader = cmd.ExecuteReader())
                    {
                        dtNomenclatureData.Load(reader);
                    }
                }

                var returnData = new NomenclaturePKTestResultData();

                foreach (var nomenclatureData in dtNomenclatureData.AsEnumerable().Select(row => new { Question = row.Field<string>("Question"), Answer = row.Field<string>("Answer"), ProductSearchVersion = row.Field<string>("ProductSearchVersion") }))
                {
                    returnData.Questions.Add(nomenclatureData.Question);
                    returnData.NomenclatureAnswers.Add(nomenclatureData.Answer);
                    returnData.NomenclatureAnswerVersion.Add(nomenclatureData.ProductSearchVersion);
                }

                return returnData;
            }
        }
        #endregion

        #region GetUsers

        /// <summary>
        /// Turns the GUID list into a comma-separated string with a trailing comma, for example two
        /// IDs give "id1,id2,". An empty list returns an empty clsUserList without touching the
        /// database. A null list throws when the loop starts.
        /// </summary>
        public override ZALDETIA.User.clsUserList GetUsersFromIDs(List<Guid> UserIDs)
        {
            lock (m_oLockObject)
            {
                bool MoreThanOne = false;
                StringBuilder sb = new StringBuilder();

                foreach (Guid g in UserIDs)
                {
                    MoreThanOne = true;
                    sb.Append(g.ToString());
                    sb.Append(",");
                }

                if (!MoreThanOne) return new ZALDETIA.User.clsUserList();

                return GetUsers(false, sb.ToString());
            }
        }
        
        public override ZALDETIA.User.clsUserList GetAllUsers()
        {
            lock (m_oLockObject)
            {
                // Passing true with an empty ID list asks GetUsers for every user. The
                // 8000-character limit applies only to the ID string.
                return GetUsers(true, "");
            }
        }

        /// <summary>
        /// Serialized on m_oLockObject. Because * covers both joined tables, the shared UserID
        /// column comes back twice, and Fill gives the second copy a numbered name in the "Users"
        /// table.
        /// </summary>
        public override DataSet GetUsersForClient(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                DataSet objDataSetUsers;
				
                using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
                {
                    conn.Open();

                    using (SqlCommand comm = new SqlCommand("select * from users inner join UsersToClients on users.userid = userstoclients.userid where userstoclients.clientid = @ClientID order by users.UserName", conn))
                    {

                        comm.CommandType = CommandType.Text;
                        comm.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                        SqlDataAdapter daUsers = new SqlDataAdapter(comm);
                        objDataSetUsers = new DataSet();

                        daUsers.Fill(objDataSetUsers, "Users");

                        conn.Close();
                    }
                }

                return objDataSetUsers;
            }
        }

        /// <summary>
        /// For a manufacturer, every user is listed and ClientID is ignored; otherwise only users
        /// linked to the client through UsersToClients are listed. Both queries order by UserName.
        /// </summary>
        public override TormeVex.NameValue.NameGUIDList GetUsersForClientLimitedInfo(Guid ClientID, bool Manufacturer)
        {
            lock (m_oLockObject)
            {
                NameGUIDList UserList = new NameGUIDList();
                SqlConnection conn = null;
                SqlCommand comm = null;
                SqlDataReader objDataReader = null;

                string sUsersQuery;

                conn = new SqlConnection(sDataBaseLocation);
                try
                {
                    conn.Open();

                    if (Manufacturer)
                    {
                        sUsersQuery = "select UserID, UserName from users order by users.UserName";
                    }
                    else
                    {
                        sUsersQuery = "select UserID, UserName from users inner join UsersToClients on users.userid = userstoclients.userid where userstoclients.clientid = @ClientID order by users.UserName";
                    }

                    comm = new SqlCommand(sUsersQuery, conn);

                    comm.CommandType = CommandType.Text;

                    // The parameter is added only for the client query, because the manufacturer
                    // query has no @ClientID placeholder.
                    if (!Manufacturer)
                    {
                        comm.Parameters.AddWithValue("@ClientID", ClientID.ToString());
                    }

                    objDataReader = comm.ExecuteReader();

                    while (objDataReader.Read())
                    {
                        NameGUID cU = new NameGUID();
                        // The reads by position depend on both queries selecting UserID first and
                        // UserName second.
                        cU.ID = objDataReader.GetGuid(0);
                        cU.Name = objDataReader.GetString(1);

                        UserList.Add(cU);
                    }

                    objDataReader.Close();
                    conn.Close();
                }

                finally
                {
                    // Closing again in finally is harmless after the Close call above, and it also
                    // covers the exception path.
                    if (conn != null) conn.Close();
                }

                return UserList;
            }

        }
        #endregion
    }


}
