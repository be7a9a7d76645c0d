/*
 * Reads and writes quote, client, shipping, discount-code and excluded-date rows in a SQL Server
 * database, and maps result columns onto the program's info objects. Each public method opens its
 * own SqlConnection, from sDataBaseLocation or GetSqlConnection, inside a using block, so the
 * connection is disposed even when a query throws. Many of the readers hold m_oLockObject for the
 * whole connection lifetime, so those calls run one at a time on a shared instance. Private
 * overloads take an already open connection and never lock, which lets
 * GetClientInformationPassedToConfigurator gather client, shipping, discount, promotion and
 * warranty data over one connection. Columns that come back as DBNull are skipped, so the target
 * object keeps its constructor defaults for them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using System.Security;
using System.Data;
using System.Data.SqlClient;

using TormeVex;
using ZALDETIA.IDataAccess;
using TormeVex.NameValue;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region Class member declarations

        #endregion //Class member declarations

        #region Properties


        #endregion

        #region Class methods

        /// <summary>
        /// Returns every quote that has a number, sorted by QuoteNumber; an empty Quotes table
        /// yields an empty list, never null.
        /// </summary>
        public override QuoteInfoList GetQuoteIDs()
        {
            QuoteInfoList list;
            // The lock is held from connection open to the last row read, so this call waits for
            // any other locked method on the same instance to finish.
            lock (m_oLockObject)
            {
                list = new QuoteInfoList();

                using (SqlConnection cn = new SqlConnection())
                {
                    cn.ConnectionString = sDataBaseLocation;
                    cn.Open();

                    // The "quotenumber is not null" filter is what keeps GetString(1) below from
                    // throwing on a DBNull value.
                    using (SqlCommand cmd = new SqlCommand("Select QuoteID, quotenumber from Quotes where quotenumber is not null order by QuoteNumber", cn))
                    {

                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = System.Data.CommandType.Text;

                        using (SqlDataReader sdr = cmd.ExecuteReader())
                        {
                            QuoteInfo info;
                            while (sdr.Read())
                            {
                                info = new QuoteInfo();
                                // Ordinals 0 and 1 follow the select list order; GetGuid throws
                                // InvalidCastException unless QuoteID is a uniqueidentifier
                                // column.
                                info.QuoteID = sdr.GetGuid(0);
                                info.QuoteNumber = sdr.GetString(1);

                                list.Add(info);
                            }

                            // The explicit Close calls are redundant with the enclosing using
                            // blocks, which close the reader and connection on dispose anyway.
                            sdr.Close();
                            cn.Close();
                        }
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Turns the enum into its integer value and looks up the matching Configurators row. For
        /// example, a type whose underlying value is 2 filters on "ConfiguratorType = 2". Only the
        /// first row read is used, and with no ORDER BY the choice among several matches is not
        /// fixed.
        /// </summary>
        public override Guid GetConfiguratorID(ConfiguratorTypes type)
        {
            lock (m_oLockObject)
            {

                // Guid.Empty is what callers get back when no configurator row matches the type.
                Guid guid = Guid.Empty;

                using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
                {

                    cn.Open();

                    using (SqlCommand cmd = new SqlCommand("Select ConfiguratorID from Configurators where ConfiguratorType = " + Convert.ToInt32(type).ToString(), cn))
                    {
                        cmd.CommandType = System.Data.CommandType.Text;

                        using (SqlDataReader sdr = cmd.ExecuteReader())
                        {
                            if (sdr.Read())
                            {
                                guid = sdr.GetGuid(0);
                            }

                            sdr.Close();
                            cn.Close();
                        }
                    }
                }

                return guid;
            }
        }

        /// <summary>
        /// Loads a client in three steps over the caller's connection: the Clients row, the parent
        /// links from ClientsToClients, and the groupings. It neither locks nor opens nor closes
        /// the connection, so the caller must pass an open connection and handle locking.
        /// </summary>
        private ClientInfo GetConfiguratorClientInfo(Guid ClientID, System.Data.SqlClient.SqlConnection pplusConn)
        {
            ClientInfo clientinfo = new ClientInfo();

            // ClientID is set before the query, so an unknown ID still returns an object carrying
            // the requested ID, with every other field at its default.
            clientinfo.ClientID = ClientID;
            // The GetString ordinals 1 to 5 used below depend on this exact column order;
            // inserting a column ahead of CurrencyCode would shift them.
            using (SqlCommand cmd = new SqlCommand("SELECT Clients.ClientID, Clients.ClientName, Clients.BillName, Clients.IntegrationID, Clients.BillCountry, Clients.CurrencyCode, Clients.Tax1, Clients.Tax2, Clients.TaxID, "
                + " Clients.ExtraField1, Clients.ExtraField2, Clients.ExtraField3, Clients.ExtraField4, Clients.ExtraField5, Clients.ExtraField6, Clients.ExtraField7, Clients.ExtraField8, Clients.ExtraField9, Clients.ExtraField10, Clients.ExtraField11, Clients.ExtraField12, Clients.ExtraField13, Clients.ExtraField14, Clients.ExtraField15, Clients.ExtraField16, Clients.ExtraField17, Clients.ExtraField18, Clients.ExtraField19, Clients.ExtraField20, Clients.ExtraField21, Clients.ExtraField22, Clients.ExtraField23, Clients.ExtraField24, Clients.ExtraField25, Clients.ExtraFieldLarge, Clients.ReleaseScreensOption"
                + ", Clients.IntegrationID2"
                + " FROM Clients WHERE Clients.ClientID = @ClientID", pplusConn))
            {
                SqlParameter parClientID = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                parClientID.Value = ClientID;
                cmd.Parameters.Add(parClientID);
                cmd.CommandType = System.Data.CommandType.Text;

                using (SqlDataReader sdr = cmd.ExecuteReader())
                {
                    if (sdr.Read())
                    {
                        // The null check looks the column up by name, but the read uses an
                        // ordinal, so the two must stay in step with the select list.
                        if (sdr["ClientName"] != DBNull.Value)
                            clientinfo.ClientName = sdr.GetString(1);

                        if (sdr["BillName"] != DBNull.Value)
                            clientinfo.BillingName = sdr.GetString(2);

                        if (sdr["IntegrationID"] != DBNull.Value)
                            clientinfo.IntegrationID = sdr.GetString(3);

                        if (sdr["BillCountry"] != DBNull.Value)
                            clientinfo.Country = sdr.GetString(4);

                        if (sdr["CurrencyCode"] != DBNull.Value)
                            clientinfo.CurrencyCode = sdr.GetString(5);

                        // Convert.ToSingle accepts any numeric column type and narrows it to
                        // float. The shipping overload reads its tax columns as double instead.
                        if (sdr["Tax1"] != DBNull.Value)
                            clientinfo.Tax1 = Convert.ToSingle(sdr["Tax1"]);

                        if (sdr["Tax2"] != DBNull.Value)
                            clientinfo.Tax2 = Convert.ToSingle(sdr["Tax2"]);

                        if (sdr["TaxID"] != DBNull.Value)
                            clientinfo.TaxID = (String)sdr["TaxID"];

                        // Builds the names ExtraField1 to ExtraFieldN. For example, i = 3 reads
                        // "ExtraField3" and stores it through set_ExtraField(3, ...). The select
                        // names 25 such columns, so NumberOfExtraFields above 25 makes the name
                        // lookup throw IndexOutOfRangeException.
                        for (int i = 1; i <= NumberOfExtraFields; i++)
                        {
                            string extraField = "ExtraField" + i.ToString();
                            if (sdr[extraField] != DBNull.Value)
                                clientinfo.set_ExtraField(i, sdr[extraField].ToString());
                        }

                        if (sdr["ExtraFieldLarge"] != DBNull.Value)
                            clientinfo.ExtraFieldLarge = (String)sdr["ExtraFieldLarge"];

                        // The stored integer is cast to the enum with no range check, so a number
                        // with no matching member still becomes an enum value.
                        if (sdr["ReleaseScreensOption"] != DBNull.Value)
                            clientinfo.ReleaseScreensOption = (ReleaseScreensOption)Convert.ToInt32(sdr["ReleaseScreensOption"]);

                        if (sdr["IntegrationID2"] != DBNull.Value)
                            clientinfo.IntegrationID2 = Convert.ToString(sdr["IntegrationID2"]);
                    }

                }
            }

            // This second command can run only because the first reader was disposed at the end of
            // its using block; without MARS a connection allows just one open reader.
            using (SqlCommand cmd = new SqlCommand("SELECT ClientID AS ParentClientID FROM ClientsToClients WHERE ChildClientID = @ClientID", pplusConn))
            {
                cmd.Parameters.Add(new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier) { Value = ClientID });
                cmd.CommandType = System.Data.CommandType.Text;

                using (SqlDataReader sdr = cmd.ExecuteReader())
                {
                    // A child client may have several parents. Each non-null row adds one NameGUID
                    // with only its ID filled in.
                    while (sdr.Read())
                    {
                        if (sdr["ParentClientID"] != System.DBNull.Value)
                            clientinfo.ParentClientIDs.Add(new TormeVex.NameValue.NameGUID() { ID = (Guid)sdr["ParentClientID"] });
                    }
                }
            }

            // Hands the same open connection and this object's Groupings collection to the static
            // helper before returning.
            RemoteDataAccessSQLStatic.GetClientGroupingsForClient(pplusConn, ClientID, clientinfo.Groupings);
            return clientinfo;
        }

        /// <summary>
        /// Public entry point: it takes the lock, gets a connection from GetSqlConnection and
        /// disposes it after the private overload returns. A return inside a using block still runs
        /// Dispose.
        /// </summary>
        public override ClientInfo GetConfiguratorClientInfo(Guid ClientID)
        {

            lock (m_oLockObject)
            {

                using (SqlConnection pplusConn = GetSqlConnection())
                    return GetConfiguratorClientInfo(ClientID, pplusConn);
            }


        }

        /// <summary>
        /// Assembles everything the configurator needs for one client over a single connection,
        /// calling the private overloads directly and taking no lock of its own. Discounts are
        /// appended in a fixed order: client discounts first, then ship-address discounts, then
        /// promotion discounts.
        /// </summary>
        public override ClientInformationPassedToConfigurator GetClientInformationPassedToConfigurator(Guid ClientID, Guid ClientShippingID, bool GetClientShippingInfo, DateTime EffectiveDate, bool LoadWarranties, List<int> forcedPromotions)
        {
            ClientInformationPassedToConfigurator clientinfo = new ClientInformationPassedToConfigurator();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                ClientInfo clientInfo = this.GetConfiguratorClientInfo(ClientID, pplusConn);
                // Shipping details are loaded only when the flag is true and a shipping ID is
                // given; otherwise DatabaseShippingInfo keeps whatever value the loaded ClientInfo
                // already has.
                if (GetClientShippingInfo == true && ClientShippingID != Guid.Empty)
                    clientInfo.DatabaseShippingInfo = this.GetConfiguratorClientShippingInfo(ClientShippingID, pplusConn);

                DiscountInfoList discounts = new DiscountInfoList();
                discounts.AddRange(this.GetDiscountsForClient(ClientID, EffectiveDate, pplusConn));

                // Ship-address discounts depend only on a non-empty ClientShippingID, not on the
                // GetClientShippingInfo flag.
                if (ClientShippingID != Guid.Empty)
                    discounts.AddRange(this.GetDiscountsForClientShipAddr(ClientShippingID, EffectiveDate, pplusConn));

                PromotionList promotions;
                DiscountInfoList promotionDiscounts;

                // Promotions and their derived discounts both come back through the out
                // parameters, and forcedPromotions is passed through unchanged.
                this.GetActivePromotions(ClientID, EffectiveDate, out promotions, out promotionDiscounts, forcedPromotions, pplusConn);

                discounts.AddRange(promotionDiscounts);

                clientinfo.ClientInfo = clientInfo;
                clientinfo.Discounts = discounts;
                clientinfo.Promotions = promotions;

                // When LoadWarranties is false, callers get an empty WarrantyList rather than
                // null.
                clientinfo.Warranties = LoadWarranties == true ? this.GetWarrantiesAvailable(ClientID, pplusConn) : new WarrantyList();
            }

            return clientinfo;
        }

        /// <summary>
        /// Runs the stored procedure and reads ExtraField1 to ExtraField5 from its first row only,
        /// skipping nulls. The result is compacted: if ExtraField2 is null, ExtraField3's value
        /// lands at index 1. No row gives an empty list.
        /// </summary>
        public override List<string> GetClientShippingExtraFields(Guid shippingID)
        {
            lock (m_oLockObject)
            {

                List<string> extraFields = new List<string>();
                using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
                {
                    pplusConn.Open();

                    using (SqlCommand cmd = new SqlCommand("GetClientShippingExtraFields", pplusConn))
                    {
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;

                        // AddWithValue infers the uniqueidentifier parameter type from the Guid
                        // value.
                        cmd.Parameters.AddWithValue("@ShippingID", shippingID);

                        using (SqlDataReader sdr = cmd.ExecuteReader())
                        {
                            if (sdr.Read())
                            {
                                for (int i = 1; i <= 5; i++)
                                {
                                    string extraField = "ExtraField" + i.ToString();
                                    // The direct string cast requires these columns to be a text
                                    // type; a non-string column would throw InvalidCastException.
                                    if (sdr[extraField] != DBNull.Value)
                                        extraFields.Add((string)sdr[extraField]);
                                }
                            }
                            sdr.Close();
                            pplusConn.Close();
                        }
                    }
                }
                return extraFields;
            }
        }

        /// <summary>
        /// Reads one shipping row through a stored procedure on the caller's open connection,
        /// without locking. An unknown ID returns a ClientShippingInfo with every field at its
        /// default.
        /// </summary>
        private ClientShippingInfo GetConfiguratorClientShippingInfo(Guid ShippingID, SqlConnection pplusConn)
        {
            ClientShippingInfo clientshippingInfo = new ClientShippingInfo();

            using (SqlCommand cmd = new SqlCommand("GetConfiguratorClientShippingInfo", pplusConn))
            {
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                cmd.Parameters.AddWithValue("@ShippingID", ShippingID);

                using (SqlDataReader sdr = cmd.ExecuteReader())
                {
                    if (sdr.Read())
                    {
                        if (sdr["Name"] != DBNull.Value)
                            clientshippingInfo.Name = (string)sdr["Name"];

                        if (sdr["Country"] != DBNull.Value)
                            clientshippingInfo.Country = (string)sdr["Country"];

                        if (sdr["State"] != DBNull.Value)
                            clientshippingInfo.State = (string)sdr["State"];

                        if (sdr["Zip"] != DBNull.Value)
                            clientshippingInfo.Zip = (string)sdr["Zip"];

                        // Tax values are widened to double here, unlike the float Tax1/Tax2 in the
                        // client overload.
                        if (sdr["Tax1"] != DBNull.Value)
                            clientshippingInfo.Tax1 = Convert.ToDouble(sdr["Tax1"]);

                        if (sdr["Tax2"] != DBNull.Value)
                            clientshippingInfo.Tax2 = Convert.ToDouble(sdr["Tax2"]);

                        if (sdr["TaxID"] != DBNull.Value)
                            clientshippingInfo.TaxID = (String)sdr["TaxID"];

                        if (sdr["ExtraField1"] != DBNull.Value)
                            clientshippingInfo.ExtraField1 = (string)sdr["ExtraField1"];

                        if (sdr["ExtraField2"] != DBNull.Value)
                            clientshippingInfo.ExtraField2 = (string)sdr["ExtraField2"];

                        if (sdr["ExtraField3"] != DBNull.Value)
                            clientshippingInfo.ExtraField3 = (string)sdr["ExtraField3"];

                        if (sdr["ExtraField4"] != DBNull.Value)
                            clientshippingInfo.ExtraField4 = (string)sdr["ExtraField4"];

                        if (sdr["ExtraField5"] != DBNull.Value)
                            clientshippingInfo.ExtraField5 = (string)sdr["ExtraField5"];

                        if (sdr["ShippingBranchName"] != DBNull.Value)
                            clientshippingInfo.ShippingBranchName = (string)sdr["ShippingBranchName"];

                    }
                }
            }

            return clientshippingInfo;
        }

        /// <summary>
        /// Public wrapper that takes the lock and a fresh connection, then delegates to the private
        /// overload; the connection is disposed when the overload returns.
        /// </summary>
        public override ClientShippingInfo GetConfiguratorClientShippingInfo(Guid ShippingID)
        {

            lock (m_oLockObject)
            {
                using (SqlConnection pplusConn = GetSqlConnection())
                    return GetConfiguratorClientShippingInfo(ShippingID, pplusConn);
            }
        }

        /// <summary>
        /// Returns every Clients column for one client as a DataSet table named "Clients". That
        /// table has no rows when the ID is unknown. This method takes no lock.
        /// </summary>
        public override System.Data.DataSet GetClientBilling2(Guid ClientID)
        {
            DataSet ds;
            using (SqlConnection cn = new SqlConnection())
            {
                cn.ConnectionString = sDataBaseLocation;
                cn.Open();

                using (SqlCommand cmd = new SqlCommand("select clients.* from clients where clientid = @ClientID", cn))
                {

                    SqlParameter parClientID = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                    parClientID.Value = ClientID;
                    cmd.Parameters.Add(parClientID);
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = System.Data.CommandType.Text;

                    SqlDataAdapter sda = new SqlDataAdapter(cmd);
                    ds = new DataSet();
                    // Fill leaves an already open connection open, which is why the connection is
                    // closed explicitly afterwards.
                    sda.Fill(ds, "Clients");

                    cn.Close();
                }
            }
            return ds;
        }

        /// <summary>
        /// Builds a select of the fixed billing columns plus ExtraField1 to ExtraFieldN and maps
        /// one row onto a Clients object. An unknown ID returns a Clients object with default
        /// fields, including ClientID.
        /// </summary>
        public override Clients GetClientBilling(Guid ClientID)
        {
            Clients client = new Clients();
            StringBuilder sbSQL = new StringBuilder();
            using (SqlConnection cn = new SqlConnection())
            {
                cn.ConnectionString = sDataBaseLocation;
                cn.Open();
                sbSQL.Append("SELECT ClientID, ClientName, BillName, BillAddress1, BillAddress2, BillAddress3, " +
                    "BillCity, BillCounty, BillState, BillZip, BillPhone, BillFax, IntegrationID, IntegrationID2, IntegrationID3, tax1, tax2, ExtraData, Comment, ClientTerms, " +
                    "CreditHold, CreditLimit, HasCreditLimit, ProductionPriority, CurrencyCode, Email, TaxExempt, DefaultSalesRep, QuoteClientMarkupSetupChargePct, BillMobilePhone");

                // For example, NumberOfExtraFields = 3 appends ", ExtraField1, ExtraField2,
                // ExtraField3" to the column list.
                for (int i = 1; i <= NumberOfExtraFields; i++)
                {
                    sbSQL.Append(", ExtraField" + i.ToString());
                }

                // WITH (NOLOCK) reads without taking shared locks, so the row may reflect
                // uncommitted changes. Guid.ToString yields the hyphenated 36-character form,
                // which SQL Server converts to uniqueidentifier.
                sbSQL.Append(" FROM Clients WITH (NOLOCK) WHERE ClientID = '" + ClientID.ToString() + "'");

                using (SqlCommand cmd = new SqlCommand(sbSQL.ToString(), cn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = System.Data.CommandType.Text;

                    using (SqlDataReader sdr = cmd.ExecuteReader())
                    {
                        if (sdr.Read())
                        {
                            // ClientID is read without a DBNull check because it is the filter
                            // column of the matched row.
                            client.ClientID = (Guid)sdr["ClientID"];
                            if (sdr["TaxExempt"] != DBNull.Value)
                                client.TaxExempt = Convert.ToBoolean(sdr["TaxExempt"]);

                            if (sdr["DefaultSalesRep"] != DBNull.Value)
                                client.DefaultSalesRep = (Guid)sdr["DefaultSalesRep"];

                            if (sdr["ClientName"] != DBNull.Value)
                                client.ClientName = (string)sdr["ClientName"];

                            if (sdr["BillName"] != DBNull.Value)
                                client.BillName = (string)sdr["BillName"];

                            if (sdr["BillAddress1"] != DBNull.Value)
                                client.BillAddress1 = (string)sdr["BillAddress1"];

                            if (sdr["BillAddress2"] != DBNull.Value)
                                client.BillAddress2 = (string)sdr["BillAddress2"];

                            if (sdr["BillAddress3"] != DBNull.Value)
                                client.BillAddress3 = (string)sdr["BillAddress3"];

                            if (sdr["BillCity"] != DBNull.Value)
                                client.BillCity = (string)sdr["BillCity"];

                            if (sdr["BillCounty"] != DBNull.Value)
                                client.BillCounty = (string)sdr["BillCounty"];

                            if (sdr["BillState"] != DBNull.Value)
                                client.BillState = (string)sdr["BillState"];

                            if (sdr["BillZip"] != DBNull.Value)
                                client.BillZip = (string)sdr["BillZip"];

                            if (sdr["BillPhone"] != DBNull.Value)
                                client.BillPhone = (string)sdr["BillPhone"];

                            if (sdr["BillMobilePhone"] != DBNull.Value)
                                client.BillMobilePhone = (string)sdr["BillMobilePhone"];

                            if (sdr["BillFax"] != DBNull.Value)
                                client.BillFax = (string)sdr["BillFax"];

                            // Tax is stored as text through Convert.ToString, which uses the
                            // current culture; 7.5 becomes "7.5" or "7,5" depending on that
                            // culture.
                            if (sdr["Tax1"] != DBNull.Value)
                                client.Tax1 = Convert.ToString(Convert.ToDouble(sdr["Tax1"]));

                            if (sdr["Tax2"] != DBNull.Value)
                                client.Tax2 = Convert.ToString(Convert.ToDouble(sdr["Tax2"]));

                            if (sdr["IntegrationID"] != DBNull.Value)
                                client.IntegrationID = (string)sdr["IntegrationID"];

                            if (sdr["IntegrationID2"] != DBNull.Value)
                                client.IntegrationID2 = (string)sdr["IntegrationID2"];

                            if (sdr["IntegrationID3"] != DBNull.Value)
                                client.IntegrationID3 = (string)sdr["IntegrationID3"];

                            if (sdr["ExtraData"] != DBNull.Value)
                                client.ExtraData = (string)sdr["ExtraData"];

                            if (sdr["Comment"] != DBNull.Value)
                                client.Comment = (string)sdr["Comment"];

                            if (sdr["ClientTerms"] != DBNull.Value)
                                client.ClientTerms = (string)sdr["ClientTerms"];

                            if (sdr["CreditHold"] != DBNull.Value)
                                client.CreditHold = Convert.ToBoolean(sdr["CreditHold"]);

                            if (sdr["CreditLimit"] != DBNull.Value)
                                client.CreditLimit = Convert.ToDouble(sdr["CreditLimit"]);

                            if (sdr["HasCreditLimit"] != DBNull.Value)
                                client.HasCreditLimit = Convert.ToBoolean(sdr["HasCreditLimit"]);

                            if (sdr["ProductionPriority"] != DBNull.Value)
                                client.ProductionPriority = Convert.ToInt32(sdr["ProductionPriority"]);

                            // The check uses "Email" but the read uses "email"; the reader's name
                            // lookup falls back to a case-insensitive match, so both resolve to
                            // the same column.
                            if (sdr["Email"] != DBNull.Value)
                                client.Email = (string)sdr["email"];

                            if (sdr["QuoteClientMarkupSetupChargePct"] != DBNull.Value)
                                client.QuoteClientMarkupSetupCharge = Convert.ToDouble(sdr["QuoteClientMarkupSetupChargePct"]);

                            // CurrencyCode is first tried as a numeric string, so "2" becomes
                            // (CurrencyCodeTypes)2. When parsing fails, the text "US" maps to
                            // USDollar and "CDN" maps to CanadianDollar. Any other text leaves
                            // CurrencyCode at its default.
                            if (sdr["CurrencyCode"] != DBNull.Value)
                            {
                                try
                                {
                                    client.CurrencyCode = (CurrencyCodeTypes)int.Parse((string)sdr["CurrencyCode"]);
                                }
                                catch
                                {
                                    switch ((string)sdr["CurrencyCode"])
                                    {
                                        case "US":
                                            client.CurrencyCode = CurrencyCodeTypes.USDollar;
                                            break;
                                        case "CDN":
                                            client.CurrencyCode = CurrencyCodeTypes.CanadianDollar;
                                            break;
                                    }
                                }
                            }

                            // Maps the 1-based column names onto the 0-based array, so ExtraField1
                            // lands at index 0. ExtraFields therefore needs at least
                            // NumberOfExtraFields slots.
                            for (int i = 1; i <= NumberOfExtraFields; i++)
                            {
                                string extraField = "ExtraField" + i.ToString();
                                if (sdr[extraField] != DBNull.Value)
                                    client.ExtraFields[i - 1] = sdr[extraField].ToString();
                            }
                        }

                        sdr.Close();
                        cn.Close();
                    }
                }
            }
            return client;
        }

        /// <summary>
        /// Opens a connection and hands it to DiscountCodeDataAccess. The sync flag is true only
        /// when AppConfig exists and its data-sync setting asks for discount data to go to the ERP.
        /// </summary>
        public override void DeleteDiscountCode(Guid ID)
        {

            using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
            {
                cn.Open();
                //-- determine if we should sync this data to the ERP by checking for a config entry ----
                bool syncDiscountToERP = this.AppConfig != null && this.AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP;

                DiscountCodeDataAccess.DeleteDiscountCode(cn,syncDiscountToERP,ID);
            }

        }

        /// <summary>
        /// Deletes one excluded date by ID. A missing ID affects zero rows without error, and
        /// UpdateUsersLastServerUpdate still runs on the same connection afterwards.
        /// </summary>
        public override void DeleteExclusionDate(int ID)
        {
            using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
            {
                cn.Open();

                using (SqlCommand cmd = new SqlCommand("delete from ExcludedDates where ID = " + ID.ToString(), cn))
                {

                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.ExecuteNonQuery();
                    UpdateUsersLastServerUpdate(cn);
                    cn.Close();
                }
            }
        }


        /// <summary>
        /// A null discount code returns before any connection is created. The connection comes from
        /// GetSqlConnection, and the shared helper does the add-or-edit work using the same ERP
        /// sync flag rule as DeleteDiscountCode.
        /// </summary>
        public override void AddEditDiscountCode(DiscountCode discountCode)
        {
            if (discountCode == null)
                return;

            using (SqlConnection cn = GetSqlConnection())
            {
                //-- determine if we should sync this data to the ERP by checking for a config entry ----
                bool syncDiscountToERP = this.AppConfig != null && this.AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP;

                DiscountCodeDataAccess.AddEditDiscountCode(cn, syncDiscountToERP, discountCode);
            }

        }

        /// <summary>
        /// Adds or replaces an excluded date. It selects the row with the given ID; if there is
        /// none, a new row is created, and if there is one, its ExcludedDay is overwritten.
        /// SqlCommandBuilder then produces the INSERT or UPDATE that sda.Update needs. The ID is
        /// used only for the lookup; a new row gets no ID value from it.
        /// </summary>
        public override void AddExclusionDate(DateTime date, int ID)
        {

            using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
            {
                cn.Open();

                using (SqlCommand cmd = new SqlCommand("select * from ExcludedDates where id = " + ID.ToString(), cn))
                {

                    cmd.CommandType = System.Data.CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;

                    SqlDataAdapter sda = new SqlDataAdapter(cmd);
                    // The builder derives INSERT and UPDATE commands from the select, which
                    // requires the result to include a key or unique column of ExcludedDates.
                    SqlCommandBuilder scb = new SqlCommandBuilder(sda);
                    DataSet ds = new DataSet();

                    sda.Fill(ds, "ExcludedDates");

                    DataRow drData = null;
                    bool bData;

                    if (ds.Tables[0].Rows.Count == 0)
                    {
                        bData = false;
                        drData = ds.Tables[0].NewRow();
                    }
                    else
                    {
                        drData = ds.Tables[0].Rows[0];
                        bData = true;
                    }

                    // The date is set on both paths before the row is added, so a new row enters
                    // the table already filled in.
                    drData["ExcludedDay"] = date;

                    if (!bData)
                        ds.Tables[0].Rows.Add(drData);

                    // Update sends an INSERT for a row in the Added state and an UPDATE for a
                    // modified existing row. The users' last-update mark is then refreshed on the
                    // same connection.
                    sda.Update(ds, "ExcludedDates");
                    UpdateUsersLastServerUpdate(cn);

                    cn.Close();
                }
            }
        }

        /// <summary>
        /// Looks up a code's description by exact name, where the BrandID either matches or is
        /// NULL. For example, BrandID 4 accepts rows with BrandID 4 or NULL. If both kinds exist,
        /// whichever row is read first wins, since there is no ORDER BY.
        /// </summary>
        public override string GetDiscountCodeDescription(string Name, int BrandID)
        {

            lock (m_oLockObject)
            {
                string desc = "";

                using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
                {
                    cn.Open();

                    using (SqlCommand cmd = new SqlCommand("select description from DiscountCodes where name = @Name"
                                                            + " AND (BrandID = " + BrandID.ToString() + " OR BrandID IS NULL)", cn))
                    {

                        cmd.CommandType = System.Data.CommandType.Text;
                        // A null Name becomes DBNull, and "name = NULL" matches no row under
                        // default ANSI null handling, so the method then returns "".
                        cmd.Parameters.AddWithValue("@Name", (object)Name ?? DBNull.Value);

                        using (SqlDataReader sdr = cmd.ExecuteReader())
                        {
                            // Returns "" both when nothing matches and when the matched
                            // description is NULL, so callers cannot tell the two apart.
                            if (sdr.Read() && !sdr.IsDBNull(0))
                            {
                                desc = sdr.GetString(0);
                            }

                            sdr.Close();
                            cn.Close();
                        }
                    }
                }

                return desc;
            }
        }

        public override DiscountCodeList GetAllDiscountCodes()
        {

            lock (m_oLockObject)
            {
                using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
                {
                    cn.Open();

                    // The connection is disposed as soon as the helper returns, so the helper must
                    // finish reading everything before it returns.
                    return DiscountCodeDataAccess.GetAllDiscountCodes(cn);
                }
            }
        }

        /// <summary>
        /// Returns all excluded dates in no fixed order. The direct casts need ID to be an int
        /// column and ExcludedDay to be non-null.
        /// </summary>
        public override ExcludedDatesList GetAllExcludedDates()
        {

            lock (m_oLockObject)
            {
                ExcludedDatesList list = new ExcludedDatesList();

                using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
                {
                    cn.Open();

                    using (SqlCommand cmd = new SqlCommand("select ID, ExcludedDay from ExcludedDates", cn))
                    {

                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = System.Data.CommandType.Text;

                        using (SqlDataReader sdr = cmd.ExecuteReader())
                        {
                            while (sdr.Read())
                            {
                                ExcludedDates excludedDates = new ExcludedDates();

                                excludedDates.ID = (int)sdr["ID"];
                                excludedDates.ExcludedDay = (DateTime)sdr["ExcludedDay"];

                                list.Add(excludedDates);
                            }

                            sdr.Close();
                            cn.Close();
                        }
                    }
                }

                return list;
            }
        }

        /// <summary>
        /// Returns the user's company contact columns as a DataSet table named "Users". The table
        /// has zero rows when the user ID is not found.
        /// </summary>
        public override DataSet GetUserCompanyInfo(Guid UserID)
        {

            lock (m_oLockObject)
            {
                DataSet ds;
                using (SqlConnection cn = new SqlConnection(sDataBaseLocation))
                {
                    cn.Open();

                    using (SqlCommand cmd = new SqlCommand("select CompanyName, CompanyAddress1, CompanyAddress2, CompanyAddress3, CompanyCity, CompanyState, CompanyFax, CompanyPhone, CompanyZip, CompanyEmail from users where userid = '" + UserID.ToString() + "'", cn))
                    {

                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = System.Data.CommandType.Text;

                        SqlDataAdapter sda = new SqlDataAdapter(cmd);
                        ds = new DataSet();
                        sda.Fill(ds, "Users");
                    }
                }

                return ds;
            }
        }

        /// <summary>
        /// Sets haschildquotes to 1 when childQuotesCount &gt; 0 and to 0 otherwise; for example, 3
        /// writes 1, while 0 or a negative count writes 0. After the connection is disposed, the
        /// quote's last-update time is stamped with server time and a download message is posted.
        /// Both follow-up steps run even when no quote row matched.
        /// </summary>
        public override void UpdateChildQuoteFlag(Guid quotationID, int childQuotesCount)
        {
            using (SqlConnection cn = new SqlConnection())
            {
                cn.ConnectionString = sDataBaseLocation;
                cn.Open();

                using (SqlCommand cmd = new SqlCommand("update quotes set haschildquotes = " + Convert.ToInt32(childQuotesCount > 0).ToString() + " where quoteid = '" + quotationID.ToString() + "'", cn))
                {

                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = System.Data.CommandType.Text;

                    cmd.ExecuteNonQuery();

                    cn.Close();
                }
            }

            SetLastUpdateTime(quotationID, GetServerTime(), "UpdateChildQuoteFlag");
            PostDownloadQuoteMessage(quotationID);
        }

        #endregion

        #region Operation Override

        /// <summary>
        /// Fills the ref parameters for one line item; if no row comes back, they keep their
        /// incoming values. The query yields the master number, the compressed description and a
        /// child flag. LineNumber is the item's own number for top-level lines and its parent's
        /// number for child lines. The inner JOIN means a line item with no LineItemMaster row
        /// returns nothing.
        /// </summary>
        public override void GetLineItemInfo(Guid gLineItemID, ref string sLineItemNumber, ref string sLineItemDesc, ref bool isLineItemChildLine)
        {
            using (SqlConnection cnn = new SqlConnection(sDataBaseLocation))
            {
                cnn.Open();

                string sSQL = @"
                    SELECT LIM.LineNumber AS MasterNumber
                           , LI.DescriptionComp
                           , CASE WHEN ParentLineItemID IS NULL THEN 0
                                  ELSE 1
                             END AS IsLineItemChildLine
                           , CASE
                                  WHEN ParentLineItemID IS NULL THEN LI.LineNumber
                                  ELSE (SELECT TOP 1 LineNumber
                                        FROM    LineItems LII WITH(NOLOCK)
                                        WHERE   LII.LineItemID = LI.ParentLineItemID)
                             END AS LineNumber
                    FROM   LineItems LI
                           JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID
                    WHERE  LI.LineItemID = @LineItemID";

                using (SqlCommand cmd = new SqlCommand(sSQL, cnn))
                {
                    cmd.CommandType = System.Data.CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;

                    cmd.Parameters.AddWithValue("@LineItemID", gLineItemID);

                    using (SqlDataReader oRead = cmd.ExecuteReader())
                    {
                        while (oRead.Read())
                        {
                            if (sLineItemNumber != null)
                            {
                                sLineItemNumber = ((int)oRead["MasterNumber"]).ToString();
                                sLineItemNumber = sLineItemNumber + " - " + ((int)oRead["LineNumber"]).ToString();
                            }

                            if (oRead["DescriptionComp"] != DBNull.Value)
                            {
                                // The description is stored compressed and is expanded to text
                                // through Zip.UnZipData.
                                sLineItemDesc = Zip.UnZipData((byte[])oRead["DescriptionComp"]);
                            }

                            // The SQL CASE returns 0 or 1, which Convert.ToBoolean maps to false
                            // or true.
                            isLineItemChildLine = Convert.ToBoolean(oRead["IsLineItemChildLine"]);
                        }

                        // This needs a non-null sLineItemDesc from the caller even when the row
                        // has no description. Only CRLF pairs are removed; a lone line feed stays
                        // in the text.
                        if (sLineItemDesc.Length > 0)
                            sLineItemDesc = sLineItemDesc.Replace("\r\n", "");

                        oRead.Close();
                    }
                }
            }
        }

        #endregion
    }
}
