using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using WeltaRia.WebCommon;
using TormeVex;
using ZALDETIA.User;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.UserManagement
{
    using RemoteDataAccessSQL = ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL;

    /// <summary>
    /// Implements IUserManagementDataAccess over one SQL Server connection string and one
    /// application configuration, both fixed at construction. Apart from the in-memory lock field,
    /// an instance keeps no state between calls. Each method builds and disposes its own
    /// connections, commands and remote accessors, so calls do not depend on one another's order.
    /// </summary>
    public class UserManagementDataAccessGeneral : IUserManagementDataAccess
    {
        /// <summary>
        /// Holder of the in-memory lock used by GetLock and ReleaseLock. Guid.Empty means nobody
        /// holds it. The value lives only in this instance and is never written to the database, so
        /// separate instances do not see each other's locks.
        /// </summary>
        private Guid m_CurrentUserID;
        /// <summary>
        /// Connection string used to open every SqlConnection in this class. It is also passed to
        /// RemoteDataAccessSQL.Initialize and to the DetermineI18NStatus helpers that choose
        /// between VarChar and NVarChar parameter types.
        /// </summary>
        private string m_sDBConnection;
        /// <summary>
        /// Configuration read for ERP sync, the dealer prefix length, window store support and
        /// whether a group of the same security level may be assigned. Only
        /// RetrievePossibleGroupsFor checks it for null; the other methods that read it dereference
        /// it directly, so it must be non-null before they are called.
        /// </summary>
        private ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration m_oAppConfig;

        /// <summary>
        /// Only stores the two arguments. No connection is opened here, so a bad connection string
        /// first shows up as an exception from whichever method calls GetSqlConnection first.
        /// </summary>
        public UserManagementDataAccessGeneral( string DBConnection, ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration AppConfig)
        {
            m_sDBConnection = DBConnection;
            m_oAppConfig = AppConfig;
        }

        #region Client Methods

        /// <summary>
        /// Returns one ClientData for each row the GetClientInfoArray procedure gives back for the
        /// client ID, normally zero or one. For each row it also loads the client's two-step
        /// companies, with their discounts, and the client's serialized quoting preferences. An
        /// unknown ID yields an empty list, not null.
        /// </summary>
        public ClientDataList GetClientInfoArray(Guid ClientID)
        {
            ClientDataList Clients = new ClientDataList();

            // This connection serves only the main reader. GetCompaniesForClient opens a separate
            // connection for each row, so the open reader here never has to share its connection
            // with a second command.
            using (SqlConnection myConnection = GetSqlConnection())
            {
                RemoteDataAccessSQL g_RemoteDataAccessSQL = null;

                // One remote accessor is created for the whole call and reused for every row's
                // preference lookup, rather than one per row, and it is disposed before the
                // connection is.
                using (g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
                {
                    ClientData Client = new ClientData();

                    using (SqlCommand myCommand = new SqlCommand("dbo.GetClientInfoArray", myConnection))
                    {
                        myCommand.CommandType = CommandType.StoredProcedure;
                        myCommand.Parameters.AddWithValue("@clientID", ClientID);

                        using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                        {
                            while (myDataReader.Read())
                            {
                                // Each row gets a fresh object, so values cannot leak between
                                // rows. A DBNull column leaves that property at the ClientData
                                // default. After the column mapping, the row's companies and
                                // preferences are fetched using the ClientID argument, not the
                                // ClientID read from the row.
                                Client = new ClientData();
                                if (myDataReader["ClientID"] != System.DBNull.Value) Client.ClientID = (Guid)myDataReader["ClientID"];
                                if (myDataReader["ClientName"] != System.DBNull.Value) Client.ClientName = (string)myDataReader["ClientName"];
                                if (myDataReader["BillName"] != System.DBNull.Value) Client.BillName = (string)myDataReader["BillName"];
                                if (myDataReader["BillTo"] != System.DBNull.Value) Client.BillTo = (string)myDataReader["BillTo"];
                                if (myDataReader["BillAddress1"] != System.DBNull.Value) Client.BillAddress1 = (string)myDataReader["BillAddress1"];
                                if (myDataReader["BillAddress2"] != System.DBNull.Value) Client.BillAddress2 = (string)myDataReader["BillAddress2"];
                                if (myDataReader["BillAddress3"] != System.DBNull.Value) Client.BillAddress3 = (string)myDataReader["BillAddress3"];
                                if (myDataReader["BillCity"] != System.DBNull.Value) Client.BillCity = (string)myDataReader["BillCity"];
                                if (myDataReader["BillState"] != System.DBNull.Value) Client.BillState = (string)myDataReader["BillState"];
                                if (myDataReader["BillZip"] != System.DBNull.Value) Client.BillZip = (string)myDataReader["BillZip"];
                                if (myDataReader["BillCountry"] != System.DBNull.Value) Client.BillCountry = (string)myDataReader["BillCountry"];
                                if (myDataReader["BillPhone"] != System.DBNull.Value) Client.BillPhone = (string)myDataReader["BillPhone"];
                                if (myDataReader["BillMobilePhone"] != System.DBNull.Value) Client.BillMobilePhone = (string)myDataReader["BillMobilePhone"];
                                if (myDataReader["BillFax"] != System.DBNull.Value) Client.BillFax = (string)myDataReader["BillFax"];
                                if (myDataReader["IntegrationID"] != System.DBNull.Value) Client.IntegrationID = (string)myDataReader["IntegrationID"];
                                if (myDataReader["ExtraData"] != System.DBNull.Value) Client.ExtraData = (string)myDataReader["ExtraData"];
                                // The four markup limits go through Convert.ToSingle, so any
                                // numeric SQL type is accepted but is narrowed to float precision.
                                // A stored 12.345678901 comes back as roughly 12.34568.
                                if (myDataReader["MinMarkupPct"] != System.DBNull.Value) Client.MinMarkupPct = Convert.ToSingle(myDataReader["MinMarkupPct"]);
                                if (myDataReader["MaxMarkupPct"] != System.DBNull.Value) Client.MaxMarkupPct = Convert.ToSingle(myDataReader["MaxMarkupPct"]);
                                if (myDataReader["MinMarkupAmt"] != System.DBNull.Value) Client.MinMarkupAmt = Convert.ToSingle(myDataReader["MinMarkupAmt"]);
                                if (myDataReader["MaxMarkupAmt"] != System.DBNull.Value) Client.MaxMarkupAmt = Convert.ToSingle(myDataReader["MaxMarkupAmt"]);
                                // The plain (int) cast unboxes the value, so MarkupType must come
                                // back as a SQL int. A tinyint or smallint column would throw
                                // InvalidCastException here, unlike the Convert calls used for the
                                // other numbers.
                                if (myDataReader["MarkupType"] != System.DBNull.Value) Client.MarkupType = (int)myDataReader["MarkupType"];
                                if (myDataReader["clientSecurityXML"] != System.DBNull.Value) Client.clientSecurityXML = (string)myDataReader["clientSecurityXML"];
                                if (myDataReader["Comment"] != System.DBNull.Value) Client.Comment = (string)myDataReader["Comment"];
                                if (myDataReader["ClientTerms"] != System.DBNull.Value) Client.ClientTerms = (string)myDataReader["ClientTerms"];
                                // Convert.ToBoolean accepts a bit or any numeric flag: 0 becomes
                                // false and any other value becomes true. These flags therefore
                                // tolerate the column being stored as int.
                                if (myDataReader["CreditHold"] != System.DBNull.Value) Client.CreditHold = Convert.ToBoolean(myDataReader["CreditHold"]);
                                if (myDataReader["NeedsAttention"] != System.DBNull.Value) Client.NeedsAttention = Convert.ToBoolean(myDataReader["NeedsAttention"]);
                                if (myDataReader["CreditLimit"] != System.DBNull.Value) Client.CreditLimit = Convert.ToDouble(myDataReader["CreditLimit"]);
                                if (myDataReader["HasCreditLimit"] != System.DBNull.Value) Client.ClientHasCreditLimit = Convert.ToBoolean(myDataReader["HasCreditLimit"]);
                                if (myDataReader["ProductionPriority"] != System.DBNull.Value) Client.ProductionPriority = Convert.ToInt32(myDataReader["ProductionPriority"]);
                                if (myDataReader["Email"] != System.DBNull.Value) Client.Email = (string)myDataReader["email"];
                                if (myDataReader["ContractAdjustments"] != System.DBNull.Value) Client.ContractAdjustments = Convert.ToBoolean(myDataReader["ContractAdjustments"]);
                                if (myDataReader["PORequired"] != System.DBNull.Value) Client.PORequired = Convert.ToBoolean(myDataReader["PORequired"]);
                                if (myDataReader["DealerClientType"] != System.DBNull.Value) Client.DealerClientType = Convert.ToInt32(myDataReader["DealerClientType"]);
                                if (myDataReader["CreditCardType"] != System.DBNull.Value) Client.CreditCardType = Convert.ToInt32(myDataReader["CreditCardType"]);
                                // The binary column is exposed to callers as Base64 text.
                                // UpdateClient turns that text back into bytes with
                                // Convert.FromBase64String, so the two methods must keep using the
                                // same encoding.
                                if (myDataReader["CreditCardNumberEnc"] != System.DBNull.Value) Client.CreditCardNumber = Convert.ToBase64String((byte[])myDataReader["CreditCardNumberEnc"]);
                                // The expiration date and the other card text fields are read
                                // through ToString, so whatever SQL type they have, the caller
                                // gets its default string form.
                                if (myDataReader["CreditCardExpirationDate"] != System.DBNull.Value) Client.CreditCardExpirationDate = myDataReader["CreditCardExpirationDate"].ToString();
                                if (myDataReader["CreditCardNameOnCard"] != System.DBNull.Value) Client.CreditCardNameOnCard = myDataReader["CreditCardNameOnCard"].ToString();
                                if (myDataReader["CreditCardStreetAddress"] != System.DBNull.Value) Client.CreditCardStreetAddress = myDataReader["CreditCardStreetAddress"].ToString();
                                if (myDataReader["CreditCardZipCode"] != System.DBNull.Value) Client.CreditCardZipCode = myDataReader["CreditCardZipCode"].ToString();
                                if (myDataReader["UseCustomerListPriceCodes"] != System.DBNull.Value) Client.UseCustomerListPriceCodes = Convert.ToBoolean(myDataReader["UseCustomerListPriceCodes"]);
                                if (myDataReader["LastPricingUpdate"] != System.DBNull.Value) Client.LastPricingUpdate = Convert.ToDateTime(myDataReader["LastPricingUpdate"]);
                                if (myDataReader["CreditBalance"] != DBNull.Value) Client.CreditBalance = Convert.ToDouble(myDataReader["CreditBalance"]);
                                if (myDataReader["Status"] != DBNull.Value) Client.Status = Convert.ToInt32(myDataReader["Status"]);
                                // This flag uses a direct (bool) unbox, which requires a SQL bit
                                // column. Every other flag in this method goes through
                                // Convert.ToBoolean, which also accepts integers.
                                if (myDataReader["AllowTwoStepCompanyDiscounts"] != DBNull.Value) Client.AllowTwoStepCompanyDiscounts = (bool)myDataReader["AllowTwoStepCompanyDiscounts"];
                                if (myDataReader["EnableAutoGenerateSentQuoteXMLFile"] != DBNull.Value) Client.EnableAutoGenerateSentQuoteXMLFile = Convert.ToBoolean(myDataReader["EnableAutoGenerateSentQuoteXMLFile"]);

                                //every client has a list of companies 
                                Client.Company = GetCompaniesForClient(ClientID);

                                //and preferences
                                Client.SerializedQuotingPreferences = ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).GetClientPreferencesSerialized(ClientID);

                                //Add to client array
                                Clients.Add(Client);
                            }
                            // The explicit Close comes before the using block's Dispose, which
                            // would close the reader anyway. Neither one affects the list already
                            // built.
                            myDataReader.Close();
                        }
                    }
                }
            }
            // The list may be empty. Every entry's Company and SerializedQuotingPreferences were
            // filled from the ClientID argument.
            return Clients;
        }
        /// <summary>
        /// Passes straight to the remote layer, which decides whether the lock is granted and fills
        /// the out values with the current holder's name and lock time. A fresh accessor is built
        /// and disposed for this one call.
        /// </summary>
        public bool GetClientLock(Guid ClientID, Guid UserID, out string LockedByUserName, out DateTime LockedTime)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).GetClientLock(ClientID, UserID, out LockedByUserName, out LockedTime);
            }
        }

        /// <summary>
        /// Like GetClientLock, this is a pass-through to the remote layer. The boolean result is
        /// whatever that layer reports for releasing the lock held by UserID on ClientID.
        /// </summary>
        public bool ReleaseClientLock(Guid ClientID, Guid UserID)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).ReleaseClientLock(ClientID, UserID);
            }
        }

        /// <summary>
        /// Pass-through that asks the remote layer whether the client lock belongs to the given
        /// user. No local tables are read here.
        /// </summary>
        public bool CheckClientLock(Guid ClientID, Guid UserID)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).CheckClientLock(ClientID, UserID);
            }
        }
        #endregion

        #region User Methods
        /// <summary>
        /// Loads the full profile for one user from the AcquireUserInformation procedure. Each row
        /// gets its sales rep IDs, through another procedure call, and its brand IDs, from the
        /// remote layer. The result is a list, so an unknown user gives an empty list and a
        /// duplicated row gives duplicate entries.
        /// </summary>
        public UserDataMgtList GetUserInfo(Guid UserID)
        {
            UserDataMgtList Users = new UserDataMgtList();
            // The connection and the remote accessor are stacked in one using scope. Both stay
            // open while the reader loops, because brand IDs are fetched for each row inside the
            // loop.
            using (SqlConnection sqlConnection = GetSqlConnection())
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                UserDataMgt User;

                using (SqlCommand sqlCommand = new SqlCommand("AcquireUserInformation", sqlConnection))
                {
                    // The timeout is 900 seconds (15 minutes), far above the 30-second SqlCommand
                    // default. A slow run of this procedure therefore blocks the caller for a long
                    // time before it fails.
                    sqlCommand.CommandTimeout = 900;
                    sqlCommand.CommandType = CommandType.StoredProcedure;
                    // CreateParams adds the user ID as an explicitly typed UniqueIdentifier
                    // parameter, where most other methods infer the type with AddWithValue.
                    CreateParams(sqlCommand, "@UserID", SqlDbType.UniqueIdentifier, UserID);

                    using (SqlDataReader sqlDataReader = sqlCommand.ExecuteReader())
                    {
                        while (sqlDataReader.Read())
                        {
                            User = new UserDataMgt();
                            // Columns 0 to 39 are read by position, so these lines depend on the
                            // procedure's column order. Adding or reordering a column before index
                            // 39 would shift every ordinal read below.
                            if (!sqlDataReader.IsDBNull(0)) User.UserID = sqlDataReader.GetGuid(0); //"userID" GUID
                            if (!sqlDataReader.IsDBNull(1)) User.UserName = sqlDataReader.GetString(1); //"username" string
                            // Salt and hash are read by name because they sit outside the ordinal
                            // sequence. Both stay null on the user when the database holds no
                            // password hash.
                            if (sqlDataReader["HashedPassword"] != System.DBNull.Value) User.HashedPassword = (byte[])sqlDataReader["HashedPassword"];
                            if (sqlDataReader["Salt"] != System.DBNull.Value) User.Salt = (byte[])sqlDataReader["Salt"];
                            if (!sqlDataReader.IsDBNull(3)) User.QuoteHeaderConfigXML = sqlDataReader.GetString(3); //"quoteHeaderCofigXML" string
                            if (!sqlDataReader.IsDBNull(4)) User.LastUpdate = sqlDataReader.GetDateTime(4); //"lastUpdated" DateTime type
                            if (!sqlDataReader.IsDBNull(5)) User.LastServerLogin = sqlDataReader.GetDateTime(5); //"lastServerLoginAttempt" DateTime
                            // A bit column arrives as a bool and a numeric flag as an integer.
                            // Convert.ToBoolean handles both, and any non-zero value means true.
                            if (!sqlDataReader.IsDBNull(6)) User.SuperUser = Convert.ToBoolean(sqlDataReader.GetValue(6)); //"bsuperUser" true/false type (bit field in table)
                            if (!sqlDataReader.IsDBNull(7)) User.Email = sqlDataReader.GetString(7); //"Email" string
                            if (!sqlDataReader.IsDBNull(8)) User.Manufacturer = Convert.ToBoolean(sqlDataReader.GetValue(8)); //"manfAccount" bit field
                            if (!sqlDataReader.IsDBNull(9)) User.SecurityXML = sqlDataReader.GetString(9);//"SecurityXML" string
                            if (!sqlDataReader.IsDBNull(10)) User.GroupID = sqlDataReader.GetGuid(10);//"GroupId" GUID
                            if (!sqlDataReader.IsDBNull(11)) User.FirstName = sqlDataReader.GetString(11);//"userFirstName" string
                            if (!sqlDataReader.IsDBNull(12)) User.LastName = sqlDataReader.GetString(12);//"userLastName" string
                            if (!sqlDataReader.IsDBNull(13)) User.Phone = sqlDataReader.GetString(13);//"userPhone" string
                            if (!sqlDataReader.IsDBNull(14)) User.Fax = sqlDataReader.GetString(14);//"userFax" string
                            if (!sqlDataReader.IsDBNull(15)) User.Address1 = sqlDataReader.GetString(15);//"userAddress1" string
                            if (!sqlDataReader.IsDBNull(16)) User.Address2 = sqlDataReader.GetString(16);//"userAddress2" string
                            if (!sqlDataReader.IsDBNull(17)) User.City = sqlDataReader.GetString(17);//"userCity" string
                            if (!sqlDataReader.IsDBNull(18)) User.State = sqlDataReader.GetString(18);//"userState" string
                            if (!sqlDataReader.IsDBNull(19)) User.Zipcode = sqlDataReader.GetString(19);//"userZip" string
                            if (!sqlDataReader.IsDBNull(20)) User.UserProjects = sqlDataReader.GetString(20);//"userProjects" string
                            if (!sqlDataReader.IsDBNull(21)) User.GroupName = sqlDataReader.GetString(21);// groupName string
                            // GetSqlDouble requires a SQL float column, and the double is then
                            // narrowed to float. A real or decimal column here would throw instead
                            // of converting.
                            if (!sqlDataReader.IsDBNull(22)) User.MinMarkupPct = (float)(double)sqlDataReader.GetSqlDouble(22);//minMarkupPct float/double type
                            if (!sqlDataReader.IsDBNull(23)) User.MaxMarkupPct = (float)(double)sqlDataReader.GetSqlDouble(23);//maxMarkupPct float/double type
                            if (!sqlDataReader.IsDBNull(24)) User.MinMarkupAmt = (float)(double)sqlDataReader.GetSqlDouble(24);//minMarkupAmt float/double type
                            if (!sqlDataReader.IsDBNull(25)) User.MaxMarkupAmt = (float)(double)sqlDataReader.GetSqlDouble(25);//maxMarkupAmt float/double type
                            if (!sqlDataReader.IsDBNull(26)) User.TwoStepMarkupAmt = (float)(double)sqlDataReader.GetSqlDouble(26);//TwoStepMarkupAmt float/double type
                            if (!sqlDataReader.IsDBNull(27)) User.TwoStepMarkupPct = (float)(double)sqlDataReader.GetSqlDouble(27);//TwoStepMarkupPct float/double type
                            if (!sqlDataReader.IsDBNull(28)) User.CompanyName = sqlDataReader.GetString(28);//companyName string
                            if (!sqlDataReader.IsDBNull(29)) User.CompanyAddress1 = sqlDataReader.GetString(29);//companyAddress1 string
                            if (!sqlDataReader.IsDBNull(30)) User.CompanyAddress2 = sqlDataReader.GetString(30);//companyAddress2 string
                            if (!sqlDataReader.IsDBNull(31)) User.CompanyAddress3 = sqlDataReader.GetString(31);//companyAddress3 string
                            if (!sqlDataReader.IsDBNull(32)) User.CompanyCity = sqlDataReader.GetString(32);//companyCity string
                            if (!sqlDataReader.IsDBNull(33)) User.CompanyState = sqlDataReader.GetString(33);// companyState string
                            if (!sqlDataReader.IsDBNull(34)) User.CompanyFax = sqlDataReader.GetString(34);//companyFax string
                            if (!sqlDataReader.IsDBNull(35)) User.CompanyPhone = sqlDataReader.GetString(35);//companyPhone string
                            if (!sqlDataReader.IsDBNull(36)) User.CompanyZip = sqlDataReader.GetString(36);//companyZip string
                            if (!sqlDataReader.IsDBNull(37)) User.CompanyEmail = sqlDataReader.GetString(37);//companyEmail string
                            if (!sqlDataReader.IsDBNull(38)) User.FullName = sqlDataReader.GetString(38);//fullName string
                            // GetInt32 requires an int column; a smaller integer type in the
                            // procedure output would throw InvalidCastException.
                            if (!sqlDataReader.IsDBNull(39)) User.MarkupDisplayType = sqlDataReader.GetInt32(39);//markupDisplayType int
                            if (sqlDataReader["SalesRepID"] != System.DBNull.Value) User.SalesRepID = (Guid)sqlDataReader["SalesRepID"];
                            if (sqlDataReader["Status"] != System.DBNull.Value)
                            {
                                // Status, and the two default IDs below it, are converted through
                                // their string form. Any integer or numeric-text column therefore
                                // works, but a non-numeric string throws FormatException.
                                string status = sqlDataReader["Status"].ToString();
                                User.UserStatus = Convert.ToInt32(status);
                            }
                            if (sqlDataReader["WindowStoreDefaultID"] != System.DBNull.Value)
                            {
                                string windowstroedefaultid = sqlDataReader["WindowStoreDefaultID"].ToString();
                                User.WindowStoreDefaultID = Convert.ToInt32(windowstroedefaultid);
                            }
                            if (sqlDataReader["BusinessSegmentDefaultID"] != System.DBNull.Value)
                            {
                                string busisnesssegmentdefaultid = sqlDataReader["BusinessSegmentDefaultID"].ToString();
                                User.BusinessSegmentDefaultID = Convert.ToInt32(busisnesssegmentdefaultid);
                            }
                            if (sqlDataReader["ClientDefaultID"] != System.DBNull.Value) User.ClientDefaultID = (Guid)sqlDataReader["ClientDefaultID"];
                            if (sqlDataReader["Custom1"] != System.DBNull.Value) User.CustomField1 = sqlDataReader["Custom1"].ToString();
                            if (sqlDataReader["Custom2"] != System.DBNull.Value) User.CustomField2 = sqlDataReader["Custom2"].ToString();
                            if (sqlDataReader["Custom3"] != System.DBNull.Value) User.CustomField3 = sqlDataReader["Custom3"].ToString();
                            if (sqlDataReader["Custom4"] != System.DBNull.Value) User.CustomField4 = sqlDataReader["Custom4"].ToString();
                            if (sqlDataReader["Custom5"] != System.DBNull.Value) User.CustomField5 = sqlDataReader["Custom5"].ToString();
                            // These three values are unboxed with (int), so DealerAdmin,
                            // UserNamePrefix and RemoteSQLServerID must be SQL int columns.
                            if (sqlDataReader["DealerAdmin"] != System.DBNull.Value) User.DealerAdmin = (int)sqlDataReader["DealerAdmin"];
                            if (sqlDataReader["UserNamePrefix"] != System.DBNull.Value) User.UserNamePrefix = (int)sqlDataReader["UserNamePrefix"];
                            if (sqlDataReader["RemoteSQLServerID"] != System.DBNull.Value) User.RemoteServerID = (int)sqlDataReader["RemoteSQLServerID"];
                            // FullName is read a second time, by name, and overwrites the value
                            // taken from ordinal 38 whenever the named column is non-null.
                            if (sqlDataReader["FullName"] != System.DBNull.Value) User.FullName = sqlDataReader["FullName"].ToString();
                            // A NULL expiration date becomes DateTime.MaxValue, meaning "never
                            // expires". CopyUserToDataRow turns MaxValue back into NULL, so a load
                            // followed by a save keeps the column NULL.
                            if (sqlDataReader["PasswordExpirationDate"] != System.DBNull.Value) { User.PasswordExpirationDate = (DateTime)sqlDataReader["PasswordExpirationDate"]; }
                            else { User.PasswordExpirationDate = DateTime.MaxValue; }
                            if (sqlDataReader["IntegrationID"] != System.DBNull.Value) User.IntegrationID = (string)sqlDataReader["IntegrationID"];
                            if (sqlDataReader["ContactID"] != System.DBNull.Value) User.ContactID = (string)sqlDataReader["ContactID"];
                            if (sqlDataReader["ContactName"] != System.DBNull.Value) User.ContactName = (string)sqlDataReader["ContactName"];
                            if (sqlDataReader["UserContext"] != System.DBNull.Value) User.UserContext = Convert.ToInt32(sqlDataReader["UserContext"]);
                            if (sqlDataReader["TwoStep"] != System.DBNull.Value) User.TwoStep = Convert.ToBoolean(sqlDataReader["TwoStep"]);
                            if (sqlDataReader["CellPhone"] != System.DBNull.Value) User.CellPhoneNumber = sqlDataReader["CellPhone"].ToString();
                            // These two flags have no DBNull check. Convert.ToBoolean throws
                            // InvalidCastException on DBNull, so the procedure must always return
                            // non-null values for them.
                            User.ManufacturerRestrictedClients = Convert.ToBoolean(sqlDataReader["ManufacturerRestrictedClients"]);
                            User.AutoAddNewBrands = Convert.ToBoolean(sqlDataReader["AutoAddNewBrands"]);
                            // Opens a second connection for each user row and appends to
                            // User.SalesRepIDs. Ten rows mean ten extra round trips.
                            GetUsersToSalesRepInfo(User);
                            // Brand IDs come from the remote accessor opened at the top of the
                            // method, using the UserID just read from column 0 of this row.
                            User.BrandIDs = g_RemoteDataAccessSQL.GetUsersToBrands(User.UserID);

                            Users.Add(User);
                        }
                    }
                }
            }
            // Each entry is fully populated, including sales reps and brands, before the
            // connection and remote accessor are disposed.
            return Users;
        }
               
        // method to get the list of machines and associated users. 
        public clsMachineList GetMachinesAssociatedWithArray(Guid userID)
        {
            // Builds one clsMachine for each row that GetMachinesAssociatedWithArray returns for
            // the user. Columns are read by position and only when non-null, so a NULL leaves the
            // machine's default value in place.
            clsMachineList MachineList = new clsMachineList();

            using (SqlConnection myConnection = GetSqlConnection())
            {
                clsMachineInfo MachineInfo = null;
                // This first instance is never added; each row replaces it with a new clsMachine
                // before anything is stored.
                clsMachine Machine = new clsMachine();

                // add the userid as a parameter
                using (SqlCommand myCommand = new SqlCommand("dbo.GetMachinesAssociatedWithArray", myConnection))
                {
                    myCommand.CommandType = CommandType.StoredProcedure;
                    myCommand.Parameters.AddWithValue("@userID", userID);

                    using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                    {
                        while (myDataReader.Read())
                        {
                            Machine = new clsMachine();
                            // A new info object is made for every row, but it is attached to the
                            // machine only when column 2 holds a serialization.
                            MachineInfo = new clsMachineInfo();

                            if (!myDataReader.IsDBNull(0)) Machine.MachineID = myDataReader.GetGuid(0);
                            if (!myDataReader.IsDBNull(1)) Machine.MachineName = myDataReader.GetString(1);
                            // When column 2 is NULL, Machine.MachineInfo stays at its default
                            // rather than pointing at an empty clsMachineInfo.
                            if (!myDataReader.IsDBNull(2))
                            {
                                string serialization = myDataReader.GetString(2);
                                MachineInfo.LoadSerilization(serialization);
                                Machine.MachineInfo = MachineInfo;
                            }
                            if (!myDataReader.IsDBNull(3)) Machine.LastUpdated = myDataReader.GetDateTime(3);
                            // GetDouble requires a SQL float column. The value is then narrowed to
                            // float for EstDownloadTime.
                            if (!myDataReader.IsDBNull(4)) Machine.EstDownloadTime = (float)myDataReader.GetDouble(4);
                            if (!myDataReader.IsDBNull(5)) Machine.AutoloaderStatus = myDataReader.GetInt32(5);
                            if (!myDataReader.IsDBNull(6)) Machine.LastAutoloaderRun = myDataReader.GetDateTime(6);
                            // Columns 7 to 9 are not read. The cache role comes from column 10
                            // through GetByte, so that column must be tinyint.
                            if (!myDataReader.IsDBNull(10)) Machine.CacheRole = myDataReader.GetByte(10);
                            // get the last autoloader start time
                            if (!myDataReader.IsDBNull(11)) Machine.AutoloaderLastStarted = myDataReader.GetDateTime(11);
                            // get the last autoloader error detail
                            if (!myDataReader.IsDBNull(12)) Machine.AutoloaderErrorDetail = myDataReader.GetString(12);

                            // Column 13 is read as a string, so the upgrader version is whatever
                            // text the procedure returns.
                            if (!myDataReader.IsDBNull(13)) Machine.UpgraderVersion = myDataReader.GetString(13);

                            MachineList.Add(Machine);
                        }
                        myDataReader.Close();
                    }
                }
            }
            // An unknown user gives an empty list, because rows are added only inside the read
            // loop.
            return MachineList;
        }



        /// <summary>
        /// Copies the editable user fields onto a Users DataRow, for both InsertUser's new row and
        /// UpdateUser's fetched row. It also hashes a new password when one was entered, and turns
        /// sentinel values such as Guid.Empty and DateTime.MaxValue into NULL. Columns not named
        /// here keep whatever the row already had.
        /// </summary>
        private void CopyUserToDataRow(UserDataMgt User, DataRow DataRow)
        {
            DataRow["userid"] = User.UserID;
            DataRow["UserName"] = User.UserName;

            // Don't update password columns just because we have a User object that doesn't have a password.
            // Only update password things if the user has entered a new password.
            if (User.Password.Trim() != string.Empty)
            {
                // The plain Password column is written only if the table schema actually has it.
                // The salt and hash columns are always written when a password is given, so those
                // two must exist.
                if (DataRow.Table.Columns.Contains("Password"))
                {
                    DataRow["Password"] = User.Password;
                }

                // Use the current salt value.  If there is no salt, create a new one.
                WeltaRia.WebCommon.Encryption.Data salt = new WeltaRia.WebCommon.Encryption.Data();
                // An existing salt is kept, so a password change on a user who already has one
                // reuses it. Only a row with no salt, such as a newly inserted user, gets a fresh
                // 32-byte salt from CreateSalt.
                if (DataRow["Salt"] == System.DBNull.Value)
                {
                    salt.Bytes = salt.CreateSalt(32);
                }
                else
                {
                    salt.Bytes = (byte[])DataRow["Salt"];
                }

                // Encode the password to the saved salt
                WeltaRia.WebCommon.Encryption.Data EncodedPassword = WeltaRia.WebCommon.Encryption.Data.EncodeAsCodePage1252OrUTF8BasedOnData(User.Password);
                // The hash is SHA256, computed by Hash.Calculate over the encoded password
                // together with the salt. Any code that checks logins must encode and hash the
                // same way, or stored hashes will never match.
                WeltaRia.WebCommon.Encryption.Hash HashedPassword = new WeltaRia.WebCommon.Encryption.Hash(WeltaRia.WebCommon.Encryption.Hash.Provider.SHA256);
                WeltaRia.WebCommon.Encryption.Data derived_key = HashedPassword.Calculate(EncodedPassword, salt);

                // Salt and hash are written as a pair, so the stored hash always matches the
                // stored salt. Writing only one of them would make the saved password impossible
                // to verify.
                DataRow["Salt"] = salt.Bytes;
                DataRow["HashedPassword"] = derived_key.Bytes;
            }

            // Both timestamps take the same User.LastUpdate value. The row's modification time is
            // therefore whatever the caller supplied, not the server clock.
            DataRow["LastUpdated"] = User.LastUpdate;
            DataRow["LastDataModified"] = User.LastUpdate;
           
            DataRow["Email"] = User.Email;
            DataRow["Manufacturer"] = User.Manufacturer;

            DataRow["GroupID"] = User.GroupID;

            DataRow["userFirstName"] = User.FirstName;
            DataRow["userLastName"] = User.LastName;
            DataRow["userPhone"] = User.Phone;
            DataRow["userFax"] = User.Fax;
            DataRow["userAddress1"] = User.Address1;
            DataRow["userAddress2"] = User.Address2;
            DataRow["userCity"] = User.City;
            DataRow["userState"] = User.State;
            DataRow["userZip"] = User.Zipcode;
            // Guid.Empty means "no sales rep" and is stored as NULL. Likewise, a null or empty
            // IntegrationID below becomes NULL rather than an empty string.
            if (User.SalesRepID != Guid.Empty)
                DataRow["SalesRepID"] = User.SalesRepID;
            else
                DataRow["SalesRepID"] = System.DBNull.Value;

            if (!string.IsNullOrEmpty(User.IntegrationID))
                DataRow["IntegrationID"] = User.IntegrationID;
            else
                DataRow["IntegrationID"] = System.DBNull.Value;

            // The markup limits are written as given, with no -1 sentinel check. Unlike
            // UpdateClient, a -1 here is stored as -1.
            DataRow["MinMarkupPct"] = User.MinMarkupPct;
            DataRow["MaxMarkupPct"] = User.MaxMarkupPct;
            DataRow["MinMarkupAmt"] = User.MinMarkupAmt;
            DataRow["MaxMarkupAmt"] = User.MaxMarkupAmt;
            DataRow["TwoStepMarkupAmt"] = User.TwoStepMarkupAmt;
            DataRow["TwoStepMarkupPct"] = User.TwoStepMarkupPct;
            DataRow["CompanyName"] = User.CompanyName;
            DataRow["CompanyAddress1"] = User.CompanyAddress1;
            DataRow["CompanyAddress2"] = User.CompanyAddress2;
            DataRow["CompanyAddress3"] = User.CompanyAddress3;
            DataRow["CompanyCity"] = User.CompanyCity;
            DataRow["CompanyState"] = User.CompanyState;
            DataRow["CompanyFax"] = User.CompanyFax;
            DataRow["CompanyPhone"] = User.CompanyPhone;
            DataRow["CompanyZip"] = User.CompanyZip;
            DataRow["CompanyEmail"] = User.CompanyEmail;
            DataRow["markupdisplaytype"] = User.MarkupDisplayType;
            DataRow["Custom1"] = User.CustomField1;
            DataRow["Custom2"] = User.CustomField2;
            DataRow["Custom3"] = User.CustomField3;
            DataRow["Custom4"] = User.CustomField4;
            DataRow["Custom5"] = User.CustomField5;
            // A Guid.Empty default client is stored as NULL. GetUserInfo leaves ClientDefaultID at
            // its default when the column is NULL.
            if (User.ClientDefaultID != Guid.Empty)
                DataRow["ClientDefaultID"] = User.ClientDefaultID;
            else
                DataRow["ClientDefaultID"] = System.DBNull.Value;
            // These integers are copied as they are. GetUserInfo unboxes them with (int), so they
            // must round-trip as SQL int.
            DataRow["DealerAdmin"] = User.DealerAdmin;
            DataRow["UserNamePrefix"] = User.UserNamePrefix;
            DataRow["RemoteSQLServerID"] = User.RemoteServerID;
            DataRow["FullName"] = User.FullName;

            //DateTime.MaxValue.Date causes an out of range exception when AddDate function is called on it to expire a password.
            if (User.PasswordExpirationDate == DateTime.MaxValue) { DataRow["PasswordExpirationDate"] = System.DBNull.Value; }
            else { DataRow["PasswordExpirationDate"] = User.PasswordExpirationDate; }

            DataRow["ContactID"] = User.ContactID;
            DataRow["ContactName"] = User.ContactName;
            // The Engineer column is derived from the security XML through IsEngineer, not copied
            // from a user property. User.SecurityXML must be non-null, because IsEngineer calls
            // Contains on it.
            DataRow["Engineer"] = IsEngineer(User.SecurityXML);
            DataRow["UserContext"] = User.UserContext;
            DataRow["TwoStep"] = User.TwoStep;
            DataRow["CellPhone"] = User.CellPhoneNumber;

            // These two flags are always written. GetUserInfo reads them back without a DBNull
            // check, so the row always carries a value for them.
            DataRow["ManufacturerRestrictedClients"] = User.ManufacturerRestrictedClients;
            DataRow["AutoAddNewBrands"] = User.AutoAddNewBrands;
        }

        /// <summary>
        /// Builds the user's stored security XML as differences from the group's settings. A user
        /// attribute whose name and value match the group is dropped, one whose value differs is
        /// kept, and a group attribute switched on (1) but absent for the user is added with 0.
        /// Example: group {A=1, B=0, C=1}, user {A=1, B=1}; A is dropped, B=1 stays, C is added as
        /// 0, giving {B=1, C=0}.
        /// </summary>
        private string UpdateUserSecurity(WeltaRia.WebCommon.UserDataMgt User, SqlConnection SqlConn)
        {
            string groupSecurityXML = "";
            // Reads the group's own security XML. If the group row is missing or the column is
            // NULL, groupSecurityXML stays empty and every user attribute is kept as it is.
            using (SqlCommand sqlCom = new SqlCommand("SELECT Groups.groupSecurityXML FROM Groups WHERE Groups.GroupID = @GroupID", SqlConn))
            {
                sqlCom.CommandType = CommandType.Text;
                sqlCom.Parameters.AddWithValue("@GroupID", User.GroupID);
                using (SqlDataReader dr = sqlCom.ExecuteReader())
                {
                    if (dr.Read())
                        if (!dr.IsDBNull(0))
                            groupSecurityXML = dr.GetString(0);
                }
            }

            //parse the group security xml
            SecurityAttributeList groupSecurityList = UserSecurityParser.ParseSecurityXML(groupSecurityXML, false);

            //parse the user's security xml
            SecurityAttributeList userSecurityList = UserSecurityParser.ParseSecurityXML(User.SecurityXML,true);

            //check if the user's security xml contains any security attributes not in the group's
            for (int i = 0; i < groupSecurityList.Count; i++)
            {
                //store the current groupSecurity object
                SecurityAttribute groupSecurityObj = groupSecurityList[i];
                //bool to indicate if the object is contained
                bool objContained = false;

                // Scans the user's attributes for one with the same name as the current group
                // attribute. After the loop, objContained is true only if the scan ended on a name
                // match, because each pass resets it before comparing.
                for (int j = 0; j < userSecurityList.Count; j++)
                {
                    //reset the bool variable to indicate that this is a new search through the user security list
                    objContained = false;

                    //store the current userSecurity object
                    SecurityAttribute userSecurityObj = userSecurityList[j];

                    //if the group and user security attrubute's names are the same
                    if (groupSecurityObj.Name == userSecurityObj.Name)
                    {
                        //signal that this groupSecurityObj is contained in the user security
                        objContained = true;
                        //and that its values are the same
                        if (groupSecurityObj.Value != userSecurityObj.Value)
                            break;
                        else
                        {
                            //if the values are the same then this is a redundant attribute and can be taken out
                            userSecurityList.RemoveAt(j);
                            // The loop stops right after RemoveAt, so the index shift caused by
                            // the removal never reaches a later comparison.
                            break;
                        }
                    }
                }
                //if the attribute is missing in the user's list and its value is on (1), add it with a value of 0
                //because these settings are sent to ERP
                if (!objContained && groupSecurityObj.Value == 1)
                {
                    // Only missing group attributes with value 1 get an explicit 0 override.
                    // Missing attributes whose group value is 0 are left out entirely.
                    SecurityAttribute newMultiAttr = new SecurityAttribute(groupSecurityObj.Name, 0);
                    userSecurityList.Add(newMultiAttr);
                }
            }

            // The trimmed list is serialized back to XML by UserSecurityParser. InsertUser and
            // UpdateUser store this string, not User.SecurityXML as passed in.
            return UserSecurityParser.CreateSecurityXML(userSecurityList);
        }

        //inserts a new record into the Users Table
        public WeltaRia.WebCommon.ReturnCodes InsertUser(UserDataMgt newUser)
        {
            // Inserts one Users row built from newUser, saves it with a SqlDataAdapter, then
            // optionally syncs it to ERP and records the brand assignments. A concurrency or other
            // SystemException during these steps returns a code instead of throwing. A failure
            // after the insert, in ERP sync or brands, still returns an error code even though the
            // row was committed.
            using (SqlConnection SqlConn = GetSqlConnection())
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                // The WHERE 1=0 filter fetches only the Users schema and no data, so the DataSet
                // ends up with an empty table ready for a single new row.
                SqlDataAdapter myUserAdapter = new SqlDataAdapter("SELECT Users.* FROM Users WHERE 1=0", SqlConn);
                SqlCommandBuilder myUserCommandBuilder = new SqlCommandBuilder(myUserAdapter);
                DataSet myDataSet = new DataSet();

                // AddWithKey brings in the primary key and column constraints, which
                // SqlCommandBuilder needs to generate the INSERT used by Update.
                myUserAdapter.MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey;
                myUserAdapter.Fill(myDataSet, "Users");

                // NewRow creates a detached row whose columns take the schema defaults.
                // CopyUserToDataRow then fills the editable fields.
                DataRow myNewRow = myDataSet.Tables[0].NewRow();

                // copy from added user to data row.
                CopyUserToDataRow(newUser, myNewRow);
                // These insert-only columns are not set by CopyUserToDataRow. UpdateUser leaves
                // them untouched on existing rows.
                myNewRow["QuoteHeaderConfig"] = newUser.QuoteHeaderConfigXML;
                myNewRow["bSuperUser"] = newUser.SuperUser;

                // UpdateUserSecurity runs a query on the same open connection. It must finish, and
                // its reader must close, before the adapter Update uses the connection.
                myNewRow["SecurityXML"] = UpdateUserSecurity(newUser, SqlConn);

                myNewRow["userProjects"] = newUser.UserProjects;
                // The message-of-the-day timestamp is set from the local clock only when the user
                // is created.
                myNewRow["LastMsgOfTheDayUpdated"] = DateTime.Now;

                myDataSet.Tables[0].Rows.Add(myNewRow);

                try
                {
                    // Update sends the generated INSERT for the single added row. A failure here
                    // skips the ERP sync and the brand assignment.
                    myUserAdapter.Update(myDataSet, "Users");

                    if (m_oAppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                    {
                        // Rows[0] is the row just inserted, since the table started empty. False
                        // is passed here where UpdateUser passes true, and the plain-text password
                        // goes along with the row.
                        g_RemoteDataAccessSQL.SendUserUpdate(myDataSet.Tables[0].Rows[0], false, newUser.Password);
                    }

                    // Brand links are written after the user row exists. An exception from this
                    // call is still turned into a return code by the catches below.
                    g_RemoteDataAccessSQL.AddUsersToBrands(newUser.UserID, newUser.BrandIDs);
                }
                catch (System.Data.DBConcurrencyException)
                {
                    // The method returns a code instead of throwing, so callers must check the
                    // result to find out whether the user was created.
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }
            }
            return ReturnCodes.Success;
        }

        /// <summary>
        /// Replaces the user's client assignments through one procedure call. The client IDs are
        /// joined with a trailing comma: two clients a and b give "a,b,". An empty list makes no
        /// database call at all and still returns Success.
        /// </summary>
        public WeltaRia.WebCommon.ReturnCodes UpdateUserToClientRelation(UserClientDataList clientList)
        {
            if (clientList.Count > 0)
            {
                using (SqlConnection myConnection = GetSqlConnection())
                using (SqlCommand myCommand = new SqlCommand("dbo.UpdateUserToClientRelation", myConnection))
                {
                    myCommand.CommandType = CommandType.StoredProcedure;
                    myCommand.CommandTimeout = 900;

                    string sClients = "";
                    for (int i = 0; i < clientList.Count; i++)
                    {
                        sClients += clientList[i].ClientID.ToString() + ",";
                    }
                    // The user ID is taken from the first entry, so every entry in clientList is
                    // assumed to belong to that same user.
                    myCommand.Parameters.AddWithValue("@userID", clientList[0].UserID);
                    myCommand.Parameters.AddWithValue("@clientIDs", sClients);

                    myCommand.ExecuteNonQuery();
                }
            }

            return ReturnCodes.Success;
        }

        // Method will remove the specified client.
        public WeltaRia.WebCommon.ReturnCodes DeleteClient(Guid ClientID)
        {
            // Deletes a client in two separate adapter updates: first its UsersToClients rows,
            // then the Clients row. They are not wrapped in a transaction, so a failure in the
            // second step returns an error code with the relations already gone.
            using (SqlConnection SqlConn = GetSqlConnection())
            {
                // Remove any relations this client has with any users.
                SqlDataAdapter myClientAdapter = new SqlDataAdapter("SELECT UsersToClients.* FROM UsersToClients WHERE UsersToClients.clientid = @ClientID", SqlConn);
                myClientAdapter.SelectCommand.Parameters.AddWithValue("@ClientID", ClientID);
                // The command builder derives the DELETE from the key columns of the select, so
                // UsersToClients needs a primary key for this Update to work.
                SqlCommandBuilder myClientCommandBuilder = new SqlCommandBuilder(myClientAdapter);

                DataSet myDataSet = new DataSet();

                myClientAdapter.Fill(myDataSet, "UsersToClients");

                // Delete only marks each row. Nothing reaches the database until the Update call
                // below.
                for (int i = 0; i < myDataSet.Tables[0].Rows.Count; i++)
                {
                    myDataSet.Tables[0].Rows[i].Delete();
                }

                try
                {
                    // If no relations exist, the table is empty and Update sends nothing, so a
                    // client with no users goes straight to the second step.
                    myClientAdapter.Update(myDataSet, "UsersToClients");
                }
                catch (System.Data.DBConcurrencyException)
                {
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }


                // Now remove the client
                myClientAdapter = new SqlDataAdapter("SELECT Clients.ClientID FROM Clients WHERE ClientID = @ClientID", SqlConn);
                // Selecting only ClientID is enough, because the generated DELETE needs nothing
                // but the key.
                myClientAdapter.SelectCommand.Parameters.AddWithValue("@ClientID", ClientID);
                myClientCommandBuilder = new SqlCommandBuilder(myClientAdapter);
                myDataSet = new DataSet();

                myClientAdapter.Fill(myDataSet, "Clients");

                for (int i = 0; i < myDataSet.Tables[0].Rows.Count; i++)
                {
                    myDataSet.Tables[0].Rows[i].Delete();
                }

                try
                {
                    // An unknown ClientID fills no rows, so nothing is deleted and the method
                    // still returns Success.
                    myClientAdapter.Update(myDataSet, "Clients");
                }
                catch (System.Data.DBConcurrencyException)
                {
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }
            }
            return ReturnCodes.Success;
        }

        /// <summary>
        /// Delete the specified User from the table
        /// </summary>
        /// <param name="userID"></param>
        public WeltaRia.WebCommon.ReturnCodes DeleteUser(Guid userID)
        {
            // Removes the user's client links, then the Users row, then, if sync is on, sends the
            // delete to ERP. Each step returns an error code on a concurrency conflict or
            // SystemException, and earlier steps are not undone.
            using (SqlConnection SqlConn = GetSqlConnection())
            {
                //delete all users to clients relations
                SqlDataAdapter myClientAdapter = new SqlDataAdapter("SELECT UsersToClients.* FROM UsersToClients WHERE UsersToClients.userid = @UserID", SqlConn);
                myClientAdapter.SelectCommand.Parameters.AddWithValue("@UserID", userID);
                SqlCommandBuilder myClientCommandBuilder = new SqlCommandBuilder(myClientAdapter);
                DataSet myDataSet = new DataSet();
                myClientAdapter.Fill(myDataSet, "UsersToClients");

                for (int i = 0; i < myDataSet.Tables[0].Rows.Count; i++)
                {
                    myDataSet.Tables[0].Rows[i].Delete();
                }

                try
                {
                    myClientAdapter.Update(myDataSet, "UsersToClients");
                }
                catch (System.Data.DBConcurrencyException)
                {
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }

                //now delete the user from the users table
                myClientAdapter = new SqlDataAdapter("SELECT Users.* FROM Users WHERE Users.userid = @UserID", SqlConn);
                // Users.* is selected so the command builder has the full row, with its key, to
                // build the DELETE.
                myClientAdapter.SelectCommand.Parameters.AddWithValue("@UserID", userID);
                myClientCommandBuilder = new SqlCommandBuilder(myClientAdapter);
                myDataSet = new DataSet();
                myClientAdapter.Fill(myDataSet, "Users");

                for (int i = 0; i < myDataSet.Tables[0].Rows.Count; i++)
                {
                    myDataSet.Tables[0].Rows[i].Delete();
                }

                try
                {
                    // An unknown user ID fills no rows, so Update sends nothing and the method
                    // returns Success.
                    myClientAdapter.Update(myDataSet, "Users");

                    // The ERP delete is sent only after the local delete has succeeded. An
                    // exception from the send is still turned into SystemError, even though the
                    // local row is already gone.
                    if (m_oAppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                    {
                        using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
                        {
                            g_RemoteDataAccessSQL.SendUserDelete(userID);
                        }
                    }
                }
                catch (System.Data.DBConcurrencyException)
                {
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }
             }
            return ReturnCodes.Success;
        }

        // Method will update the specified client.
        public WeltaRia.WebCommon.ReturnCodes UpdateClient(ClientData updateClients)
        {
            // Updates or creates the Clients row, then rewrites the client's companies and
            // preferences, then refreshes the timestamps of users linked to the client. The final
            // return code comes from UpdateUserTimeStamps. A failed client save returns early,
            // before companies or preferences are touched.
            using (SqlConnection SqlConn = GetSqlConnection())
            {
                bool updateClient = false;
                DataRow myClientRow;
                SqlDataAdapter myClientAdapter = new SqlDataAdapter("SELECT Clients.* FROM Clients WHERE Clients.ClientID = @ClientID", SqlConn);
                myClientAdapter.SelectCommand.Parameters.AddWithValue("@ClientID", updateClients.ClientID);
                SqlCommandBuilder myClientCommandBuilder = new SqlCommandBuilder(myClientAdapter);

                DataSet myDataSet = new DataSet();

                myClientAdapter.Fill(myDataSet, "Clients");

                // Upsert: an existing row is edited in place; otherwise a new row is built, keyed
                // by the given ClientID, and added before Update.
                if (myDataSet.Tables[0].Rows.Count > 0)
                {
                    myClientRow = myDataSet.Tables[0].Rows[0];
                    updateClient = true;
                }
                else
                {
                    myClientRow = myDataSet.Tables[0].NewRow();
                    myClientRow["ClientID"] = updateClients.ClientID;
                    updateClient = false;
                }

                // Null and empty strings are both stored as NULL. A client saved with ClientName
                // "" reads back with ClientName left at its default.
                if (updateClients.ClientName != null && updateClients.ClientName.Length > 0)
                    myClientRow["ClientName"] = updateClients.ClientName;
                else
                    myClientRow["ClientName"] = DBNull.Value;

                if (updateClients.BillName != null && updateClients.BillName.Length > 0)
                    myClientRow["BillName"] = updateClients.BillName;
                else
                    myClientRow["BillName"] = DBNull.Value;

                if (updateClients.BillTo != null && updateClients.BillTo.Length > 0)
                    myClientRow["BillTo"] = updateClients.BillTo;
                else
                    myClientRow["BillTo"] = DBNull.Value;

                if (updateClients.BillAddress1 != null && updateClients.BillAddress1.Length > 0)
                    myClientRow["BillAddress1"] = updateClients.BillAddress1;
                else
                    myClientRow["BillAddress1"] = DBNull.Value;

                if (updateClients.BillAddress2 != null && updateClients.BillAddress2.Length > 0)
                    myClientRow["BillAddress2"] = updateClients.BillAddress2;
                else
                    myClientRow["BillAddress2"] = DBNull.Value;

                if (updateClients.BillAddress3 != null && updateClients.BillAddress3.Length > 0)
                    myClientRow["BillAddress3"] = updateClients.BillAddress3;
                else
                    myClientRow["BillAddress3"] = DBNull.Value;

                if (updateClients.BillCity != null && updateClients.BillCity.Length > 0)
                    myClientRow["BillCity"] = updateClients.BillCity;
                else
                    myClientRow["BillCity"] = DBNull.Value;

                if (updateClients.BillState != null && updateClients.BillState.Length > 0)
                    myClientRow["BillState"] = updateClients.BillState;
                else
                    myClientRow["BillState"] = DBNull.Value;

                if (updateClients.BillZip != null && updateClients.BillZip.Length > 0)
                    myClientRow["BillZip"] = updateClients.BillZip;
                else
                    myClientRow["BillZip"] = DBNull.Value;

                if (updateClients.BillCountry != null && updateClients.BillCountry.Length > 0)
                    myClientRow["BillCountry"] = updateClients.BillCountry;
                else
                    myClientRow["BillCountry"] = DBNull.Value;

                if (updateClients.BillPhone != null && updateClients.BillPhone.Length > 0)
                    myClientRow["BillPhone"] = updateClients.BillPhone;
                else
                    myClientRow["BillPhone"] = DBNull.Value;

                if (updateClients.BillFax != null && updateClients.BillFax.Length > 0)
                    myClientRow["BillFax"] = updateClients.BillFax;
                else
                    myClientRow["BillFax"] = DBNull.Value;

                if (updateClients.IntegrationID != null && updateClients.IntegrationID.Length > 0)
                    myClientRow["IntegrationID"] = updateClients.IntegrationID;
                else
                    myClientRow["IntegrationID"] = DBNull.Value;

                if (updateClients.ExtraData != null && updateClients.ExtraData.Length > 0)
                    myClientRow["ExtraData"] = updateClients.ExtraData;
                else
                    myClientRow["ExtraData"] = DBNull.Value;

                // -1 marks "no limit" and is stored as NULL. Any other value, including 0, is
                // stored, so 0 and -1 mean different things.
                if (updateClients.MinMarkupPct != -1)
                    myClientRow["MinMarkupPct"] = updateClients.MinMarkupPct;
                else
                    myClientRow["MinMarkupPct"] = DBNull.Value;

                if (updateClients.MaxMarkupPct != -1)
                    myClientRow["MaxMarkupPct"] = updateClients.MaxMarkupPct;
                else
                    myClientRow["MaxMarkupPct"] = DBNull.Value;

                if (updateClients.MinMarkupAmt != -1)
                    myClientRow["MinMarkupAmt"] = updateClients.MinMarkupAmt;
                else
                    myClientRow["MinMarkupAmt"] = DBNull.Value;

                if (updateClients.MaxMarkupAmt != -1)
                    myClientRow["MaxMarkupAmt"] = updateClients.MaxMarkupAmt;
                else
                    myClientRow["MaxMarkupAmt"] = DBNull.Value;

                // MarkupType is always written. GetClientInfoArray unboxes it with (int), so it
                // round-trips only if the column stays int.
                myClientRow["MarkupType"] = updateClients.MarkupType;

                //this will always be overwritten
                if (updateClients.clientSecurityXML != null && updateClients.clientSecurityXML.Length > 0)
                    myClientRow["clientSecurityXML"] = updateClients.clientSecurityXML;
                else
                    myClientRow["clientSecurityXML"] = DBNull.Value;

                if (updateClients.Comment != null && updateClients.Comment.Length > 0)
                    myClientRow["Comment"] = updateClients.Comment;
                else
                    myClientRow["Comment"] = DBNull.Value;

                if (updateClients.ClientTerms != null && updateClients.ClientTerms.Length > 0)
                    myClientRow["ClientTerms"] = updateClients.ClientTerms;
                else
                    myClientRow["ClientTerms"] = DBNull.Value;

                // The two flags are stored as 0 or 1 integers. GetClientInfoArray reads them back
                // through Convert.ToBoolean.
                myClientRow["CreditHold"] = Convert.ToInt32(updateClients.CreditHold);
                myClientRow["NeedsAttention"] = Convert.ToInt32(updateClients.NeedsAttention);
                myClientRow["CreditLimit"] = updateClients.CreditLimit;
                myClientRow["HasCreditLimit"] = updateClients.ClientHasCreditLimit;
                myClientRow["ProductionPriority"] = updateClients.ProductionPriority;
                if (updateClients.Email != null && updateClients.Email.Length > 0)
                    myClientRow["Email"] = updateClients.Email;
                else                    
                    myClientRow["Email"] = DBNull.Value;                    

                // DealerClientType and CreditCardType are narrowed to Int16. A value above 32767
                // throws OverflowException before any database work.
                myClientRow["DealerClientType"] = Convert.ToInt16(updateClients.DealerClientType);
                
                myClientRow["CreditCardType"] = Convert.ToInt16(updateClients.CreditCardType);

                // The Base64 text produced by GetClientInfoArray is decoded back to bytes here.
                // Text that is not valid Base64 throws FormatException, which the catches below do
                // not cover because it happens before the try.
                if (updateClients.CreditCardNumber != null && updateClients.CreditCardNumber.Length > 0)
                    myClientRow["CreditCardNumberEnc"] = Convert.FromBase64String(updateClients.CreditCardNumber);
                else
                    myClientRow["CreditCardNumberEnc"] = DBNull.Value;

                if (updateClients.CreditCardExpirationDate != null && updateClients.CreditCardExpirationDate.Length > 0)
                    myClientRow["CreditCardExpirationDate"] = updateClients.CreditCardExpirationDate;
                else
                    myClientRow["CreditCardExpirationDate"] = DBNull.Value;

                if (!string.IsNullOrEmpty(updateClients.CreditCardNameOnCard))
                    myClientRow["CreditCardNameOnCard"] = updateClients.CreditCardNameOnCard;
                else
                    myClientRow["CreditCardNameOnCard"] = DBNull.Value;

                if (!string.IsNullOrEmpty(updateClients.CreditCardStreetAddress))
                    myClientRow["CreditCardStreetAddress"] = updateClients.CreditCardStreetAddress;
                else
                    myClientRow["CreditCardStreetAddress"] = DBNull.Value;

                if (!string.IsNullOrEmpty(updateClients.CreditCardZipCode))
                    myClientRow["CreditCardZipCode"] = updateClients.CreditCardZipCode;
                else
                    myClientRow["CreditCardZipCode"] = DBNull.Value;

                myClientRow["EnableAutoGenerateSentQuoteXMLFile"] = updateClients.EnableAutoGenerateSentQuoteXMLFile;

                // Only a newly built row is added. An existing row is already in the table and is
                // marked Modified by the assignments above.
                if (updateClient == false)
                {
                    myDataSet.Tables[0].Rows.Add(myClientRow);
                }

                try
                {
                    // After a successful save, SaveCompanies deletes and reinserts the companies
                    // and UpdateClientPreferences rewrites the preferences. The order matters, as
                    // the existing comment below notes, because the preferences step deletes and
                    // re-inserts rows.
                    myClientAdapter.Update(myDataSet, "Clients");
                }
                catch (System.Data.DBConcurrencyException)
                {
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }

                //deal with company list
                SaveCompanies(updateClients.ClientID, updateClients.Company);

                //deal with serialized preferences - do not move this method since it deletes and re-inserts the rows
                UpdateClientPreferences(updateClients.ClientID, updateClients.SerializedQuotingPreferences);
            }
            // Trigger a pricing update notification for all the users associated with the client.
            return UpdateUserTimeStamps(updateClients.ClientID);
        }

        /// <summary>
        /// Method is used to fully remove a client from a user.
        /// </summary>
        /// <param name="deleteUserClient"></param>
        /// <returns></returns>
        public WeltaRia.WebCommon.ReturnCodes RemoveAllUserToClientRelation(UserDataMgt deleteUserClient)
        {
            // Deletes every client link of the user through one procedure. It returns Success
            // unless the call throws, and the exception then propagates to the caller.
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.RemoveAllUserToClientRelation", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@userID", deleteUserClient.UserID);

                myCommand.ExecuteNonQuery();
            }

            return ReturnCodes.Success;
        }


        /// <summary>
        /// Updates an existing Users row from updateUser, then syncs to ERP, then replaces the
        /// brand, sales rep and supported-user links. It returns ItemNotFound when no row matches,
        /// and an error code if the row update or a later step throws. On success the result is
        /// whatever UpdateUsersToSalesRep returns.
        /// </summary>
        public WeltaRia.WebCommon.ReturnCodes UpdateUser(UserDataMgt updateUser)
        {
            // ItemNotFound is only the starting value. It is replaced by the sales rep result on
            // success, or returned early when the select finds no row.
            WeltaRia.WebCommon.ReturnCodes returnCode = ReturnCodes.ItemNotFound;
            using (SqlConnection SqlConn = GetSqlConnection())
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                SqlDataAdapter myAdapter = new SqlDataAdapter("SELECT Users.* FROM Users WHERE Users.userid = @UserID", SqlConn);
                myAdapter.SelectCommand.Parameters.AddWithValue("@UserID", updateUser.UserID);
                SqlCommandBuilder myCommandBuilder = new SqlCommandBuilder(myAdapter);

                DataSet myDataSet = new DataSet();

                myAdapter.Fill(myDataSet, "Users");

                // This early return happens before any write, so nothing is changed for an unknown
                // user.
                if (myDataSet.Tables[0].Rows.Count == 0)
                    return ReturnCodes.ItemNotFound;

                // copy changes to user into the DataRow of existing row.
                CopyUserToDataRow(updateUser, myDataSet.Tables[0].Rows[0]);

                // Security XML is stored relative to the user's group. A group change in
                // updateUser is reflected here, since the group ID comes from updateUser.
                myDataSet.Tables[0].Rows[0]["SecurityXML"] = UpdateUserSecurity(updateUser, SqlConn);

                myDataSet.Tables[0].Rows[0]["Status"] = updateUser.UserStatus;
                // -1 means "no default" for both default IDs and is stored as NULL. GetUserInfo
                // leaves the property at its default when it reads NULL.
                if (updateUser.WindowStoreDefaultID == -1)
                    myDataSet.Tables[0].Rows[0]["WindowStoreDefaultID"] = DBNull.Value;
                else
                    myDataSet.Tables[0].Rows[0]["WindowStoreDefaultID"] = updateUser.WindowStoreDefaultID;

                if (updateUser.BusinessSegmentDefaultID == -1)
                    myDataSet.Tables[0].Rows[0]["BusinessSegmentDefaultID"] = DBNull.Value;
                else
                    myDataSet.Tables[0].Rows[0]["BusinessSegmentDefaultID"] = updateUser.BusinessSegmentDefaultID;

                try
                {
                    // If another writer changed the row since Fill, the generated UPDATE matches
                    // no row and DBConcurrencyException gives ConcurrencyViolation.
                    myAdapter.Update(myDataSet, "Users");

                    if (m_oAppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                    {
                        // True is passed here where InsertUser passes false, and the password text
                        // goes along with the updated row.
                        g_RemoteDataAccessSQL.SendUserUpdate(myDataSet.Tables[0].Rows[0], true, updateUser.Password);
                    }

                    // The link tables are rewritten in this order: brands, then sales reps, then
                    // supported users. An exception in any of them leaves the earlier ones saved
                    // and returns SystemError.
                    g_RemoteDataAccessSQL.AddUsersToBrands(updateUser.UserID, updateUser.BrandIDs);

                    /* Add Salesrep for user.*/
                    returnCode = UpdateUsersToSalesRep(updateUser.UserID, updateUser.SalesRepIDs);
                    //save supported users
                    SaveSupportedUsersForUser(updateUser.SupportedUsers, updateUser.UserID);
                }
                catch (System.Data.DBConcurrencyException)
                {
                    return ReturnCodes.ConcurrencyViolation;
                }
                catch (SystemException)
                {
                    return ReturnCodes.SystemError;
                }
            }
            // Reached only when every step succeeded, so this is the code from
            // UpdateUsersToSalesRep.
            return returnCode;
        }

        /// <summary>
        /// Updates the user's own contact details.
        /// </summary>
        /// <param name="updateUser"></param>
        /// <returns></returns>
        public WeltaRia.WebCommon.ReturnCodes UpdateSelf(UserDataMgt updateUser)
        {

            // Writes only contact fields, the full name and the last-update time, through the
            // UpdateSelf procedure. Group, security and password are untouched. It always returns
            // Success unless the call throws.
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.UpdateSelf", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@userID", updateUser.UserID);                
                myCommand.Parameters.AddWithValue("@lastUpdate", updateUser.LastUpdate);    
                myCommand.Parameters.AddWithValue("@email", updateUser.Email);
                myCommand.Parameters.AddWithValue("@firstName", updateUser.FirstName);
                myCommand.Parameters.AddWithValue("@lastName", updateUser.LastName);
                myCommand.Parameters.AddWithValue("@phone", updateUser.Phone);
                myCommand.Parameters.AddWithValue("@fax", updateUser.Fax);
                myCommand.Parameters.AddWithValue("@address1", updateUser.Address1);
                myCommand.Parameters.AddWithValue("@address2", updateUser.Address2);
                myCommand.Parameters.AddWithValue("@city", updateUser.City);
                myCommand.Parameters.AddWithValue("@state", updateUser.State);
                myCommand.Parameters.AddWithValue("@zipCode", updateUser.Zipcode);                
                myCommand.Parameters.AddWithValue("@fullName", updateUser.FullName);
                myCommand.Parameters.AddWithValue("@CellPhone", updateUser.CellPhoneNumber);

                myCommand.ExecuteNonQuery();
            }

            return ReturnCodes.Success;
        }

        /// <summary>
        /// Stores the cache options, handed over as Base64 text, as binary for the user and machine
        /// pair. Invalid Base64 throws FormatException before the procedure runs. Otherwise the
        /// method returns Success unless the call throws.
        /// </summary>
        public WeltaRia.WebCommon.ReturnCodes UpdateUserCacheOptions(Guid UserID, Guid MachineID, string sZippedCacheSerialization)
        {
            ReturnCodes returnCode = ReturnCodes.Success;

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("UpdateUserCacheOptions", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@UserID", UserID);
                myCommand.Parameters.AddWithValue("@MachineID", MachineID);
                myCommand.Parameters.AddWithValue("@ZippedCacheSerialization", Convert.FromBase64String(sZippedCacheSerialization));

                myCommand.ExecuteNonQuery();
            }

            return returnCode;
        }
        /// <summary>
        /// Reverse of UpdateUserCacheOptions: reads the stored bytes and returns them as Base64. It
        /// returns an empty string when there is no row or the column is NULL, so callers cannot
        /// tell those two cases apart.
        /// </summary>
        public string GetUserCacheOptions(Guid UserID, Guid MachineID)
        {
            string sss = string.Empty;
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("GetUserCacheOptions", myConnection))
            {

                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@UserID", UserID);
                myCommand.Parameters.AddWithValue("@MachineID", MachineID);

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    if (myDataReader.Read())
                        if (myDataReader["CacheOptionsComp"] != System.DBNull.Value)
                            sss = Convert.ToBase64String((byte[])myDataReader["CacheOptionsComp"]);
                }
            }
            return sss;
        }

        /// <summary>
        /// Appends every SalesRepID that the procedure returns to userobj.SalesRepIDs. The list
        /// must already exist, and entries already in it are kept, so calling this twice on the
        /// same object duplicates the IDs.
        /// </summary>
        private void GetUsersToSalesRepInfo(UserDataMgt userobj)
        {
            using (SqlConnection myConnection = GetSqlConnection())
            {
                using (SqlCommand myCommand = new SqlCommand("dbo.GetUsersToSalesRepInfo", myConnection))
                {
                    myCommand.CommandType = CommandType.StoredProcedure;
                    // The ID is passed as its string form. SQL Server converts it back if the
                    // procedure parameter is a uniqueidentifier.
                    myCommand.Parameters.AddWithValue("@UserID", userobj.UserID.ToString());

                    using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                    {
                        while (myDataReader.Read())
                            userobj.SalesRepIDs.Add((Guid)myDataReader["SalesRepID"]);
                        myDataReader.Close();
                    }
                }
            }
        }

        // Method will update the UserToRemoting server lookup table with their preferred server
        public ReturnCodes UpdateUserRemotingOptions(Guid UserID, int RemoteServerID)
        {
            // ItemNotFound is never what comes back. A failed call throws out of the method, and a
            // completed call sets Success.
            ReturnCodes returnCode =ReturnCodes.ItemNotFound;
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.UpdateUserRemotingOptions", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@userID", UserID);
                myCommand.Parameters.AddWithValue("@remoteServerID", RemoteServerID);

                myCommand.ExecuteNonQuery();
                returnCode = ReturnCodes.Success;
            }
            return returnCode;
        }

        // Method returns the list of Clients that are allowed to be viewed or modified by the given userID
        public UserClientDataList GetClientListForUser(Guid userID, bool isManufacturer)
        {            
            // Returns the clients visible to the user, and the procedure output has two shapes
            // depending on isManufacturer. The display name is the client name with " - number"
            // appended when a number exists, so "Acme" with number "042" shows as "Acme - 042".
            UserClientDataList UserClients;

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetClientListForUser", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@userID", userID);
                myCommand.Parameters.AddWithValue("@isManufacturer", isManufacturer);

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    UserClients = new UserClientDataList();
                    UserClientData UserClient = new UserClientData();
                    while (myDataReader.Read())
                    {
                        UserClient = new UserClientData();

                        if (isManufacturer)
                        {
                            // For manufacturers the rows carry no user column, so every entry is
                            // stamped with the requested userID.
                            UserClient.UserID = userID;
                            UserClient.ClientID = myDataReader.GetGuid(0);
                            //select user id, clientmast.clientid, clientname, clientnumber
                            if (!myDataReader.IsDBNull(1)) UserClient.clientName = myDataReader.GetString(1);
                            // Column 3 is appended only if non-null. If column 1 is NULL but 3 is
                            // not, clientName starts with " - ".
                            if (!myDataReader.IsDBNull(3)) UserClient.clientName += " - " + myDataReader.GetString(3);
                            // Manufacturers get a fixed empty security element instead of
                            // per-client settings from the database.
                            UserClient.SecurityXML = "<ZALDETIASecurity />";
                        }
                        else
                        {
                            // The non-manufacturer shape requires non-null user ID, client ID,
                            // name and security XML. Any NULL there throws, because only
                            // ClientNumber is checked.
                            UserClient.UserID = myDataReader.GetGuid(0);
                            UserClient.ClientID = myDataReader.GetGuid(1);
                            //select userstoclients.userid, userstoclients.clientid, clientmast.clientname, userstoclients.ClientNumber
                            UserClient.clientName = myDataReader.GetString(2);
                            if (myDataReader["ClientNumber"] != System.DBNull.Value) UserClient.clientName += " - " + (string)myDataReader["ClientNumber"];
                            UserClient.SecurityXML = myDataReader.GetString(3);
                        }
                        // Missing flags default to false, and FulfillmentType defaults to 0, so
                        // every entry has definite values for these three.
                        if (myDataReader["NeedsAttention"] != System.DBNull.Value) UserClient.NeedsAttention = Convert.ToBoolean(myDataReader["NeedsAttention"]);
                        else UserClient.NeedsAttention = false;
                        // Any non-zero Status is taken to mean inactive. The user queries
                        // elsewhere treat Status 1 specifically as the excluded value.
                        if (myDataReader["Status"] != System.DBNull.Value) UserClient.IsInactive = Convert.ToBoolean(myDataReader["Status"]);
                        else UserClient.IsInactive = false;                        
                        if (myDataReader["FulfillmentType"] != System.DBNull.Value) UserClient.FulfillmentType = Convert.ToInt16(myDataReader["FulfillmentType"]);
                        else UserClient.FulfillmentType = 0;

                        UserClients.Add(UserClient);
                    }
                    myDataReader.Close();
                }
            }
            return UserClients;
        }

        // Method returns the list of users that this userID is allowed access to
        public UserDataMgtList GetUsersAssociatedWith(Guid userID, bool isManufacturer)
        {
            // Convenience overload with no filters: null patterns, no group, and inactive users
            // included.
            return GetUsersAssociatedWith(userID, isManufacturer, null, null, Guid.Empty, false);
        }

        // Method returns the list of users that this userID is allowed access to
        public UserDataMgtList GetUsersAssociatedWith(Guid userID, bool isManufacturer, string UserNamePattern, string FullNamePattern, Guid GroupID, bool ActiveOnly)
        {
            // Returns users other than userID whose group security level is at or below the
            // caller's. Manufacturers see all such users. Others see only users who share at least
            // one client with the caller, optionally limited to the caller's two-step companies
            // and to the same dealer prefix. Optional filters on name pattern, full name pattern,
            // group and active status are appended, and the query is built as text.
            UserDataMgtList Users = new UserDataMgtList();
            // When the database is I18N-enabled, the pattern parameters are NVarChar, so non-Latin
            // characters in a search pattern match properly. Otherwise VarChar is used.
            SqlDbType patternType = WeltaRia.DetermineI18NStatus.I18NEnabled(m_sDBConnection) ? SqlDbType.NVarChar : SqlDbType.VarChar;

            // The manufacturer query joins Users to Groups only, with no client join, and compares
            // each group's level with the caller's own group level found through a nested
            // subquery.
            const string manufacturerUserRetrievalSql =
                @"SELECT Users.userid, Users.UserName, Users.userFirstName, Users.userLastName, Users.CompanyName, Groups.groupSecurityLevel, Users.Status ,Users.Salt, Users.HashedPassword ,Users.Manufacturer, Users.RemoteSQLServerID 
                      FROM Users WITH (NOLOCK) 
                        INNER JOIN Groups WITH (NOLOCK) ON Users.GroupId = Groups.groupId 
                      WHERE Users.userid <> @UserID 
                        AND Groups.groupSecurityLevel <= (SELECT Groups.groupSecurityLevel 
                                                          FROM Groups WITH (NOLOCK) 
                                                          WHERE Groups.groupId = (SELECT GroupId 
                                                                                 FROM Users WITH (NOLOCK) 
                                                                                 WHERE Users.userid = @UserID)) ";
            // {0} is replaced by the comma-separated ID list from GetTwoStepCompanyIDsForSQL.
            // Candidate users must belong to one of those two-step companies as well as share a
            // client with the caller. DISTINCT removes the duplicates that several shared clients
            // would produce.
            const string userRetrievalSqlWithTwoStepCompaniesFormat =
                @"SELECT DISTINCT UTC.userid, UTC.UserName, UTC.userFirstName, UTC.userLastName, UTC.CompanyName, UTC.groupSecurityLevel, UTC.GroupID, UTC.Status ,UTC.Salt, UTC.HashedPassword ,UTC.Manufacturer, UTC.RemoteSQLServerID 
                    FROM 
                    (SELECT UG.*, UsersToClients.ClientID 
                        FROM 
                        (SELECT Users.*, Groups.groupSecurityLevel 
                            FROM Users WITH (NOLOCK) 
                            INNER JOIN Groups WITH (NOLOCK) ON Users.GroupId = Groups.groupId 
                            INNER JOIN UsersToTwoStepCompanies ON UsersToTwoStepCompanies.UserID = Users.UserID AND UsersToTwoStepCompanies.TwoStepCompanyID IN({0})) AS UG 
                        INNER JOIN UsersToClients WITH (NOLOCK) ON UG.userid = UsersToClients.userid) AS UTC 
                    INNER JOIN 
                    (SELECT Clients.ClientID, UsersToClients.userid, Clients.ClientName 
                        FROM Clients WITH (NOLOCK) 
                        INNER JOIN UsersToClients WITH (NOLOCK) ON Clients.ClientID = UsersToClients.ClientID 
                        WHERE (userid = @UserID)) AS UTC2 ON UTC.ClientID = UTC2.ClientID 
                    WHERE UTC.userid <> @UserID 
                    AND UTC.groupSecurityLevel <= (SELECT Groups.groupSecurityLevel 
                                                    FROM Groups WITH (NOLOCK) 
                                                    WHERE Groups.groupId = (SELECT GroupId 
                                                                            FROM Users WITH (NOLOCK) 
                                                                            WHERE Users.userid = @UserID)) ";
            // Same as the two-step form but without the UsersToTwoStepCompanies join. Any user
            // sharing a client with the caller qualifies, subject to the group level rule.
            const string userRetrievalSql =
                @"SELECT DISTINCT UTC.userid, UTC.UserName, UTC.userFirstName, UTC.userLastName, UTC.CompanyName, UTC.groupSecurityLevel, UTC.GroupID, UTC.Status ,UTC.Salt, UTC.HashedPassword ,UTC.Manufacturer, UTC.RemoteSQLServerID 
                    FROM 
                    (SELECT UG.*, UsersToClients.ClientID 
                        FROM (SELECT Users.*, Groups.groupSecurityLevel 
                            FROM Users WITH (NOLOCK) 
                            INNER JOIN Groups WITH (NOLOCK) ON Users.GroupId = Groups.groupId) AS UG 
                        INNER JOIN UsersToClients WITH (NOLOCK) ON UG.userid = UsersToClients.userid) AS UTC 
                    INNER JOIN 
                    (SELECT Clients.ClientID, UsersToClients.userid, Clients.ClientName 
                        FROM Clients WITH (NOLOCK) 
                        INNER JOIN UsersToClients WITH (NOLOCK) ON Clients.ClientID = UsersToClients.ClientID 
                        WHERE (userid = @UserID)) AS UTC2 ON UTC.ClientID = UTC2.ClientID 
                    WHERE UTC.userid <> @UserID 
                    AND UTC.groupSecurityLevel <= (SELECT Groups.groupSecurityLevel 
                                                    FROM Groups WITH (NOLOCK) 
                                                    WHERE Groups.groupId = (SELECT GroupId 
                                                                            FROM Users WITH (NOLOCK) 
                                                                            WHERE Users.userid = @UserID)) ";

            using (SqlConnection myConnection = GetSqlConnection())
            {
                //get the two step companies for this user - keep this to 1 call
                UserToTwoStepCompanyList twoStepCompanies = this.GetTwoStepCompaniesForUser(userID);

                // Null patterns become empty strings so the helper below always gets a string. An
                // empty result from the helper means the filter is left out.
                UserNamePattern = UserNamePattern ?? "";
                FullNamePattern = FullNamePattern ?? "";

                string sUserNamePattern = SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(UserNamePattern);
                string sFullNamePattern = SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(FullNamePattern);
                StringBuilder sb = new StringBuilder();
                bool useDealerPrefix = false;

                if (isManufacturer)
                {
                    sb.Append(manufacturerUserRetrievalSql);
                    // Each filter is appended to the SQL only when its value is present. The same
                    // conditions decide below whether the matching parameter is added, so SQL text
                    // and parameters always agree.
                    if (sUserNamePattern != null && sUserNamePattern.Length > 0)
                    {
                        sb.Append(" AND Users.UserName LIKE @UserNamePattern ");
                    }
                    if (sFullNamePattern != null && sFullNamePattern.Length > 0)
                    {                        
                        // The full name filter matches "First Last" with NULL parts turned into
                        // empty strings. A user with only a last name "Smith" is matched against "
                        // Smith".
                        sb.Append(" AND ISNULL(Users.UserFirstName, '') + ' ' + ISNULL(Users.UserLastName,'') LIKE @FullNamePattern ");
                    }
                    if (GroupID != Guid.Empty)
                    {
                        sb.Append(" AND Users.GroupID = @GroupID ");
                    }
                    if (ActiveOnly)
                    {
                        // Active means Status is anything other than 1, including NULL.
                        sb.Append(" AND (Status <> 1 OR Status Is NULL)");                        
                    }
                    sb.Append(" ORDER BY Users.UserName");

                }
                else
                {
                   if (twoStepCompanies.Count > 0)
                    {
                        string twoStepCompanyIDs = twoStepCompanies.GetTwoStepCompanyIDsForSQL(DataProviderType.MSSQLServer);
                        sb.AppendFormat(userRetrievalSqlWithTwoStepCompaniesFormat, twoStepCompanyIDs);
                    }
                    else
                    {
                        sb.Append(userRetrievalSql);
                    }

                    // EnableDealerPrefix is the prefix length. With 3 and a caller named
                    // "ABCjohn", the filter becomes UserName LIKE 'ABC%', so only users whose
                    // names start with ABC are returned.
                    if (m_oAppConfig.EnableDealerPrefix > 0)
                    {
                        // restrict to users whose user name starts with the same dealer prefix
                        useDealerPrefix = true;
                        sb.Append("AND UTC.UserName LIKE LEFT((SELECT Users.UserName FROM Users WHERE Users.UserID = @UserID), @DealerPrefixLength) + '%'");
                    }
                    if (sUserNamePattern != null && sUserNamePattern.Length > 0)
                    {
                        sb.Append(" AND UTC.UserName LIKE @UserNamePattern ");
                    }
                    if (sFullNamePattern != null && sFullNamePattern.Length > 0)
                    {
                        sb.Append(" AND ISNULL(UTC.UserFirstName,'') + ' ' + ISNULL(UTC.UserLastName,'') LIKE @FullNamePattern ");
                    }
                    if (GroupID != Guid.Empty)
                    {
                        sb.Append(" AND UTC.GroupID = @GroupID ");
                    }
                    if (ActiveOnly)
                    {
                        sb.Append(" AND (Status <> 1 OR Status Is NULL) ");
                    }
                    // The manufacturer query is sorted by Users.UserName and this one by the
                    // UserName column of the outer selection.
                    sb.Append("ORDER BY UserName");
                }

                using (SqlCommand myCommand = new SqlCommand(sb.ToString(), myConnection))
                {
                    myCommand.CommandType = CommandType.Text;
                    myCommand.CommandTimeout = 900;
                    myCommand.Parameters.AddWithValue("@UserID", userID);
                    // The pattern parameters use the I18N-dependent type chosen above, instead of
                    // AddWithValue's inferred NVarChar.
                    if (sUserNamePattern != null && sUserNamePattern.Length > 0)
                        myCommand.Parameters.Add("@UserNamePattern", patternType).Value = sUserNamePattern;
                    if (sFullNamePattern != null && sFullNamePattern.Length > 0)
                        myCommand.Parameters.Add("@FullNamePattern", patternType).Value = sFullNamePattern;
                    if (GroupID != Guid.Empty)
                        myCommand.Parameters.AddWithValue("@GroupID", GroupID);
                    if (useDealerPrefix)
                        myCommand.Parameters.AddWithValue("@DealerPrefixLength", m_oAppConfig.EnableDealerPrefix);

                    using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                    {

                        while (myDataReader.Read())
                        {
                            UserDataMgt User = new UserDataMgt();

                            if (!myDataReader.IsDBNull(0)) User.UserID = myDataReader.GetGuid(0);
                            if (!myDataReader.IsDBNull(1)) User.UserName = myDataReader.GetString(1);
                            if (!myDataReader.IsDBNull(2)) User.FirstName = myDataReader.GetString(2);
                            if (!myDataReader.IsDBNull(3)) User.LastName = myDataReader.GetString(3);
                            if (!myDataReader.IsDBNull(4)) User.CompanyName = myDataReader.GetString(4);
                            // The (int)(byte) unbox requires Status to come back as tinyint. Any
                            // other integer type throws InvalidCastException.
                            if (myDataReader["Status"] != System.DBNull.Value) User.UserStatus = (int)(byte)myDataReader["Status"];
                            if (myDataReader["Salt"] != System.DBNull.Value) User.Salt = (byte[])myDataReader["Salt"];
                            if (myDataReader["HashedPassword"] != System.DBNull.Value) User.HashedPassword = (byte[])myDataReader["HashedPassword"];
                            if (myDataReader["Manufacturer"] != System.DBNull.Value) User.Manufacturer = Convert.ToBoolean(myDataReader["Manufacturer"]);
                            // Only the columns the queries select are mapped. The rest of each
                            // UserDataMgt stays at its defaults, so these entries are summaries,
                            // not full profiles.
                            if (myDataReader["RemoteSQLServerID"] != System.DBNull.Value) User.RemoteServerID = Convert.ToInt32(myDataReader["RemoteSQLServerID"]);

                            Users.Add(User);
                        }
                        myDataReader.Close();
                    }
                }
            }
            return Users;
        }
        #endregion


        // Get companies to which users have access based on the ClientID
        // If client is a manufacturer return entire list otherwise make list service specific
        public TwoStepCompanyDataList GetCompanyCorrespondingToList(Guid ClientID, bool isManufacturer)
        {
            // Lists the two-step companies for a client as ID and name only, and stamps each with
            // the requested ClientID. The isManufacturer flag is not passed to the procedure.
            TwoStepCompanyDataList CompanyProfileArray = new TwoStepCompanyDataList();

            using (SqlConnection sqlConnection = GetSqlConnection())
            using (SqlCommand sqlCommand = new SqlCommand("dbo.GetCompanyCorrespondingToList", sqlConnection))
            {
                sqlCommand.CommandType = CommandType.StoredProcedure;
                sqlCommand.Parameters.AddWithValue("@clientID", ClientID);

                using (SqlDataReader myDataReader = sqlCommand.ExecuteReader())
                {
                    while (myDataReader.Read())
                    {
                        TwoStepCompanyData twoStepCompanyData = new TwoStepCompanyData();
                        // Company ID and name are read without NULL checks, so the procedure must
                        // return both as non-null.
                        twoStepCompanyData.CompanyID = myDataReader.GetGuid(0);
                        twoStepCompanyData.CompanyName = myDataReader.GetString(1);
                        twoStepCompanyData.ClientID = ClientID;

                        CompanyProfileArray.Add(twoStepCompanyData);
                    }
                    myDataReader.Close();
                }
            }
            return CompanyProfileArray;
        }

        // Method returns a list of SalesRep objects corresponding to a list of ClientIDs.
        // This method is manufacturer aware.
        public SalesRepList GetSalesRepCorrespondingToList(Guid[] clients, bool Manufacturer)
        {
            // Returns the sales reps for the given clients, or for a manufacturer, through one
            // procedure call. When there are no clients and the caller is not a manufacturer, the
            // procedure is not called and the list is empty. The clients array must be non-null
            // because its Length is read.
            SalesRepList SalesRepProfileArray = new SalesRepList();
            using (SqlConnection sqlConnection = GetSqlConnection())
            {
                if (clients.Length > 0 || Manufacturer)
                {
                    string storedProc = "dbo.GetSalesRepCorrespondingToList";
                    string clientlist = "";

                    using (SqlCommand sqlCommand = new SqlCommand(storedProc, sqlConnection))
                    {
                        sqlCommand.CommandType = CommandType.StoredProcedure;

                        sqlCommand.Parameters.AddWithValue("@manufacturer", Manufacturer);
                        // Manufacturers send an empty client list. Others send the IDs joined with
                        // a trailing comma: two clients a and b give "a,b,".
                        if (!Manufacturer)
                        {
                            for (int i = 0; i < clients.Length; i++)
                            {
                                clientlist += clients[i].ToString() + ",";
                            }
                        }
                        sqlCommand.Parameters.AddWithValue("@clientIDList", clientlist);

                        using (SqlDataReader myDataReader = sqlCommand.ExecuteReader())
                        {
                            while (myDataReader.Read())
                            {
                                SalesRep SalesRep = new SalesRep();

                                // Each column is checked for NULL, so a missing value leaves the
                                // SalesRep default in place.
                                if (myDataReader["SalesRepID"] != System.DBNull.Value)
                                    SalesRep.SalesRepID = (System.Guid)myDataReader["SalesRepID"];
                                if (myDataReader["SalesRepCode"] != System.DBNull.Value)
                                    SalesRep.SalesRepCode = Convert.ToString(myDataReader["SalesRepCode"]);
                                if (myDataReader["RepName"] != System.DBNull.Value)
                                    SalesRep.RepName = Convert.ToString(myDataReader["RepName"]);
                                if (myDataReader["Notes"] != System.DBNull.Value)
                                    SalesRep.Notes = Convert.ToString(myDataReader["Notes"]);
                                if (myDataReader["UserID"] != System.DBNull.Value)
                                    SalesRep.UserID = (System.Guid)myDataReader["UserID"];
                                // Active is returned as text, so a bit column reaches callers as
                                // "True" or "False".
                                if (myDataReader["Active"] != System.DBNull.Value)
                                    SalesRep.Active = myDataReader["Active"].ToString();
                                if (myDataReader["IntegrationID"] != System.DBNull.Value)
                                    SalesRep.IntegrationID = myDataReader["IntegrationID"].ToString();

                                SalesRepProfileArray.Add(SalesRep);
                            }
                            myDataReader.Close();
                        }
                    }
                }
            }

            return SalesRepProfileArray;
        }

        // Get list of clients that are associated with the clientID
        public ClientDataList GetClientsAssociatedWithList(Guid clientID, bool isManufacturer)
        {
            // Returns a light ClientData (ID, name, integration ID, attention flag, credit balance
            // and status) for each client the procedure links to clientID. Other ClientData fields
            // stay at their defaults.
            ClientDataList ClientArray;
            ClientData Client = new ClientData();


            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetClientsAssociatedWithList", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@clientID", clientID);
                myCommand.Parameters.AddWithValue("@isManufacturer", isManufacturer);

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    ClientArray = new ClientDataList();
                    while (myDataReader.Read())
                    {
                        Client = new ClientData();
                        if (myDataReader["ClientID"] != System.DBNull.Value) Client.ClientID = (Guid)myDataReader["ClientID"];
                        if (myDataReader["ClientName"] != System.DBNull.Value) Client.ClientName = (string)myDataReader["ClientName"];
                        if (myDataReader["IntegrationID"] != System.DBNull.Value) Client.IntegrationID = (string)myDataReader["IntegrationID"];
                        if (myDataReader["NeedsAttention"] != System.DBNull.Value) Client.NeedsAttention = Convert.ToBoolean(myDataReader["NeedsAttention"]);
                        if (myDataReader["CreditBalance"] != System.DBNull.Value) Client.CreditBalance = Convert.ToDouble(myDataReader["CreditBalance"]);
                        if (myDataReader["Status"] != System.DBNull.Value) Client.Status = Convert.ToInt32(myDataReader["Status"]);
                        ClientArray.Add(Client);
                    }
                    myDataReader.Close();
                }
            }
            return ClientArray;
        }

        // Get list of client that are associated with the userID
        public ClientDataList GetClientsAssociatedWithList(Guid UserID, bool isManufacturer, string ClientNamePattern, string ClientNumberPattern)
        {
            // Pattern-filtered variant keyed by user. Null patterns become empty, and an empty
            // helper result turns that pattern off through the Use flags, so with no patterns
            // every client visible to the user is returned.
            ClientDataList ClientArray;
            ClientData Client = new ClientData();

            ClientNamePattern = ClientNamePattern ?? "";
            ClientNumberPattern = ClientNumberPattern ?? "";

            string sClientNamePattern = SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(ClientNamePattern);
            string sClientNumberPattern = SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(ClientNumberPattern);

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetClientsAssociatedWithListPattern", myConnection))
            {
                bool useClientNamePattern = true;
                bool useClientNumberPattern = true;

                myCommand.CommandType = CommandType.StoredProcedure;
                // The pattern text, its length and an on/off flag are all passed. The procedure
                // gets every parameter on every call, whether or not the pattern is used.
                if (sClientNamePattern.Length == 0 ) useClientNamePattern = false;
                if (sClientNumberPattern.Length == 0 ) useClientNumberPattern = false;
                myCommand.Parameters.AddWithValue("@UserID", UserID);
                myCommand.Parameters.AddWithValue("@IsManufacturer", isManufacturer);
                myCommand.Parameters.AddWithValue("@ClientNamePattern", sClientNamePattern);
                myCommand.Parameters.AddWithValue("@ClientNamePatternLength", sClientNamePattern.Length);          
                myCommand.Parameters.AddWithValue("@ClientNumberPattern", sClientNumberPattern);
                myCommand.Parameters.AddWithValue("@ClientNumberPatternLength", sClientNumberPattern.Length);           
                myCommand.Parameters.AddWithValue("@UseClientNamePattern", useClientNamePattern);
                myCommand.Parameters.AddWithValue("@UseClientNumberPattern", useClientNumberPattern);

                myCommand.CommandTimeout = 900;

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    // Same light mapping as the other overload, with no companies or preferences
                    // loaded.
                    ClientArray = new ClientDataList();
                    while (myDataReader.Read())
                    {
                        Client = new ClientData();
                        if (myDataReader["ClientID"] != System.DBNull.Value) Client.ClientID = (Guid)myDataReader["ClientID"];
                        if (myDataReader["ClientName"] != System.DBNull.Value) Client.ClientName = (string)myDataReader["ClientName"];
                        if (myDataReader["IntegrationID"] != System.DBNull.Value) Client.IntegrationID = (string)myDataReader["IntegrationID"];
                        if (myDataReader["NeedsAttention"] != System.DBNull.Value) Client.NeedsAttention = Convert.ToBoolean(myDataReader["NeedsAttention"]);
                        if (myDataReader["CreditBalance"] != System.DBNull.Value) Client.CreditBalance = Convert.ToDouble(myDataReader["CreditBalance"]);
                        if (myDataReader["Status"] != System.DBNull.Value) Client.Status = Convert.ToInt32(myDataReader["Status"]);
                        ClientArray.Add(Client);
                    }
                    myDataReader.Close();
                }
            }
            return ClientArray;

        }

        /// <summary>
        /// Replaces the user's sales rep links with one procedure call. The IDs are joined with a
        /// trailing comma: reps r1 and r2 give "r1,r2,". An empty list sends "". SalesRepIDs must
        /// be non-null because it is enumerated.
        /// </summary>
        public ReturnCodes UpdateUsersToSalesRep(Guid UserID, List<Guid> SalesRepIDs)
        {
            using (SqlConnection sqlConn = GetSqlConnection())
            {
                using (SqlCommand sqlCom = new SqlCommand("dbo.UpdateUsersToSalesRep", sqlConn))
                {
                    sqlCom.CommandType = CommandType.StoredProcedure;

                    // Create comma seperated string for each sales rep.
                    string repcodelist = "";
                    foreach (Guid salesRepID in SalesRepIDs)
                        repcodelist += salesRepID.ToString() + ",";

                    sqlCom.Parameters.AddWithValue("@userID", UserID);
                    sqlCom.Parameters.AddWithValue("@salesRepIDs", repcodelist);

                    sqlCom.ExecuteNonQuery();
                }
                // Returns Success whenever the call completes; an exception from the procedure
                // propagates instead.
                return ReturnCodes.Success;
            }
        }

        /// <summary>
        /// Lists the groups this user may assign. Whether groups at the user's own security level
        /// are included comes from CanAssignSameGroupSecurityLevel, and defaults to true when there
        /// is no configuration.
        /// </summary>
        public WeltaRia.WebCommon.GroupDataList RetrievePossibleGroupsFor(Guid userID)
        {
            GroupDataList groupData = new GroupDataList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.RetrievePossibleGroupsFor", myConnection))
            {
                bool bAllowSameSecurityLevel = true;

                myCommand.CommandType = CommandType.StoredProcedure;
                if (this.m_oAppConfig != null)
                    bAllowSameSecurityLevel = this.m_oAppConfig.CanAssignSameGroupSecurityLevel;

                myCommand.Parameters.AddWithValue("@userID", userID);
                myCommand.Parameters.AddWithValue("@allowSameSecurityLevel", bAllowSameSecurityLevel);

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    GroupData group = new GroupData();
                    while (myDataReader.Read())
                    {
                        group = new GroupData();

                        // Each of the three columns is checked for NULL separately, so a group may
                        // come back with only some fields set.
                        if (!myDataReader.IsDBNull(0)) group.GroupID = myDataReader.GetGuid(0);
                        if (!myDataReader.IsDBNull(1)) group.groupName = myDataReader.GetString(1);
                        if (!myDataReader.IsDBNull(2)) group.SecurityXML = myDataReader.GetString(2);

                        groupData.Add(group);
                    }
                    myDataReader.Close();
                }
            }
            return groupData;
        }

        /// <summary>
        /// Returns true when the procedure's first row has a non-null first column. No row, or a
        /// NULL there, counts as the name being free.
        /// </summary>
        public bool CheckForUserName2(string userName)
        {
            bool UsernameExist = false;

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.CheckForUserName2", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@userName", userName);


                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    if (myDataReader.Read())
                        if (!myDataReader.IsDBNull(0)) UsernameExist = true;

                    myDataReader.Close();
                }
            }

            return UsernameExist;
        }

        /// <summary>
        /// This method supports checking for the user having a security setting.
        /// Methods to check for allowmanagers, clientmanagers, whatever, can be
        /// added here.
        /// </summary>
        /// <param name="userID"></param>
        /// <returns></returns>
        public bool CheckForManagerSecurityLevel(Guid userID)
        {
            // True if the user has either SetupUser or ManageUsers; CheckForSecurity stops at the
            // first match.
            ArrayList securitySettings = new ArrayList();
            securitySettings.Add("SetupUser");
            securitySettings.Add("ManageUsers");
            return CheckForSecurity(userID, securitySettings);                    
        }
        /// <summary>
        /// Same check as above, but the second setting is ManageClients, so SetupUser alone passes
        /// both checks.
        /// </summary>
        public bool CheckForClientManagerSecurityLevel(Guid userID)
        {
            ArrayList securitySettings = new ArrayList();
            securitySettings.Add("SetupUser");
            securitySettings.Add("ManageClients");
            return CheckForSecurity(userID, securitySettings);
        }

        /// <summary>
        /// Performs the UPDATE query required to update the user's password in the Users table.
        /// This static version uses a connection the caller has already opened.
        /// </summary>
        /// <param name="Connection">Open connection to use.</param>
        /// <param name="userID">Guid refering to the user's Paradigm account.</param>
        /// <param name="Password">New password (not hashed)</param>
        /// <param name="iUpdateExpirationDays">Days from current date to set the password expiration - no expiration set if 0.</param>
        /// <param name="salt">Salt used for the new hash</param>
        /// <returns>ReturnCodes.Success</returns>
        public static WeltaRia.WebCommon.ReturnCodes UpdatePasswordUserStatic(SqlConnection Connection, Guid userID, string Password, int iUpdateExpirationDays, out byte[] salt)
        {
            // Explanation: Provide null values to DB if no password means don't save the password.
            object saltObj, hashedPasswordObj;
            // Null or empty sends NULL for both salt and hash and returns a null salt, so the
            // stored password is cleared, not set to a hash of an empty string.
            if (string.IsNullOrEmpty(Password))
            {
                saltObj = DBNull.Value;
                hashedPasswordObj = DBNull.Value;
                salt = null;
            }
            else
            {
                // Unlike CopyUserToDataRow, which reuses an existing salt, every password change
                // here gets a new 32-byte salt.
                WeltaRia.WebCommon.Encryption.Data saltData = new WeltaRia.WebCommon.Encryption.Data();

                // Create a new random salt for the password.
                saltData.Bytes = saltData.CreateSalt(32);

                // Encode the password to the saved salt
                WeltaRia.WebCommon.Encryption.Data encodedPassword = WeltaRia.WebCommon.Encryption.Data.EncodeAsCodePage1252OrUTF8BasedOnData(Password);
                WeltaRia.WebCommon.Encryption.Hash hashedPassword = new WeltaRia.WebCommon.Encryption.Hash(WeltaRia.WebCommon.Encryption.Hash.Provider.SHA256);
                WeltaRia.WebCommon.Encryption.Data hash = hashedPassword.Calculate(encodedPassword, saltData);

                salt = saltData.Bytes;
                saltObj = saltData.Bytes;
                hashedPasswordObj = hash.Bytes;
            }

            using (SqlCommand myCommand = new SqlCommand("dbo.UpdatePasswordUser", Connection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@userID", userID);
                // Both parameters are fixed at 32 bytes. That matches the 32-byte salt and the
                // 32-byte SHA256 digest, so a longer salt would be cut off.
                myCommand.Parameters.Add("@salt", SqlDbType.Binary, 32).Value = saltObj;
                myCommand.Parameters.Add("@hashedPassword", SqlDbType.Binary, 32).Value = hashedPasswordObj;
                myCommand.Parameters.AddWithValue("@updateExpirationDays", iUpdateExpirationDays);

                myCommand.ExecuteNonQuery();
            }

            return ReturnCodes.Success;
        }

        /// <summary>
        /// Opens and disposes its own connection around the static version. The out salt is null
        /// exactly when Password was null or empty.
        /// </summary>
        public WeltaRia.WebCommon.ReturnCodes UpdatePasswordUser(Guid userID, string Password, int iUpdateExpirationDays, out byte[] salt)
        {
            using (SqlConnection myConnection = GetSqlConnection())
            {
                return UpdatePasswordUserStatic(myConnection, userID, Password, iUpdateExpirationDays, out salt);
            }
        }
        /// <summary>
        /// Sets EULAVersion on the user's row with a plain UPDATE on a connection the caller has
        /// opened. It returns Success even when no row matches the ID.
        /// </summary>
        public static WeltaRia.WebCommon.ReturnCodes UpdateEULAVersionStatic(SqlConnection Connection, Guid userID, int acceptedVersion)
        {
            using (SqlCommand myCommand = new SqlCommand("UPDATE Users SET EULAVersion = @AcceptedVersion WHERE userid = @UserID", Connection))
            {
                myCommand.CommandType = CommandType.Text;
                myCommand.Parameters.AddWithValue("@AcceptedVersion", acceptedVersion);
                myCommand.Parameters.AddWithValue("@UserID", userID);
                myCommand.ExecuteNonQuery();
            }
            return ReturnCodes.Success;
        }
        /// <summary>
        /// Convenience wrapper that supplies a fresh connection to the static version.
        /// </summary>
        public WeltaRia.WebCommon.ReturnCodes UpdateEULAVersion(Guid userID, int acceptedVersion)
        {
            using (SqlConnection myConnection = GetSqlConnection())
            {
                return UpdateEULAVersionStatic(myConnection, userID, acceptedVersion);
            }
        }
        public static WeltaRia.WebCommon.ReturnCodes GetEULAAcceptedVersionStatic(SqlConnection Connection, Guid userID, out int acceptedVersion)
        {
            // 0 is the result when the user is missing or has never accepted, so callers cannot
            // tell the two apart.
            acceptedVersion = 0;
            using (SqlCommand myCommand = new SqlCommand("SELECT EULAVersion FROM Users WHERE userid = @UserID", Connection))
            {
                myCommand.CommandType = CommandType.Text;
                myCommand.Parameters.AddWithValue("@UserID", userID);
                using (SqlDataReader myReader = myCommand.ExecuteReader())
                {
                    if (myReader.Read() && myReader["EULAVersion"] != System.DBNull.Value)
                    {
                        acceptedVersion = Convert.ToInt32(myReader["EULAVersion"]);
                    }

                }
            }
            return ReturnCodes.Success;
        }
        /// <summary>
        /// Wraps the static reader with its own connection. The out value follows the rules of
        /// GetEULAAcceptedVersionStatic.
        /// </summary>
        public WeltaRia.WebCommon.ReturnCodes GetEULAAcceptedVersion(Guid userID, out int acceptedVersion)
        {
            using (SqlConnection myConnection = GetSqlConnection())
            {
                return GetEULAAcceptedVersionStatic(myConnection, userID, out acceptedVersion);
            }

        }
        #region Applications for ApplicationLauncher
        /// <summary>
        /// Fills the applications.
        /// </summary>
        /// <param name="dr">The SqlDataReader</param>
        /// <returns></returns>
        private Applications FillApplications(SqlDataReader dr)
        {
            Applications apps = new Applications();
            // ApplicationID is unboxed without a NULL check, so every application row must have an
            // ID. The other columns are optional.
            apps.ApplicationID = (Guid)dr["ApplicationID"];

            if (dr["Name"] != System.DBNull.Value) apps.ApplicationName = Convert.ToString(dr["Name"]);
            if (dr["InstallName"] != System.DBNull.Value) apps.InstallName = Convert.ToString(dr["InstallName"]);
            if (dr["BasePath"] != System.DBNull.Value) apps.BasePath = Convert.ToString(dr["BasePath"]);
            if (dr["AllUsers"] != System.DBNull.Value) apps.AllUsers = Convert.ToInt16(dr["AllUsers"]);
            if (dr["NumberOfLicenses"] != System.DBNull.Value) apps.NumberOfLicenses = Convert.ToInt32(dr["NumberOfLicenses"]);

            return apps;
        }

        /// <summary>
        /// Update the application which the user has access
        /// </summary>
        /// <param name="UserID">The UserID needs to be updated</param>
        /// <param name="BrabeRen">True, add application to UsersToApplications table, otherwise do not.</param>
        /// <param name="CalnoVio">True, add application to UsersToApplications table, otherwise do not.</param>
        /// <param name="PKTools">True, add application to UsersToApplications table, otherwise do not.</param>
        /// <param name="CreateNewPK">True, add application to UsersToApplications table, otherwise do not.</param>
        /// <param name="EMU">True, add application to UsersToApplications table, otherwise do not.</param>
        /// <param name="CacheManager">True, add application to UsersToApplications table, otherwise do not.</param>
        public void UpdateUsersToApps(Guid UserID,
                                        bool BrabeRen,
                                        bool CalnoVio,
                                        bool PKTools,
                                        bool CreateNewPK,
                                        bool EMU,
                                        bool CacheManager)
        {
            // Rebuilds the user's application grants. It first records the current grants when
            // sync is on, then deletes all of them, then re-adds each known application whose flag
            // is true. The ERP is sent the re-added apps and the previously granted apps that were
            // not re-added. Example: previously {pktools, emu}, now only PKTools true; ERP gets
            // add {pktools} and remove {emu}.
            List<Guid> appsToAdd = new List<Guid>();
            List<Guid> appsToRemove = new List<Guid>();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                if (pplusConn != null)
                {
                    ApplicationsList apps = new ApplicationsList();

                    // The existing grants are read only when sync is on, because they are needed
                    // only to work out the removals sent to ERP.
                    if (m_oAppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                    {
                        using (SqlCommand sqlcomm = new SqlCommand("SELECT ApplicationID FROM UsersToApplications WHERE UserID = @UserID", pplusConn))
                        {
                            sqlcomm.CommandType = CommandType.Text;
                            sqlcomm.Parameters.AddWithValue("@UserID", UserID);
                            SqlDataReader reader = sqlcomm.ExecuteReader();
                            while (reader.Read())
                            {
                                // The ID goes through its string form and Guid.Parse, which
                                // accepts the value whether the column is a uniqueidentifier or
                                // text.
                                appsToRemove.Add(Guid.Parse(reader["ApplicationID"].ToString()));
                            }
                            reader.Close();
                        }
                    }

                    // Every grant is removed before any is re-added, so a flag that is false ends
                    // with no grant even if one existed before.
                    using (SqlCommand sqlcomm = new SqlCommand("dbo.DeleteUsersToApps", pplusConn))
                    {
                        sqlcomm.CommandType = CommandType.StoredProcedure;
                        sqlcomm.Parameters.AddWithValue("@UserID", UserID.ToString());
                        sqlcomm.ExecuteNonQuery();
                    }

                    // The full application catalog is loaded, and each known name is matched
                    // against it below.
                    using (SqlCommand sqlcomm = new SqlCommand("dbo.GetAllApplications", pplusConn))
                    {
                        sqlcomm.CommandType = CommandType.StoredProcedure;

                        using (SqlDataReader dr = sqlcomm.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                Applications app = FillApplications(dr);
                                apps.Add(app);
                            }
                            dr.Close();
                        }
                    }

                    for (int i = 0; i < apps.Count; i++)
                    {
                        Applications app = apps[i];

                        // Applications are matched by trimmed, lower-case name; the CalnoVio
                        // flag grants both "calnovio" and "scheduler".
                        if (app.ApplicationName.Trim().ToLower().CompareTo("braberen") == 0)
                        {
                            if (BrabeRen)
                            {
                                if (app.ApplicationID.ToString().Length > 0)
                                {
                                    AddUserToApp(UserID, app.ApplicationID, pplusConn);

                                    appsToAdd.Add(app.ApplicationID);
                                    // An app that is re-added is dropped from the removal list, so
                                    // only apps that lost their grant are reported as removed.
                                    appsToRemove.Remove(app.ApplicationID);
                                }
                            }
                        }
                        else if (app.ApplicationName.Trim().ToLower().CompareTo("calnovio") == 0 || app.ApplicationName.Trim().ToLower().CompareTo("scheduler") == 0)
                        {
                            if (CalnoVio)
                            {
                                if (app.ApplicationID.ToString().Length > 0)
                                {
                                    AddUserToApp(UserID, app.ApplicationID, pplusConn);

                                    appsToAdd.Add(app.ApplicationID);
                                    appsToRemove.Remove(app.ApplicationID);
                                }
                            }
                        }
                        else if (app.ApplicationName.Trim().ToLower().CompareTo("pktools") == 0)
                        {
                            if (PKTools)
                            {
                                if (app.ApplicationID.ToString().Length > 0)
                                {
                                    AddUserToApp(UserID, app.ApplicationID, pplusConn);

                                    appsToAdd.Add(app.ApplicationID);
                                    appsToRemove.Remove(app.ApplicationID);
                                }
                            }
                        }
                        else if (app.ApplicationName.Trim().ToLower().CompareTo("createnewpk") == 0)
                        {
                            if (CreateNewPK)
                            {
                                if (app.ApplicationID.ToString().Length > 0)
                                {
                                    AddUserToApp(UserID, app.ApplicationID, pplusConn);

                                    appsToAdd.Add(app.ApplicationID);
                                    appsToRemove.Remove(app.ApplicationID);
                                }
                            }
                        }
                        else if (app.ApplicationName.Trim().ToLower().CompareTo("emu") == 0)
                        {
                            if (EMU)
                            {
                                if (app.ApplicationID.ToString().Length > 0)
                                {
                                    AddUserToApp(UserID, app.ApplicationID, pplusConn);

                                    appsToAdd.Add(app.ApplicationID);
                                    appsToRemove.Remove(app.ApplicationID);
                                }
                            }
                        }
                        else if (app.ApplicationName.Trim().ToLower().CompareTo("cachemanager") == 0)
                        {
                            if (CacheManager)
                            {
                                if (app.ApplicationID.ToString().Length > 0)
                                {
                                    AddUserToApp(UserID, app.ApplicationID, pplusConn);

                                    appsToAdd.Add(app.ApplicationID);
                                    appsToRemove.Remove(app.ApplicationID);
                                }
                            }
                        }
                    }
                }
            }

            // The sync runs after the connection has been disposed. It reports only the changes
            // and uses a separate remote accessor.
            if (m_oAppConfig.DataSyncConfiguration.SyncUserMasterDataToERP)
                using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
                {
                    g_RemoteDataAccessSQL.SendUserToAppUpdate(UserID, appsToAdd, appsToRemove);
                }
        }

        /// <summary>
        ///  Insert a record into the UsersToApplications table
        /// </summary>
        /// <param name="UserID">The UserID needs to be inserted.</param>
        /// <param name="App">The ApplicationID needs to be inserted.</param>
        private void AddUserToApp(Guid UserID, Guid App, SqlConnection pplusConn)
        {
            // Inserts one grant using the caller's open connection, so the caller manages the
            // connection's lifetime.
            using (SqlCommand sqlcomm = new SqlCommand("dbo.AddUserToApp", pplusConn))
            {
                sqlcomm.CommandType = CommandType.StoredProcedure;
                sqlcomm.Parameters.AddWithValue("@UserID", UserID);
                sqlcomm.Parameters.AddWithValue("@App", App);

                sqlcomm.ExecuteNonQuery();
            }
        }
        #endregion


        // Method retrieves a lock for the specified user
        public bool GetLock(Guid userID)
        {
            // Grants the lock when it is free or when the same user already holds it, so the call
            // is re-entrant for one user. A different user gets false until the holder releases
            // it.
            bool lockAquired = false;
            if (m_CurrentUserID == Guid.Empty || m_CurrentUserID == userID)
            {
                lockAquired = true;
                this.m_CurrentUserID = userID;
            }
            return lockAquired;
        }

        // Method releases the lock for the specified user.
        public void ReleaseLock(Guid userID)
        {
            // A release by anyone other than the holder is ignored, so the lock stays with its
            // owner.
            if (m_CurrentUserID == userID)
                m_CurrentUserID = Guid.Empty;
        }

        #region Allow manager reports

        /// <summary>
        /// Retrieves report information from the database.
        /// </summary>
        /// <returns>ReportList containing Report objects retrieved from the "Reports" table.</returns>
        public ReportList GetAllReportsList()
        {
            // Loads every report through one procedure. Fields are read by position, and NULL
            // columns leave the Report defaults in place.
            ReportList reportList = new ReportList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetAllReportsList", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    Report report = new Report();

                    while (myDataReader.Read())
                    {
                        report = new Report();
                        if (!myDataReader.IsDBNull(0)) report.ReportID = myDataReader.GetGuid(0);
                        if (!myDataReader.IsDBNull(1)) report.Name = myDataReader.GetString(1);
                        if (!myDataReader.IsDBNull(2)) report.Description = myDataReader.GetString(2);
                        if (!myDataReader.IsDBNull(3)) report.Definition = myDataReader.GetString(3);
                        if (!myDataReader.IsDBNull(4)) report.RecordSetPattern = myDataReader.GetString(4);
                        if (!myDataReader.IsDBNull(5)) report.DataSourceFileName = myDataReader.GetString(5);
                        if (!myDataReader.IsDBNull(6)) report.ReportOrder = myDataReader.GetInt32(6);
                        // Column 7 must be an int, because GetInt32 is used; any non-zero value
                        // marks the report as manufacturer only.
                        if (!myDataReader.IsDBNull(7)) report.ManufacturerOnly = Convert.ToBoolean(myDataReader.GetInt32(7));
                        if (!myDataReader.IsDBNull(8)) report.LayoutType = Convert.ToInt32(myDataReader.GetByte(8));
                        // Only layout type 1 gets ScriptReferences. It always holds exactly two
                        // entries, with empty strings in place of NULL columns, so callers can
                        // index 0 and 1.
                        if (report.LayoutType == 1)
                        {
                            report.ScriptReferences = new List<string>();
                            report.ScriptReferences.Add(myDataReader.IsDBNull(9) ? string.Empty : myDataReader.GetString(9));
                            report.ScriptReferences.Add(myDataReader.IsDBNull(10) ? string.Empty : myDataReader.GetString(10));
                        }

                        reportList.Add(report);
                    }
                }
            }
            return reportList;
        }

        /// <summary>
        /// Retrieves a list of Reports for the specified client.
        /// </summary>
        /// <param name="ClientID">ID of the Client from which to retrieve Report objects.</param>
        /// <returns>ReportList containing Report objects retrieved from the "Reports" table hosted by the specified Client.</returns>
        public ReportList GetReportsForClientList(Guid ClientID)
        {
            // Same mapping as GetAllReportsList, limited to the reports the procedure returns for
            // one client.
            ReportList reportList = new ReportList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetReportsForClientList", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@ClientID", ClientID);

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    Report report = new Report();

                    while (myDataReader.Read())
                    {
                        report = new Report();
                        if (!myDataReader.IsDBNull(0)) report.ReportID = myDataReader.GetGuid(0);
                        if (!myDataReader.IsDBNull(1)) report.Name = myDataReader.GetString(1);
                        if (!myDataReader.IsDBNull(2)) report.Description = myDataReader.GetString(2);
                        if (!myDataReader.IsDBNull(3)) report.Definition = myDataReader.GetString(3);
                        if (!myDataReader.IsDBNull(4)) report.RecordSetPattern = myDataReader.GetString(4);
                        if (!myDataReader.IsDBNull(5)) report.DataSourceFileName = myDataReader.GetString(5);
                        if (!myDataReader.IsDBNull(6)) report.ReportOrder = myDataReader.GetInt32(6);
                        if (!myDataReader.IsDBNull(7)) report.ManufacturerOnly = Convert.ToBoolean(myDataReader.GetInt32(7));
                        if (!myDataReader.IsDBNull(8)) report.LayoutType = Convert.ToInt32(myDataReader.GetByte(8));
                        if (report.LayoutType == 1)
                        {
                            report.ScriptReferences = new List<string>();
                            report.ScriptReferences.Add(myDataReader.IsDBNull(9) ? string.Empty : myDataReader.GetString(9));
                            report.ScriptReferences.Add(myDataReader.IsDBNull(10) ? string.Empty : myDataReader.GetString(10));
                        }

                        reportList.Add(report);
                    }
                    myDataReader.Close();
                }
            }
            return reportList;
        }

        /// <summary>
        /// Updates the specified client with the list of reports.
        /// </summary>
        /// <param name="ClientID">ID of the client to update.</param>
        /// <param name="reports">Report objects to be set for the specified client.</param>
        public void SetReportsForClient(Guid ClientID, ReportList reports)
        {
            // Replaces the client's report set with one procedure call. The IDs are
            // comma-separated with no trailing comma: reports a, b and c give "a,b,c", and an
            // empty list sends "". This differs from the trailing-comma lists other methods build.
            using (SqlConnection myConnection = GetSqlConnection())
            {
                string repcodelist = "";

                using (SqlCommand myCommand = new SqlCommand("dbo.SetReportsForClient", myConnection))
                {
                    myCommand.CommandType = CommandType.StoredProcedure;
                    myCommand.Parameters.AddWithValue("@ClientID", ClientID);

                    // Create comma seperated string for each report.
                    for (int i = 0; i < reports.Count - 1; i++)
                    {
                        Report report = reports[i];
                        repcodelist += report.ReportID.ToString() + ",";
                    }

                    if (reports.Count > 0)
                    {
                        Report report = reports[reports.Count - 1];
                        repcodelist += report.ReportID.ToString();
                    }

                    myCommand.Parameters.AddWithValue("@ReportIDs", repcodelist);

                    myCommand.ExecuteNonQuery();
                }
            }
        }
        #endregion
        #region Window Stores

        /// <summary>
        /// Returns all of the window store options available to user.
        /// </summary>
        /// <param name="userID">UserID of the user for which to query the window stores.</param>
        /// <returns>WindowStoreDataList containing window store data for the specified.</returns>
        public WindowStoreDataList GetWindowStoreOptions(Guid userID)
        {

            // Lists the active window stores reachable by the user, ordered by city. It returns an
            // empty list without querying when window store support is off in the configuration.
            WindowStoreDataList windowStoreOptions = new WindowStoreDataList();


            using (SqlConnection myConnection = GetSqlConnection())
            {
                // Do not attempt the lookup if the user isn't using Window Store functionality
                if (m_oAppConfig.UseWindowStoreFunctionality)
                {
                    // Union of two sources: stores of every client in the same client group as a
                    // client assigned to the user, and stores of clients assigned to the user
                    // directly. A NULL Active counts as active.
                    using (SqlCommand myCommand = new SqlCommand("(SELECT ID, Name, City, WindowStoreNumber FROM WindowStores WITH (NOLOCK)INNER JOIN clientsgroups cg WITH (NOLOCK) ON windowstores.clientid = cg.clientid INNER JOIN clientsgroups cg2 WITH (NOLOCK) ON cg.clientgroup = cg2.clientgroup INNER JOIN userstoclients utc WITH (NOLOCK) ON cg2.clientid=utc.clientid WHERE (Active = 1 OR Active IS NULL) AND utc.userid=@UserID UNION SELECT ID, Name, City, WindowStoreNumber FROM WindowStores WITH (NOLOCK)INNER JOIN UsersToClients WITH (NOLOCK) ON UsersToClients.UserID=@UserID WHERE (Active = 1 OR Active IS NULL) AND WindowStores.ClientID=UsersToClients.ClientID) ORDER BY City ASC", myConnection))
                    {
                        myCommand.CommandType = CommandType.Text;
                        myCommand.Parameters.AddWithValue("@UserID", userID);

                        using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                        {
                            WindowStoreData windowStore = null;
                            while (myDataReader.Read())
                            {
                                windowStore = new WindowStoreData();

                                // The ID goes through Convert.ToInt32, so any integer column type
                                // is accepted.
                                if (myDataReader["ID"] != System.DBNull.Value) windowStore.WindowStoreID = Convert.ToInt32(myDataReader["ID"]);
                                if (myDataReader["Name"] != System.DBNull.Value) windowStore.WindowStoreName = myDataReader["Name"].ToString();
                                if (myDataReader["WindowStoreNumber"] != System.DBNull.Value) windowStore.WindowStoreNumber = myDataReader["WindowStoreNumber"].ToString();
                            
                                if (myDataReader["City"] != System.DBNull.Value) windowStore.City = myDataReader["City"].ToString();

                                windowStoreOptions.Add(windowStore);
                            }
                            myDataReader.Close();
                        }
                    }
                }
            }
            return windowStoreOptions;
        }
        #endregion

        #region BusinessSegment
        /// <summary>
        /// Returns aal of the business segments as assigned to the Manufacturer of the  user.
        /// </summary>
        /// <param name="userID">UserID of the user for which to query the business segments.</param>
        /// <returns>BusinessSegmentDataList with business segment information for the specified user.</returns>
        public BusinessSegmentDataList GetBusinessSegmentOptions(Guid userID)
        {
            // Lists business segment ID and name pairs from the procedure for the user, with NULL
            // columns left at their defaults.
            BusinessSegmentDataList businessSegmentOptions = new BusinessSegmentDataList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetBusinessSegmentOptions", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                // The ID is sent as a string, leaving the procedure to convert it.
                myCommand.Parameters.AddWithValue("@UserID", userID.ToString());

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    BusinessSegmentData businessSegment = null;
                    while (myDataReader.Read())
                    {
                        businessSegment = new BusinessSegmentData();

                        if (!myDataReader.IsDBNull(0)) businessSegment.BusinessSegmentID = myDataReader.GetInt32(0);
                        if (!myDataReader.IsDBNull(1)) businessSegment.BusinessSegmentName = myDataReader.GetString(1);

                        businessSegmentOptions.Add(businessSegment);
                    }
                    myDataReader.Close();
                }
            }
            return businessSegmentOptions;
        }
        #endregion

        #region User Assignments
        /// <summary>
        /// Retrieves the list of users for which userID has been assigned.
        /// </summary>
        /// <param name="userID">UserID of the user to look up.</param>
        /// <param name="manufacturer">Flag to indiciate if the user is a manufacturer.</param>
        /// <returns>UserDataMgtList of users assigned to userID.</returns>
        public UserDataMgtList GetSupportedUsersForUser(Guid userID, bool manufacturer)
        {
            // Returns the users assigned to userID as supported users. A single row with no user
            // ID is treated as "no restriction" and replaced by every active associated user,
            // through GetUsersAssociatedWith with "*" patterns.
            UserDataMgtList userDataMgtList = new UserDataMgtList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.SupportedUsersForUserGet", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@UserID", userID.ToString());

                using (SqlDataReader myDataReader = myCommand.ExecuteReader())
                {
                    while (myDataReader.Read())
                    {
                        UserDataMgt user = new UserDataMgt();

                        if (!myDataReader.IsDBNull(0)) user.UserID = myDataReader.GetGuid(0);
                        if (!myDataReader.IsDBNull(1)) user.UserName = myDataReader.GetString(1);
                        if (!myDataReader.IsDBNull(2)) user.FullName = myDataReader.GetString(2);
                        if (myDataReader["Salt"] != System.DBNull.Value) user.Salt = (byte[])myDataReader["Salt"];
                        if (myDataReader["HashedPassword"] != System.DBNull.Value) user.HashedPassword = (byte[])myDataReader["HashedPassword"];

                        userDataMgtList.Add(user);
                    }
                }

                // The fallback applies only when exactly one row came back and its ID column was
                // NULL. An empty result stays empty.
                if (userDataMgtList.Count == 1 && userDataMgtList[0].UserID == Guid.Empty)
                {
                    // The connection opened at the start is still open while this call opens its
                    // own, so two connections are in use briefly.
                    userDataMgtList = this.GetUsersAssociatedWith(userID, manufacturer, "*", "*", Guid.Empty, true);
                }
            }
            return userDataMgtList;
        }

        /// <summary>
        /// Replaces the supported-user list: one delete call, then one insert per ID on the same
        /// command. The list must be non-null because it is enumerated.
        /// </summary>
        public void SaveSupportedUsersForUser(List<Guid> supportedUsers, Guid userID)
        {
            using (SqlConnection sqlConnection = GetSqlConnection())
            {
                using (SqlCommand sqlCommand = new SqlCommand("dbo.SupportedUsersForUserDelete", sqlConnection))
                {
                    sqlCommand.CommandType = CommandType.StoredProcedure;
                    sqlCommand.Parameters.AddWithValue("@UserID", userID);

                    sqlCommand.ExecuteNonQuery();
                }

                using (SqlCommand sqlCommand2 = new SqlCommand("dbo.SupportedUsersForUserSave", sqlConnection))
                {
                    sqlCommand2.CommandType = CommandType.StoredProcedure;
                    sqlCommand2.Parameters.AddWithValue("@UserID", userID);

                    // A single typed parameter object is reused. Only its value changes between
                    // inserts, so each ExecuteNonQuery sends the current ID.
                    SqlParameter supportedUserID = new SqlParameter("@SupportedUserID", SqlDbType.UniqueIdentifier);
                    sqlCommand2.Parameters.Add(supportedUserID);

                    foreach (Guid supportedUser in supportedUsers)
                    {
                        supportedUserID.Value = supportedUser;

                        sqlCommand2.ExecuteNonQuery();
                    }
                }
            }
        }
        #endregion

        #region UserQuotingPreferences
        /// <summary>
        /// Gets the quote print headers for manufactuer's user.
        /// </summary>
        /// <param name="UserID">The user ID.</param>
        /// <returns></returns>
        public TormeVex.QuotePrintHeaderList GetQuotePrintHeaders(Guid UserID, bool IncludeAssignedHeader)
        {
            // Pass-through to the remote layer. IncludeAssignedHeader is forwarded as given, and
            // the accessor is disposed after the call.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).GetQuotePrintHeaders(UserID, IncludeAssignedHeader);
            }
        }

        /// <summary>
        /// Save the given print headers
        /// </summary>
        /// <param name="QuotePrintHeaders">The quote print headers to save.</param>
        public void SaveQuotePrintHeaders(TormeVex.QuotePrintHeaderList QuotePrintHeaders)
        {
            // The remote layer does the save. This method only opens and disposes the accessor.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                (g_RemoteDataAccessSQL).SaveQuotePrintHeaders(QuotePrintHeaders);
            }
        }

        /// <summary>
        /// Returns the remote layer's answer on whether a header with this name exists.
        /// </summary>
        public bool IsQuotePrintHeaderExist(string HeaderName)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return (g_RemoteDataAccessSQL).IsQuotePrintHeaderExist(HeaderName);
            }
        }
        #endregion

        #region PricingProfiles

        /// <summary>
        /// Method to add a pricing profile
        /// </summary>
        /// <param name="pricingProfile">the profile to add</param>
        /// <returns>the result of the add</returns>
        public int AddPricingProfile(TormeVex.Preferences.PricingProfile pricingProfile)
        {
            // Pass-through to the remote layer, which returns the integer result of the add.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return (g_RemoteDataAccessSQL).AddPricingProfile(pricingProfile);
            }
        }

        /// <summary>
        /// Method to update a pricing profile
        /// </summary>
        /// <param name="pricingProfile">the profile to update</param>
        /// <returns>true if the profile is updated</returns>
        public bool UpdatePricingProfile(TormeVex.Preferences.PricingProfile pricingProfile)
        {
            // Pass-through; true comes from the remote layer when the update succeeds.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return (g_RemoteDataAccessSQL).UpdatePricingProfile(pricingProfile);
            }
        }

        /// <summary>
        /// Method to delete a pricing profile
        /// </summary>
        /// <param name="ProfileID">the profile to delete</param>
        /// <returns>true if the profile is deleted</returns>
        public bool DeletePricingProfile(Int32 ProfileID)
        {
            // Pass-through to the remote delete, identified by the integer profile ID.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return (g_RemoteDataAccessSQL).DeletePricingProfile(ProfileID);
            }
        }

        /// <summary>
        /// Method to retreive all of the pricing profiles for a given user
        /// </summary>
        /// <param name="userID">the user to retieve profiles for</param>
        /// <param name="activeOnly">the return only active profiles</param>
        /// <returns>the pricing profiles</returns>
        public TormeVex.Preferences.PricingProfiles GetUserPricingProfiles(Guid userID, bool activeOnly)
        {
            // Pass-through; activeOnly is forwarded to the remote layer, which applies the filter.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return (g_RemoteDataAccessSQL).GetUserPricingProfiles(userID, activeOnly);
            }
        }

        /// <summary>
        /// Method to retrieve a single pricing profile!
        /// </summary>
        /// <param name="ProfileID">the profile (unique identifier) to retreieve</param>
        /// <returns>a pricing profile</returns>
        public TormeVex.Preferences.PricingProfile GetPricingProfile(Int32 ProfileID)
        {
            // Pass-through to fetch one profile by its integer ID.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return (g_RemoteDataAccessSQL).GetPricingProfile(ProfileID);
            }
        }



        #endregion

        #region Two Step Companies & Discounts

        // Method updates the timestamp in the UserToClients table. The timestamp indicates the last time User preferences were modified.
        private WeltaRia.WebCommon.ReturnCodes UpdateUserTimeStamps(Guid ClientID)
        {
            // The client ID is sent as a string. The procedure's timestamp update is what lets
            // linked users see that client settings changed.
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.UpdateUserTimeStamps", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                myCommand.ExecuteNonQuery();
            }

            return ReturnCodes.Success;
        }

        /// <summary>
        /// A non-empty serialization is parsed into QuotingPreferences and saved. Null or empty
        /// deletes the client's preferences together with its Normal and MAS discount codes, so
        /// clearing the preferences also clears those codes.
        /// </summary>
        private void UpdateClientPreferences(Guid ClientID, string SerializedQuotingPreferences)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                if (!string.IsNullOrEmpty(SerializedQuotingPreferences))
                {
                    TormeVex.Preferences.QuotingPreferences quotingPreferences = new TormeVex.Preferences.QuotingPreferences();
                    // LoadSerialization parses the string before any write, so a malformed
                    // serialization fails before existing preferences are touched.
                    quotingPreferences.LoadSerialization(SerializedQuotingPreferences);
                    ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).SaveClientPreferences(ClientID, quotingPreferences);
                }
                else
                {
                    ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).DeleteClientPreferences(ClientID);
                    //client preferences are empty so the client discount codes need to go too
                    ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).DeleteClientDiscountCodes(ClientID, DiscountCodesContext.Normal);
                    ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).DeleteClientDiscountCodes(ClientID, DiscountCodesContext.MAS);
                }
            }
        }

        /// <summary>
        /// Replaces every two-step company of a client: all existing companies are deleted first,
        /// then each company in the list is inserted through the SaveCompanies procedure. Each
        /// company's discounts are rewritten as its row is prepared. companies must be non-null and
        /// castable to List&lt;TwoStepCompanyData&gt;.
        /// </summary>
        private void SaveCompanies(Guid ClientID, TwoStepCompanyDataList companies)
        {
            SqlDataAdapter myCompanyAdapter = null;
            DataSet myDataSet = new DataSet();
            // The text type for the insert parameters follows the database's I18N setting, except
            // CompanyEmail, which is always VarChar.
            SqlDbType varCharType = WeltaRia.DetermineI18NStatus.GetVarCharType(m_sDBConnection);
            // DeleteClientCompanies opens its own connection and commits before the inserts. A
            // later failure leaves the client with no companies.
            using (SqlConnection myConnection = GetSqlConnection())
            {
                // Start by deleting the client's companies so we don't have to update any that
                // have been removed
                DeleteClientCompanies(ClientID);

                // WHERE 1=0 loads only the TwoStepCompany schema, so every row added below is an
                // insert and only InsertCommand is used.
                myCompanyAdapter = new SqlDataAdapter("SELECT * FROM TwoStepCompany WHERE 1=0", myConnection);
                SqlCommandBuilder myCommandBuilder = new SqlCommandBuilder(myCompanyAdapter);
                myCompanyAdapter.Fill(myDataSet, "TwoStepCompany");

                // An UpdateBatchSize of 0 tells the adapter to send the inserts in batches as
                // large as the server allows, instead of one round trip per row.
                myCompanyAdapter.UpdateBatchSize = 0;
                //manually build insert command because the paramerters coming from the datatable are 
                //not saveable to the new stored procedure
                myCompanyAdapter.InsertCommand = new SqlCommand("dbo.SaveCompanies", myConnection);
                myCompanyAdapter.InsertCommand.CommandType = CommandType.StoredProcedure;
                // UpdatedRowSource must be None for batched updates. No output values are copied
                // back into the rows.
                myCompanyAdapter.InsertCommand.UpdatedRowSource = UpdateRowSource.None;
                // Each parameter is bound to a DataTable column by source column name, so a
                // parameter name or source column that does not match the table leaves that value
                // unset.
                myCompanyAdapter.InsertCommand.Parameters.AddRange(new System.Data.SqlClient.SqlParameter[] {
                            new SqlParameter("@CompanyID", SqlDbType.UniqueIdentifier, 8, "CompanyID"),
                            new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier, 8, "ClientID"),
                            new SqlParameter("@CompanyName", varCharType, 100, "CompanyName"),
                            new SqlParameter("@CompanyAddress1", varCharType, 100, "CompanyAddress1"),
                            new SqlParameter("@CompanyAddress2", varCharType, 100, "CompanyAddress2"),
                            new SqlParameter("@CompanyAddress3",  varCharType, 100, "CompanyAddress3"),
                            new SqlParameter("@CompanyCity",  varCharType, 50, "CompanyCity"),
                            new SqlParameter("@CompanyState",  varCharType, 50, "CompanyState"),
                            new SqlParameter("@CompanyFax",  varCharType, 50, "CompanyFax"),
                            new SqlParameter("@CompanyPhone",  varCharType, 50, "CompanyPhone"),
                            new SqlParameter("@CompanyZip", varCharType, 50, "CompanyZip"),
                            new SqlParameter("@CompanyCountry", varCharType, 50, "CompanyCountry"),
                            new SqlParameter("@CompanyEmail", SqlDbType.VarChar, 100, "CompanyEmail"),
                            new SqlParameter("@IntegrationID", varCharType , 50, "IntegrationID"),
                            new SqlParameter("@OrderAckType", SqlDbType.Int, 4, "OrderAckType"),
                            new SqlParameter("@MarkupType", SqlDbType.TinyInt, 0, "MarkupType"),
                            new SqlParameter("@MarkupPriceType", SqlDbType.TinyInt, 0, "MarkupPriceType"),
                            new SqlParameter("@PresetMarkupAmount", SqlDbType.Money, 0, "PresetMarkupAmount"),
                            new SqlParameter("@PresetMarkupPercentage", SqlDbType.Decimal, 0, "PresetMarkupPercentage"),
                            new SqlParameter("@MinMarkupAmount", SqlDbType.Money, 0, "MinMarkupAmount"),
                            new SqlParameter("@MinMarkupPercentage", SqlDbType.Decimal, 0, "MinMarkupPercentage"),
                            new SqlParameter("@MaxMarkupAmount", SqlDbType.Money, 0, "MaxMarkupAmount"),
                            new SqlParameter("@MaxMarkupPercentage", SqlDbType.Decimal, 0, "MaxMarkupPercentage"),
                            new SqlParameter("@IntegrationID2", varCharType, 50, "IntegrationID2"),
                            new SqlParameter("@TwoStepMarkupAmt", SqlDbType.Money, 8, "TwoStepMarkupAmt"),
                            new SqlParameter("@TwoStepMarkupPct", SqlDbType.Decimal, 9, "TwoStepMarkupPct")});
                DataRow myCompanyRow;

                foreach (TwoStepCompanyData curCompany in (List<TwoStepCompanyData>)companies)
                {
                    // Columns not assigned below keep the new row's default, so optional text left
                    // empty is sent as NULL.
                    myCompanyRow = myDataSet.Tables[0].NewRow();

                    // ID and Name are required fields
                    myCompanyRow["CompanyID"] = curCompany.CompanyID;
                    // The ClientID argument is used, not curCompany.ClientID, so every company is
                    // saved under the client being updated.
                    myCompanyRow["ClientID"] = ClientID;
                    myCompanyRow["CompanyName"] = curCompany.CompanyName;

                    // Only set the "optional" fields if the value isn't the empty string
                    if (curCompany.CompanyAddress1 != null && curCompany.CompanyAddress1.Length > 0)
                        myCompanyRow["CompanyAddress1"] = curCompany.CompanyAddress1;
                    if (curCompany.CompanyAddress2 != null && curCompany.CompanyAddress2.Length > 0)
                        myCompanyRow["CompanyAddress2"] = curCompany.CompanyAddress2;
                    if (curCompany.CompanyAddress3 != null && curCompany.CompanyAddress3.Length > 0)
                        myCompanyRow["CompanyAddress3"] = curCompany.CompanyAddress3;
                    if (curCompany.CompanyCity != null && curCompany.CompanyCity.Length > 0)
                        myCompanyRow["CompanyCity"] = curCompany.CompanyCity;
                    if (curCompany.CompanyState != null && curCompany.CompanyState.Length > 0)
                        myCompanyRow["CompanyState"] = curCompany.CompanyState;
                    if (curCompany.CompanyFax != null && curCompany.CompanyFax.Length > 0)
                        myCompanyRow["CompanyFax"] = curCompany.CompanyFax;
                    if (curCompany.CompanyPhone != null && curCompany.CompanyPhone.Length > 0)
                        myCompanyRow["CompanyPhone"] = curCompany.CompanyPhone;
                    if (curCompany.CompanyZip != null && curCompany.CompanyZip.Length > 0)
                        myCompanyRow["CompanyZip"] = curCompany.CompanyZip;

                    if (curCompany.CompanyCountry != null && curCompany.CompanyCountry.Length > 0)
                        myCompanyRow["CompanyCountry"] = curCompany.CompanyCountry;

                    if (curCompany.CompanyEmail != null && curCompany.CompanyEmail.Length > 0)
                        myCompanyRow["CompanyEmail"] = curCompany.CompanyEmail;
                    // An empty integration ID is written as NULL explicitly; the address fields
                    // above are simply left unassigned.
                    if(curCompany.CompanyIntegrationID != null && curCompany.CompanyIntegrationID.Length > 0)
                        myCompanyRow["IntegrationID"] = curCompany.CompanyIntegrationID;
                    else
                        myCompanyRow["IntegrationID"] = DBNull.Value;
                    // A negative OrderAckType is stored as NULL, while 0 and above are stored as
                    // they are.
                    if (curCompany.OrderAckType >= 0)
                        myCompanyRow["OrderAckType"] = curCompany.OrderAckType;
                    else
                        myCompanyRow["OrderAckType"] = DBNull.Value;

                    if (curCompany.CompanyIntegrationID2 != null && curCompany.CompanyIntegrationID2.Length > 0)
                        myCompanyRow["IntegrationID2"] = curCompany.CompanyIntegrationID2;
                    else
                        myCompanyRow["IntegrationID2"] = DBNull.Value;

                    // Unknown markup type and the ProductPrice price type are both stored as NULL.
                    // The reader leaves the property at its default when the column is NULL, so
                    // those values are not read back from the stored column.
                    if (curCompany.MarkupType != TwoStepCompanyMarkupTypes.Unknown)
                        myCompanyRow["MarkupType"] = Convert.ToByte(curCompany.MarkupType);
                    else
                        myCompanyRow["MarkupType"] = DBNull.Value;
                    if (curCompany.MarkupPriceType != TwoStepCompanyMarkupPriceTypes.ProductPrice)
                        myCompanyRow["MarkupPriceType"] = Convert.ToByte(curCompany.MarkupPriceType);
                    else
                        myCompanyRow["MarkupPriceType"] = DBNull.Value;
                    // The preset, minimum and maximum markup values are always written, including
                    // zero.
                    myCompanyRow["PresetMarkupAmount"] = curCompany.PresetMarkupAmount;
                    myCompanyRow["PresetMarkupPercentage"] = curCompany.PresetMarkupPercentage;
                    myCompanyRow["MinMarkupAmount"] = curCompany.MinMarkupAmount;
                    myCompanyRow["MinMarkupPercentage"] = curCompany.MinMarkupPercentage;
                    myCompanyRow["MaxMarkupAmount"] = curCompany.MaxMarkupAmount;
                    myCompanyRow["MaxMarkupPercentage"] = curCompany.MaxMarkupPercentage;

                    //ONLY set these if they have a value
                    if (curCompany.TwoStepMarkupAmt != null && curCompany.TwoStepMarkupAmt != 0)
                        myCompanyRow["TwoStepMarkupAmt"] = curCompany.TwoStepMarkupAmt;
                    // A zero two-step markup is treated like no value and left NULL, so a stored 0
                    // cannot be told apart from "not set".
                    if (curCompany.TwoStepMarkupPct != null && curCompany.TwoStepMarkupPct != 0)
                        myCompanyRow["TwoStepMarkupPct"] = curCompany.TwoStepMarkupPct;

                    myDataSet.Tables[0].Rows.Add(myCompanyRow);

                    // Discounts are rewritten on a separate connection while the company row is
                    // still only in memory. They are saved before the company insert below.
                    SaveTwoStepCompanyDiscounts(curCompany.CompanyID, curCompany.Discounts);
                }

                // All the queued company rows are inserted in one batched Update. An exception
                // here propagates to UpdateClient, since this method catches nothing.
                myCompanyAdapter.Update(myDataSet, "TwoStepCompany");
            }
        }

        //this function checks the given user's security settings against those of the 
        //one requested and if one of the given settings is found in the user's the function
        //returns true otherwise it returns false
        private bool CheckForSecurity(Guid userID, ArrayList securitySettings)
        {
            //At the moment the RemoteDataAccessSQL is the level which contains the function needed
            //to parse security xml.
            using (RemoteDataAccessSQL myImpl = GetRemoteDataAccessSQL(userID))
            {
                // The accessor is initialized with userID, so GetUserSecurity returns that user's
                // security XML.
                string securityXML = myImpl.GetUserSecurity();

                //boolean indicating if any of the given set of security settings are found
                bool securitySettingFound = false;
                // Stops at the first setting that ValidateSecurity accepts, so the order of the
                // list only affects how many checks run.
                foreach (string secSetting in securitySettings)
                    if (UserSecurityParser.ValidateSecurity(securityXML, secSetting))
                    {
                        securitySettingFound = true;
                        break;
                    }

                return securitySettingFound;
            }
        }

        // Method will delete all Client's companies associated with the specified ClientID
        // Caller would then re-add them with changes
        // This method was added to make life easier for adding and deleting companies for a client
        private void DeleteClientCompanies(Guid ClientID)
        {
            // Removes every company of the client with one procedure call, on its own connection,
            // with the ID sent as a string.
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.DeleteClientCompanies", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                myCommand.ExecuteNonQuery();
            }
        }

        public TwoStepCompanyData GetCompany(Guid companyID)
        {
            // Returns null when no company has this ID. Otherwise it returns the filled company
            // with its discounts.
            TwoStepCompanyData company = null;
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetTwoStepCompany", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@CompanyID", companyID);

                using (SqlDataReader myReader = myCommand.ExecuteReader())
                {
                    if (myReader.Read())
                    {
                        company = new TwoStepCompanyData();
                        FillTwoStepCompanyFromDataReader(myReader, company);
                        // The discounts are read on a second connection while this reader is still
                        // open, so the reader's connection never carries a second command.
                        company.Discounts = GetTwoStepCompanyDiscounts(company.CompanyID);
                    }

                }
            }

            return company;
        }

        private TwoStepCompanyDiscountList GetTwoStepCompanyDiscounts(Guid twoStepCompanyID)
        {
            // Returns the discounts for one two-step company. ID, percentage and name are all
            // required columns.
            TwoStepCompanyDiscountList discounts = new TwoStepCompanyDiscountList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetTwoStepCompanyDiscounts", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyID);

                using (SqlDataReader myReader = myCommand.ExecuteReader())
                {
                    while (myReader.Read())
                    {

                        TwoStepCompanyDiscount discount = new TwoStepCompanyDiscount();

                        // The ID goes through its string form, which accepts a uniqueidentifier or
                        // a text column. A NULL or malformed value throws.
                        discount.DiscountID = new Guid(Convert.ToString(myReader["DiscountID"]));
                        // The (decimal) unbox requires a decimal, numeric or money column; a float
                        // column would throw InvalidCastException.
                        discount.DiscountPercentage = (decimal)myReader["DiscountPercentage"];
                        discount.DiscountName = (string)myReader["DiscountName"];

                        discounts.Add(discount);
                    }

                }
            }

            return discounts;
        }

        private void SaveTwoStepCompanyDiscounts(Guid twoStepCompanyID, TwoStepCompanyDiscountList discounts)
        {

            // One command object serves first the delete and then every insert; only CommandText
            // and parameters change between them.
            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.DeleteTwoStepCompanyDiscounts", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyID);

                myCommand.ExecuteNonQuery();

                // Changing CommandText keeps CommandType as StoredProcedure, so each insert still
                // runs as a procedure call.
                myCommand.CommandText = "dbo.AddTwoStepCompanyDiscount";

                foreach (TwoStepCompanyDiscount discount in discounts)
                {
                    // The parameters are cleared on every pass so the values of the previous
                    // discount are not sent again. The discount name is not sent, only ID and
                    // percentage.
                    myCommand.Parameters.Clear();
                    myCommand.Parameters.AddWithValue("@TwoStepCompanyID", twoStepCompanyID);
                    myCommand.Parameters.AddWithValue("@DiscountID", discount.DiscountID);
                    myCommand.Parameters.AddWithValue("@DiscountPercentage", discount.DiscountPercentage);

                    myCommand.ExecuteNonQuery();
                }

            }
        }

        public DiscountInfoList GetDiscountsForClientLimitedInfo(Guid clientID)
        {
            // Returns only ID and name for each discount of the client, sorted with
            // DiscountInfoComparer after the reader and connection have closed.
            DiscountInfoList discounts = new DiscountInfoList();


            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetDiscountsForClient", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@ClientID", clientID);

                using (SqlDataReader myReader = myCommand.ExecuteReader())
                {
                    while (myReader.Read())
                    {
                        TormeVex.DiscountInfo disc = new TormeVex.DiscountInfo();

                        disc.ID = new Guid(Convert.ToString(myReader["DiscountID"]));
                        disc.Name = (string)myReader["DiscountName"];

                        discounts.Add(disc);
                    }

                }
            }

            //sort them
            discounts.Sort(new DiscountInfoComparer());

            return discounts;
        }

        private TwoStepCompanyDataList GetCompaniesForClient(Guid ClientID)
        {
            // Loads every company of a client, each with its discounts fetched on a separate
            // connection.
            TwoStepCompanyDataList companies = new TwoStepCompanyDataList();

            using (SqlConnection myConnection = GetSqlConnection())
            using (SqlCommand myCommand = new SqlCommand("dbo.GetCompany", myConnection))
            {
                myCommand.CommandType = CommandType.StoredProcedure;
                myCommand.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                using (SqlDataReader myReader = myCommand.ExecuteReader())
                {
                    while (myReader.Read())
                    {
                        TwoStepCompanyData co = new TwoStepCompanyData();

                        FillTwoStepCompanyFromDataReader(myReader, co);
                        // Each company costs one extra round trip for its discounts, so a client
                        // with N companies takes N+1 procedure calls.
                        co.Discounts = GetTwoStepCompanyDiscounts(co.CompanyID);

                        companies.Add(co);

                    }
                    myReader.Close();
                    // The explicit Close comes before the using block's Dispose, which would close
                    // the connection anyway.
                    myConnection.Close();
                }

            }

            return companies;
        }

        private void FillTwoStepCompanyFromDataReader(SqlDataReader reader, TwoStepCompanyData company)
        {
            // ClientID, CompanyID and CompanyName are unboxed without NULL checks, so the
            // procedure must return them. The remaining columns are optional.
            company.ClientID = (Guid)reader["ClientID"];
            company.CompanyID = (Guid)reader["CompanyID"];
            company.CompanyName = (string)reader["CompanyName"];

            if (reader["CompanyAddress1"] != System.DBNull.Value)
                company.CompanyAddress1 = (string)reader["CompanyAddress1"];
            if (reader["CompanyAddress2"] != System.DBNull.Value)
                company.CompanyAddress2 = (string)reader["CompanyAddress2"];
            if (reader["CompanyAddress3"] != System.DBNull.Value)
                company.CompanyAddress3 = (string)reader["CompanyAddress3"];
            if (reader["CompanyCity"] != System.DBNull.Value)
                company.CompanyCity = (string)reader["CompanyCity"];
            if (reader["CompanyState"] != System.DBNull.Value)
                company.CompanyState = (string)reader["CompanyState"];
            if (reader["CompanyFax"] != System.DBNull.Value)
                company.CompanyFax = (string)reader["CompanyFax"];
            if (reader["CompanyPhone"] != System.DBNull.Value)
                company.CompanyPhone = (string)reader["CompanyPhone"];
            if (reader["CompanyZip"] != System.DBNull.Value)
                company.CompanyZip = (string)reader["CompanyZip"];
            if (reader["CompanyEmail"] != System.DBNull.Value)
                company.CompanyEmail = (string)reader["CompanyEmail"];
            if (reader["IntegrationID"] != System.DBNull.Value)
                company.CompanyIntegrationID = (string)reader["IntegrationID"];
            // OrderAckType goes through its string form and int.Parse, which accepts any integer
            // column type.
            if (reader["OrderAckType"] != System.DBNull.Value)
                company.OrderAckType = int.Parse(reader["OrderAckType"].ToString());
            if (reader["IntegrationID2"] != System.DBNull.Value)
                company.CompanyIntegrationID2 = (string)reader["IntegrationID2"];

            if (reader["CompanyCountry"] != System.DBNull.Value)
                company.CompanyCountry = (string)reader["CompanyCountry"];

            // The markup enums are cast from integers without range checks, so an unexpected
            // stored number becomes an undefined enum value instead of an error.
            if (reader["MarkupType"] != System.DBNull.Value)
                company.MarkupType = (TwoStepCompanyMarkupTypes)(Convert.ToInt32(reader["MarkupType"]));
            if (reader["MarkupPriceType"] != System.DBNull.Value)
                company.MarkupPriceType = (TwoStepCompanyMarkupPriceTypes)(Convert.ToInt32(reader["MarkupPriceType"]));
            // These four markup columns are unboxed as Decimal, so they must be SQL money or
            // decimal. The two-step values below use Convert.ToDecimal and accept any numeric
            // type.
            if (reader["PresetMarkupAmount"] != System.DBNull.Value)
                company.PresetMarkupAmount = (Decimal)reader["PresetMarkupAmount"];
            if (reader["PresetMarkupPercentage"] != System.DBNull.Value)
                company.PresetMarkupPercentage = (Decimal)reader["PresetMarkupPercentage"];
            if (reader["MinMarkupAmount"] != System.DBNull.Value)
                company.MinMarkupAmount = (Decimal)reader["MinMarkupAmount"];
            if (reader["MinMarkupPercentage"] != System.DBNull.Value)
                company.MinMarkupPercentage = (Decimal)reader["MinMarkupPercentage"];
            if (reader["MaxMarkupAmount"] != System.DBNull.Value)
                company.MaxMarkupAmount = (Decimal)reader["MaxMarkupAmount"];
            if (reader["MaxMarkupPercentage"] != System.DBNull.Value)
                company.MaxMarkupPercentage = (Decimal)reader["MaxMarkupPercentage"];
            if (reader["TwoStepMarkupAmt"] != System.DBNull.Value)
                company.TwoStepMarkupAmt = Convert.ToDecimal(reader["TwoStepMarkupAmt"]);
            if (reader["TwoStepMarkupPct"] != System.DBNull.Value)
                company.TwoStepMarkupPct = Convert.ToDecimal(reader["TwoStepMarkupPct"]);
        }
        #endregion

        /// <summary>
        /// Engineer status is an exact substring match on the serialized element. A different
        /// attribute spacing, quote style or value in the XML does not match, and a null argument
        /// throws.
        /// </summary>
        private bool IsEngineer(string sSecurityXML)
        {
            // Note: This was copied out of the DataAccessAdvanced layer to here.
            //       DataAccessAdvanced can then call up to UserManagement rather than
            //       DataAccessAdvanced having to do all the functionality.
            return sSecurityXML.Contains("<Engineer value=\"1\" />");
        }

        // Open a connection to the database
        private SqlConnection GetSqlConnection()
        {
            // Returns an already opened connection. Every caller owns it and must dispose it,
            // which each does with a using block.
            SqlConnection myConnection = new SqlConnection(m_sDBConnection);
            myConnection.Open();

            return myConnection;
        }

        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            // Adds the parameter with an explicit SqlDbType and then sets its value through the
            // collection indexer by name.
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        /// <summary>
        /// Pass-through to the remote layer. A null clientId is forwarded as null, and the remote
        /// layer decides how it is handled.
        /// </summary>
        public UserToTwoStepCompanyList GetTwoStepCompaniesForUser(Guid userId, Guid? clientId = null)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).GetTwoStepCompaniesForUser(userId, clientId);
            }
        }
        /// <summary>
        /// Pass-through; setDefault is forwarded to the remote layer as given.
        /// </summary>
        public bool SaveUserTwoStepCompany(Guid userId, Guid twoStepCompanyId, bool setDefault)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).SaveUserTwoStepCompany(userId, twoStepCompanyId, setDefault);
            }
        }
        /// <summary>
        /// Forwards to the remote layer with false fixed as the middle argument.
        /// </summary>
        public Guid GetDefaultTwoStepCompanyID(Guid userId, Guid clientId)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).GetDefaultTwoStepCompanyID(userId, false, clientId);
            }
        }

        /// <summary>
        /// This function has been created to ensure that a user name address is not duplicated with in a domain.
        /// </summary>
        /// <param name="userId">Unique Guid identity of the user</param>
        /// <param name="userEmail">The email address that is to be checked for unique qualities with the domain of the Email Address</param>
        /// <returns>Returns if the Email Address is already in use</returns>
        public bool UserEmailAddressIsUnique(Guid userId, string userEmail)
        {
            // Pass-through; the uniqueness rule for the email address is applied in the remote
            // layer.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).UserEmailAddressIsUnique(userId, userEmail);
            }
        }

        /// <summary>
        /// This function has been created to ensure that a integration id is not duplicated with in a domain.  
        /// </summary>
        /// <param name="userId">Unique Guid identity of the user</param>
        /// <param name="userIntegrationId">The Integration Id that is to be checked for unique qualities within the domain of the email address.</param>
        /// <returns>Returns if the Integration Id is unique with the Users Email Domain.</returns>
        public bool UserIntegrationIdIsUnique(Guid userId, string userIntegrationId)
        {
            // Pass-through; the remote layer decides whether the integration ID is unique.
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).UserIntegrationIdIsUnique(userId, userIntegrationId);
            }
        }

        /// <summary>
        /// Pass-through; the boolean result comes from the remote layer.
        /// </summary>
        public bool RemoveTwoStepCompanyForUser(Guid userId, Guid twoStepCompanyId)
        {
            using (RemoteDataAccessSQL g_RemoteDataAccessSQL = GetRemoteDataAccessSQL())
            {
                return ((ARemoteDataAccessSQL)g_RemoteDataAccessSQL).RemoveTwoStepCompanyForUser(userId, twoStepCompanyId);
            }
        }

        /// <summary>
        /// Builds an accessor with no user or machine. Used for calls that do not depend on a
        /// particular user's context.
        /// </summary>
        private RemoteDataAccessSQL GetRemoteDataAccessSQL()
        {
            return GetRemoteDataAccessSQL(Guid.Empty, Guid.Empty);
        }

        /// <summary>
        /// Builds an accessor bound to a user, as CheckForSecurity needs for reading that user's
        /// security XML.
        /// </summary>
        private RemoteDataAccessSQL GetRemoteDataAccessSQL(Guid UserID)
        {
            return GetRemoteDataAccessSQL(UserID, Guid.Empty);
        }

        private RemoteDataAccessSQL GetRemoteDataAccessSQL(Guid UserID, Guid MachineID)
        {
            // A new accessor is created for every call and initialized with this instance's
            // connection string and configuration. The caller owns it and must dispose it.
            RemoteDataAccessSQL Impl = new RemoteDataAccessSQL();
            Impl.UserID = UserID;
            Impl.MachineID = MachineID;
            Impl.Initialize(m_sDBConnection, m_oAppConfig);
            return Impl;
        }
    }
}
