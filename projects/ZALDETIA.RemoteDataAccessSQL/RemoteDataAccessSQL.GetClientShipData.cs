/*
 * Reads client records from SQL Server into data objects: one ship-to address, one client with its
 * billing, credit, integration and pricing settings, the client's quoting preferences, its
 * discount codes, and lists of clients visible to a user. GetClientData is the widest path. It
 * maps the client row and then calls GetClientPreferencesSerialized, which runs
 * GetClientPreferences, which in turn calls GetClientDiscountCodes once per discount context,
 * alongside other per-client loaders. Each method opens its own connection, so these nested calls
 * run on fresh connections while the caller's reader is still open. The two public client-list
 * methods both feed the private GetClientList, which takes a comma-joined ID string. Connections
 * come from GetSqlConnection for ship data, from sDataBaseLocation for client, preference and
 * discount reads, and from ConnectionString for client lists.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Data.SqlTypes;
    using System.Drawing;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Text;

    using ZALDETIA.ApplicationConfiguration;
    using TormeVex;
    using ParadigmPlus = WeltaRia;
    using TormeVex.NameValue;
    using TormeVex.Preferences;
    using TormeVex.Security;
    using ZALDETIA.IDataAccess;
    using WeltaRia.WebCommon;



    using Point = System.Drawing.Point;

    /// <summary>
    /// Summary description for RemoteDataAccess.
    /// </summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Configurator

        /// <summary>
        /// Loads one ship-to address by its key and maps its columns onto a ClientShipData. Only
        /// the first matching row is used. If no row matches, the method still returns a
        /// default-constructed object, with ID and every field at its default, and it still
        /// attaches contacts looked up by the passed ID. Callers cannot tell "not found" from the
        /// result's values alone unless they check ID against Guid.Empty.
        /// </summary>
        public override ClientShipData GetClientShipData(Guid ID)
        {
            // This instance is what gets returned when the query yields no row, so it must stay
            // non-null.
            ClientShipData cdShipData = new ClientShipData();

            // The connection comes from GetSqlConnection rather than being built here, and
            // disposing it at the end of this block closes it before the contacts lookup below
            // runs.
            using (SqlConnection Conn = GetSqlConnection())
            {
                // The query uses Select *, so every column named in the mapping below must exist
                // in ClientsShipAddresses; the reader's name indexer throws
                // IndexOutOfRangeException for an unknown column.
                var Comm = new SqlCommand("Select * from ClientsShipAddresses where ID = @ShipID", Conn)
                {
                    CommandType = CommandType.Text,
                    CommandTimeout = CommandTimeOut
                };

                // AddWithValue infers the SQL type from the Guid argument, so the parameter goes
                // out as uniqueidentifier and the value is never spliced into the SQL text.
                Comm.Parameters.AddWithValue("@ShipID", ID);

                using (var readerShipData = Comm.ExecuteReader())
                {
                    // Only one Read call is made, so at most one row is mapped and any further
                    // rows are ignored.
                    if (readerShipData.Read())
                    {
                        // Starts the mapping on a fresh object, so no field set on the earlier
                        // instance can leak into the result.
                        cdShipData = new ClientShipData();

                        // ID is cast without a DBNull test: the row matched ID = @ShipID, and a
                        // NULL never satisfies that equality, so the value is present and equals
                        // the argument.
                        cdShipData.ID = (Guid)readerShipData["ID"];

                        // Every optional column follows the same guard: on SQL NULL the property
                        // keeps its default, and otherwise the value is cast or converted.
                        if (readerShipData["ClientID"] != DBNull.Value)
                        {
                            cdShipData.ClientID = (Guid)readerShipData["ClientID"];
                        }

                        if (readerShipData["County"] != DBNull.Value)
                        {
                            cdShipData.County = (string)readerShipData["County"];
                        }

                        if (readerShipData["Name"] != DBNull.Value)
                        {
                            cdShipData.Name = (string)readerShipData["Name"];
                        }

                        if (readerShipData["Address1"] != DBNull.Value)
                        {
                            cdShipData.Address1 = (string)readerShipData["Address1"];
                        }

                        if (readerShipData["Address2"] != DBNull.Value)
                        {
                            cdShipData.Address2 = (string)readerShipData["Address2"];
                        }

                        if (readerShipData["Address3"] != DBNull.Value)
                        {
                            cdShipData.Address3 = (string)readerShipData["Address3"];
                        }

                        if (readerShipData["City"] != DBNull.Value)
                        {
                            cdShipData.City = (string)readerShipData["City"];
                        }

                        if (readerShipData["State"] != DBNull.Value)
                        {
                            cdShipData.State = (string)readerShipData["State"];
                        }

                        if (readerShipData["Zip"] != DBNull.Value)
                        {
                            cdShipData.Zip = (string)readerShipData["Zip"];
                        }

                        if (readerShipData["Country"] != DBNull.Value)
                        {
                            cdShipData.Country = (string)readerShipData["Country"];
                        }

                        if (readerShipData["Phone"] != DBNull.Value)
                        {
                            cdShipData.Phone = (string)readerShipData["Phone"];
                        }

                        if (readerShipData["MobilePhone"] != DBNull.Value)
                        {
                            cdShipData.MobilePhone = (string)readerShipData["MobilePhone"];
                        }

                        if (readerShipData["Fax"] != DBNull.Value)
                        {
                            cdShipData.Fax = (string)readerShipData["Fax"];
                        }

                        if (readerShipData["Tax1"] != DBNull.Value)
                        {
                            cdShipData.Tax1 = Convert.ToDouble(readerShipData["Tax1"]);
                        }

                        if (readerShipData["Tax2"] != DBNull.Value)
                        {
                            cdShipData.Tax2 = Convert.ToDouble(readerShipData["Tax2"]);
                        }

                        if (readerShipData["IntegrationID"] != DBNull.Value)
                        {
                            cdShipData.IntegrationID = Convert.ToString(readerShipData["IntegrationID"]);
                        }

                        if (readerShipData["ExtraData"] != DBNull.Value)
                        {
                            cdShipData.ExtraData = (string)readerShipData["ExtraData"];
                        }

                        if (readerShipData["Comment"] != DBNull.Value)
                        {
                            cdShipData.Comment = (string)readerShipData["Comment"];
                        }

                        if (readerShipData["ShipZone"] != DBNull.Value)
                        {
                            cdShipData.ShipZone = (string)readerShipData["ShipZone"];
                        }

                        if (readerShipData["ShipLeadTime"] != DBNull.Value)
                        {
                            // Convert.ToInt32 tolerates smallint, bigint or decimal storage, but
                            // it throws OverflowException if a stored value is outside the Int32
                            // range.
                            cdShipData.ShipLeadTime = Convert.ToInt32(readerShipData["ShipLeadTime"]);
                        }

                        if (readerShipData["RouteCode"] != DBNull.Value)
                        {
                            cdShipData.RouteCode = (string)readerShipData["RouteCode"];
                        }

                        if (readerShipData["DropNumber"] != DBNull.Value)
                        {
                            cdShipData.DropNumber = (string)readerShipData["DropNumber"];
                        }

                        if (readerShipData["ShippingBranchID"] != DBNull.Value)
                        {
                            cdShipData.ShippingBranchID = (Guid)readerShipData["ShippingBranchID"];
                        }

                        // The column name and the property name differ here:
                        // DefaultShippingMethodID in the table feeds ShippingMethodID on the
                        // object.
                        if (readerShipData["DefaultShippingMethodID"] != DBNull.Value)
                        {
                            cdShipData.ShippingMethodID = (Guid)readerShipData["DefaultShippingMethodID"];
                        }

                        if (readerShipData["ClientTaxCodeID"] != DBNull.Value)
                        {
                            // Unboxing with (int) succeeds only when the column is SQL int; a
                            // smallint or bigint column would raise InvalidCastException.
                            cdShipData.ClientTaxCodeID = (int)readerShipData["ClientTaxCodeID"];
                        }

                        // Convert.ToBoolean maps a bit column, or any nonzero number, to true.
                        if (readerShipData["TwoStep"] != DBNull.Value)
                        {
                            cdShipData.TwoStep = Convert.ToBoolean(readerShipData["TwoStep"]);
                        }

                        if (readerShipData["Email"] != DBNull.Value)
                        {
                            cdShipData.Email = Convert.ToString(readerShipData["Email"]);
                        }

                        // Maps columns ExtraField1 through ExtraField5 onto zero-based slots. For
                        // example, iterator 3 builds the name "ExtraField3" and stores its value
                        // at ExtraFields[2]. The upper bound is fixed at five here, while
                        // GetClientData uses NumberOfExtraFields.
                        for (int iterator = 1; iterator <= 5; iterator++)
                        {
                            string strColumnName = "ExtraField" + iterator.ToString();
                            if (readerShipData[strColumnName] != DBNull.Value)
                            {
                                // The direct string cast requires these columns to hold text;
                                // GetClientData's loop uses ToString instead and accepts any type.
                                cdShipData.ExtraFields[iterator - 1] = (string)readerShipData[strColumnName];
                            }
                        }
                    }
                }
            }

            // Runs after the connection is disposed and whether or not a row was found, so
            // contacts are always looked up by the argument ID.
            cdShipData.ClientContacts = GetClientContacts(ID, false);
            return cdShipData;
        }

        /// <summary>
        /// Loads one client row, with its parent link, into a ClientData. While the reader is still
        /// open, it fills the quoting preferences, brands, warranties, contacts and companies
        /// through separate calls. When no client row matches, the default-constructed object is
        /// returned and none of those calls run, because they sit inside the Read branch.
        /// </summary>
        public override ClientData GetClientData(Guid ClientID)
        {
            ClientData cdClientData = new ClientData();

            // The connection is built from sDataBaseLocation and opened explicitly here, unlike
            // GetClientShipData, which takes its connection from GetSqlConnection.
            using (SqlConnection Conn = new SqlConnection())
            {
                Conn.ConnectionString = this.sDataBaseLocation;
                Conn.Open();

                // The LEFT OUTER JOIN keeps the client even when it has no ClientsToClients row as
                // a child, and in that case ParentID is NULL. If the client appears as a child
                // more than once, the join yields several rows and only the first one read below
                // is used. The NOLOCK hint applies only to ClientsToClients, not to Clients.
                var Comm =
new SqlCommand(@"SELECT Clients.*, ClientsToClients.ClientID AS ParentID " + 
                        " FROM Clients LEFT OUTER JOIN ClientsToClients WITH(NOLOCK)" + 
                        " ON Clients.ClientID = ClientsToClients.ChildClientID WHERE Clients.ClientID = @ClientID", Conn);

                // Add the clientID as a parameter to the query to prevent SQL Injection Attach
                Comm.Parameters.AddWithValue("@ClientID", ClientID);

                Comm.CommandType = CommandType.Text;
                Comm.CommandTimeout = CommandTimeOut;

                // Each column below is read by name, so the Clients table must contain every
                // column referenced, plus the ParentID alias produced by the join.
                using (var readerClientData = Comm.ExecuteReader())
                {
                    if (readerClientData.Read())
                    {
                        // Starts the mapping on a fresh object. Every optional column then keeps
                        // the ClientData default when the stored value is SQL NULL.
                        cdClientData = new ClientData();

                        if (readerClientData["InvoiceMethod"] != DBNull.Value)
                        {
                            // The (int) unbox used for InvoiceMethod, OrderAckType, Status and the
                            // other enum-like codes requires SQL int columns; Convert.ToInt32 is
                            // used where the storage type may vary.
                            cdClientData.InvoiceMethod = (int)readerClientData["InvoiceMethod"];
                        }

                        if (readerClientData["OrderAckType"] != DBNull.Value)
                        {
                            cdClientData.OrderAckType = (int)readerClientData["OrderAckType"];
                        }

                        if (readerClientData["BillCounty"] != DBNull.Value)
                        {
                            cdClientData.BillCounty = (string)readerClientData["BillCounty"];
                        }
                        
                        if (readerClientData["Status"] != DBNull.Value)
                        {
                            cdClientData.Status = (int)readerClientData["Status"];
                        }

                        if (readerClientData["ClientID"] != DBNull.Value)
                        {
                            cdClientData.ClientID = (Guid)readerClientData["ClientID"];
                        }

                        if (readerClientData["ClientName"] != DBNull.Value)
                        {
                            cdClientData.ClientName = (string)readerClientData["ClientName"];
                        }

                        if (readerClientData["BillTo"] != DBNull.Value)
                        {
                            cdClientData.BillTo = (string)readerClientData["BillTo"];
                        }

                        if (readerClientData["BillName"] != DBNull.Value)
                        {
                            cdClientData.BillName = (string)readerClientData["BillName"];
                        }

                        if (readerClientData["BillAddress1"] != DBNull.Value)
                        {
                            cdClientData.BillAddress1 = (string)readerClientData["BillAddress1"];
                        }

                        if (readerClientData["BillAddress2"] != DBNull.Value)
                        {
                            cdClientData.BillAddress2 = (string)readerClientData["BillAddress2"];
                        }

                        if (readerClientData["BillAddress3"] != DBNull.Value)
                        {
                            cdClientData.BillAddress3 = (string)readerClientData["BillAddress3"];
                        }

                        if (readerClientData["BillCity"] != DBNull.Value)
                        {
                            cdClientData.BillCity = (string)readerClientData["BillCity"];
                        }

                        if (readerClientData["BillState"] != DBNull.Value)
                        {
                            cdClientData.BillState = (string)readerClientData["BillState"];
                        }

                        if (readerClientData["BillZip"] != DBNull.Value)
                        {
                            cdClientData.BillZip = (string)readerClientData["BillZip"];
                        }

                        if (readerClientData["BillCountry"] != DBNull.Value)
                        {
                            cdClientData.BillCountry = (string)readerClientData["BillCountry"];
                        }

                        if (readerClientData["BillPhone"] != DBNull.Value)
                        {
                            cdClientData.BillPhone = (string)readerClientData["BillPhone"];
                        }

                        if (readerClientData["BillMobilePhone"] != DBNull.Value)
                        {
                            cdClientData.BillMobilePhone = (string)readerClientData["BillMobilePhone"];
                        }

                        if (readerClientData["BillFax"] != DBNull.Value)
                        {
                            cdClientData.BillFax = (string)readerClientData["BillFax"];
                        }

                        if (readerClientData["IntegrationID"] != DBNull.Value)
                        {
                            cdClientData.IntegrationID = Convert.ToString(readerClientData["IntegrationID"]);
                        }

                        if (readerClientData["ExtraData"] != DBNull.Value)
                        {
                            cdClientData.ExtraData = (string)readerClientData["ExtraData"];
                        }

                        // The loop bound NumberOfExtraFields sets how many ExtraFieldN columns
                        // must exist. For example, with a bound of 5, ExtraField5 is written to
                        // ExtraFields[4]. ToString turns any column type into text.
                        for (int iterator = 1; iterator <= NumberOfExtraFields; iterator++)
                        {
                            string strColumnName = "ExtraField" + iterator.ToString();
                            if (readerClientData[strColumnName] != DBNull.Value)
                            {
                                cdClientData.ExtraFields[iterator - 1] = readerClientData[strColumnName].ToString();
                            }
                        }

                        // The markup limits, like CustomUpcharge and DefaultRetentionPct further
                        // down, are narrowed to float with Convert.ToSingle, while Tax1, Tax2 and
                        // CreditLimit are kept as double.
                        if (readerClientData["MinMarkupPct"] != DBNull.Value)
                        {
                            cdClientData.MinMarkupPct = Convert.ToSingle(readerClientData["MinMarkupPct"]);
                        }

                        if (readerClientData["MaxMarkupPct"] != DBNull.Value)
                        {
                            cdClientData.MaxMarkupPct = Convert.ToSingle(readerClientData["MaxMarkupPct"]);
                        }

                        if (readerClientData["MinMarkupAmt"] != DBNull.Value)
                        {
                            cdClientData.MinMarkupAmt = Convert.ToSingle(readerClientData["MinMarkupAmt"]);
                        }

                        if (readerClientData["MaxMarkupAmt"] != DBNull.Value)
                        {
                            cdClientData.MaxMarkupAmt = Convert.ToSingle(readerClientData["MaxMarkupAmt"]);
                        }

                        if (readerClientData["Tax1"] != DBNull.Value)
                        {
                            cdClientData.Tax1 = Convert.ToDouble(readerClientData["Tax1"]);
                        }

                        if (readerClientData["Tax2"] != DBNull.Value)
                        {
                            cdClientData.Tax2 = Convert.ToDouble(readerClientData["Tax2"]);
                        }

                        if (readerClientData["clientSecurityXML"] != DBNull.Value)
                        {
                            cdClientData.clientSecurityXML = (string)readerClientData["clientSecurityXML"];
                        }

                        if (readerClientData["Comment"] != DBNull.Value)
                        {
                            cdClientData.Comment = (string)readerClientData["Comment"];
                        }

                        if (readerClientData["ClientTerms"] != DBNull.Value)
                        {
                            cdClientData.ClientTerms = (string)readerClientData["ClientTerms"];
                        }

                        if (readerClientData["CreditHold"] != DBNull.Value)
                        {
                            cdClientData.CreditHold = Convert.ToBoolean(readerClientData["CreditHold"]);
                        }

                        if (readerClientData["PrepayStatus"] != DBNull.Value)
                        {
                            cdClientData.PrepayStatus = Convert.ToBoolean(readerClientData["PrepayStatus"]);
                        }

                        if (readerClientData["NeedsAttention"] != DBNull.Value)
                        {
                            cdClientData.NeedsAttention = Convert.ToBoolean(readerClientData["NeedsAttention"]);
                        }

                        if (readerClientData["UsedForTesting"] != DBNull.Value)
                        {
                            cdClientData.UsedForTesting = Convert.ToBoolean(readerClientData["UsedForTesting"]);
                        }

                        if (readerClientData["AutomaticOrderHold"] != DBNull.Value)
                        {
                            cdClientData.AutomaticOrderHold = Convert.ToBoolean(readerClientData["AutomaticOrderHold"]);
                        }

                        if (readerClientData["AutomaticOrderHoldDuration"] != DBNull.Value)
                        {
                            cdClientData.AutomaticOrderHoldDuration = (int)readerClientData["AutomaticOrderHoldDuration"];
                        }

                        if (readerClientData["CreditLimit"] != DBNull.Value)
                        {
                            cdClientData.CreditLimit = Convert.ToDouble(readerClientData["CreditLimit"]);
                        }

                        if (readerClientData["HasCreditLimit"] != DBNull.Value)
                        {
                            // The stored column HasCreditLimit feeds the differently named
                            // ClientHasCreditLimit property.
                            cdClientData.ClientHasCreditLimit = Convert.ToBoolean(readerClientData["HasCreditLimit"]);
                        }

                        if (readerClientData["ProductionPriority"] != DBNull.Value)
                        {
                            cdClientData.ProductionPriority = Convert.ToInt32(readerClientData["ProductionPriority"]);
                        }

                        if (readerClientData["Email"] != DBNull.Value)
                        {
                            // The DBNull test reads the column by the name "Email" and the value
                            // is read as "email"; both resolve because the reader falls back to a
                            // case-insensitive name match.
                            cdClientData.Email = (string)readerClientData["email"];
                        }

                        if (readerClientData["MarkupType"] != DBNull.Value)
                        {
                            cdClientData.MarkupType = (int)readerClientData["MarkupType"];
                        }

                        if (readerClientData["UseShipToFax"] != DBNull.Value)
                        {
                            cdClientData.UseShipToFax = Convert.ToBoolean(readerClientData["UseShipToFax"]);
                        }

                        if (readerClientData["ClientTaxCodeID"] != DBNull.Value)
                        {
                            cdClientData.ClientTaxCodeID = (int)readerClientData["ClientTaxCodeID"];
                        }

                        if (readerClientData["DefaultShipAddressID"] != DBNull.Value)
                        {
                            cdClientData.DefaultShipAddressID = (Guid)readerClientData["DefaultShipAddressID"];
                        }

                        if (readerClientData["CustomUpcharge"] != DBNull.Value)
                        {
                            cdClientData.CustomUpcharge = Convert.ToSingle(readerClientData["CustomUpcharge"]);
                        }

                        if (readerClientData["ReleaseScreensOption"] != DBNull.Value)
                        {
                            cdClientData.ReleaseScreensOption =
                                Convert.ToInt32(readerClientData["ReleaseScreensOption"]);
                        }

                        if (readerClientData["RequireQuoteVerification"] != DBNull.Value)
                        {
                            cdClientData.RequireQuoteVerification =
                                Convert.ToBoolean(readerClientData["RequireQuoteVerification"]);
                        }

                        if (readerClientData["ContractAdjustments"] != DBNull.Value)
                        {
                            cdClientData.ContractAdjustments = Convert.ToBoolean(readerClientData["ContractAdjustments"]);
                        }

                        if (readerClientData["PORequired"] != DBNull.Value)
                        {
                            cdClientData.PORequired = Convert.ToBoolean(readerClientData["PORequired"]);
                        }

                        if (readerClientData["CurrencyID"] != DBNull.Value)
                        {
                            cdClientData.CurrencyID = Convert.ToInt32(readerClientData["CurrencyID"]);
                        }

                        if (readerClientData["DealerClientType"] != DBNull.Value)
                        {
                            cdClientData.DealerClientType = Convert.ToInt32(readerClientData["DealerClientType"]);
                        }

                        if (readerClientData["CreditCardType"] != DBNull.Value)
                        {
                            cdClientData.CreditCardType = Convert.ToInt32(readerClientData["CreditCardType"]);
                        }

                        // The card number is stored as encrypted bytes. It is decrypted with this
                        // instance's m_EncryptionKey and m_EncryptionIV before assignment, so the
                        // object holds the decrypted number, not the stored bytes.
                        if (readerClientData["CreditCardNumberEnc"] != DBNull.Value)
                        {
                            cdClientData.CreditCardNumber =
                                EncryptionTripleDES.DeCrypt(
                                    (byte[])readerClientData["CreditCardNumberEnc"],
                                    this.m_EncryptionKey,
                                    this.m_EncryptionIV);
                        }

                        // ToString is applied to whatever type the column has, so a date/time
                        // value here would be formatted with the current culture rather than in a
                        // fixed format.
                        if (readerClientData["CreditCardExpirationDate"] != DBNull.Value)
                        {
                            cdClientData.CreditCardExpirationDate =
                                readerClientData["CreditCardExpirationDate"].ToString();
                        }

                        if (readerClientData["CreditCardNameOnCard"] != DBNull.Value)
                        {
                            cdClientData.CreditCardNameOnCard = readerClientData["CreditCardNameOnCard"].ToString();
                        }

                        if (readerClientData["CreditCardStreetAddress"] != DBNull.Value)
                        {
                            cdClientData.CreditCardStreetAddress =
                                readerClientData["CreditCardStreetAddress"].ToString();
                        }

                        if (readerClientData["CreditCardZipCode"] != DBNull.Value)
                        {
                            cdClientData.CreditCardZipCode = readerClientData["CreditCardZipCode"].ToString();
                        }

                        if (readerClientData["UseCustomerListPriceCodes"] != DBNull.Value)
                        {
                            cdClientData.UseCustomerListPriceCodes =
                                Convert.ToBoolean(readerClientData["UseCustomerListPriceCodes"]);
                        }

                        if (readerClientData["LastPricingUpdate"] != DBNull.Value)
                        {
                            // Convert.ToDateTime takes a datetime column as is; if the column held
                            // text, the text would be parsed with the current culture.
                            cdClientData.LastPricingUpdate = Convert.ToDateTime(readerClientData["LastPricingUpdate"]);
                        }

                        if (readerClientData["QuoteClientMarkupSetupChargePct"] != DBNull.Value)
                        {
                            // The stored column ends in Pct, but the value is assigned to
                            // QuoteClientMarkupSetupCharge.
                            cdClientData.QuoteClientMarkupSetupCharge =
                                Convert.ToDouble(readerClientData["QuoteClientMarkupSetupChargePct"]);
                        }

                        if (readerClientData["SalesTerritoryID"] != DBNull.Value)
                        {
                            cdClientData.SalesTerritoryID = Convert.ToInt32(readerClientData["SalesTerritoryID"]);
                        }

                        if (readerClientData["IntegrationGroup"] != DBNull.Value)
                        {
                            cdClientData.IntegrationGroup = Convert.ToString(readerClientData["IntegrationGroup"]);
                        }

                        if (readerClientData["DefaultSalesRep"] != DBNull.Value)
                        {
                            // The stored DefaultSalesRep column feeds the SalesRepID property and
                            // must be uniqueidentifier for the Guid cast to succeed.
                            cdClientData.SalesRepID = (Guid)readerClientData["DefaultSalesRep"];
                        }

                        // This runs while readerClientData is still open on Conn.
                        // GetClientPreferencesSerialized opens its own connection through
                        // GetClientPreferences, so it does not compete with the open reader.
                        cdClientData.SerializedQuotingPreferences = GetClientPreferencesSerialized(ClientID);

                        // Brand, warranty and contact lists are loaded by ClientID in separate
                        // calls. The true flag passed for contacts is the opposite of the false
                        // passed from GetClientShipData.
                        cdClientData.BrandIDs = GetClientsToBrands(ClientID);
                        cdClientData.WarrantyIDs = GetClientsToWarranties(ClientID);
                        cdClientData.ClientContacts = GetClientContacts(ClientID, true);

                        // The retention settings are read after those nested loads, but from the
                        // same current row, which stays readable because the reader has not
                        // advanced.
                        if (readerClientData["RequiresRetention"] != DBNull.Value)
                            cdClientData.RequiresRetention = Convert.ToBoolean(readerClientData["RequiresRetention"]);

                        if (readerClientData["DefaultRetentionPct"] != DBNull.Value)
                            cdClientData.DefaultRetentionPct = Convert.ToSingle(readerClientData["DefaultRetentionPct"]);

                        if (readerClientData["DefaultHeldItemDeliveryMethod"] != DBNull.Value)
                            cdClientData.DefaultHeldItemDeliveryMethod =
                                Convert.ToInt32(readerClientData["DefaultHeldItemDeliveryMethod"]);

                        if (readerClientData["RetentionBillDateTimespan"] != DBNull.Value)
                            cdClientData.RetentionBillDateTimespan =
                                Convert.ToInt32(readerClientData["RetentionBillDateTimespan"]);

                        // The EDI assembly, class and path settings are turned into text with
                        // ToString, whereas the three order integration settings below use direct
                        // string casts and must be text columns.
                        if (readerClientData["InvoiceEDIAssembly"] != DBNull.Value)
                        {
                            cdClientData.InvoiceEDIAssembly = readerClientData["InvoiceEDIAssembly"].ToString();
                        }

                        if (readerClientData["InvoiceEDIClass"] != DBNull.Value)
                        {
                            cdClientData.InvoiceEDIClass = readerClientData["InvoiceEDIClass"].ToString();
                        }

                        if (readerClientData["InvoiceEDIPath"] != DBNull.Value)
                        {
                            cdClientData.InvoiceEDIPath = readerClientData["InvoiceEDIPath"].ToString();
                        }

                        if (readerClientData["OrderAckEDIAssembly"] != DBNull.Value)
                        {
                            cdClientData.OrderAckEDIAssembly = readerClientData["OrderAckEDIAssembly"].ToString();
                        }

                        if (readerClientData["OrderAckEDIClass"] != DBNull.Value)
                        {
                            cdClientData.OrderAckEDIClass = readerClientData["OrderAckEDIClass"].ToString();
                        }

                        if (readerClientData["OrderAckEDIDirectory"] != DBNull.Value)
                        {
                            cdClientData.OrderAckEDIDirectory = readerClientData["OrderAckEDIDirectory"].ToString();
                        }

                        if (readerClientData["OrderIntegrationAssembly"] != DBNull.Value)
                        {
                            cdClientData.OrderIntegrationAssembly = (string)readerClientData["OrderIntegrationAssembly"];
                        }

                        if (readerClientData["OrderIntegrationClass"] != DBNull.Value)
                        {
                            cdClientData.OrderIntegrationClass = (string)readerClientData["OrderIntegrationClass"];
                        }

                        if (readerClientData["OrderIntegrationCaption"] != DBNull.Value)
                        {
                            cdClientData.OrderIntegrationCaption = (string)readerClientData["OrderIntegrationCaption"];
                        }

                        if (readerClientData["TwoStep"] != DBNull.Value)
                        {
                            cdClientData.TwoStep = Convert.ToBoolean(readerClientData["TwoStep"]);
                        }

                        if (readerClientData["ParentID"] != DBNull.Value)
                        {
                            // ParentID comes from the join alias and is set only when a
                            // ClientsToClients row linked this client as a child.
                            cdClientData.ParentID = (Guid)readerClientData["ParentID"];
                        }

                        // AutoInvoice and AutoSendInvoice, like AutoAddNewBrands at the end, have
                        // no DBNull guard. Convert.ToBoolean throws InvalidCastException on
                        // DBNull, so these columns must always hold a value.
                        cdClientData.AutoInvoice = Convert.ToBoolean(readerClientData["AutoInvoice"]);
                        cdClientData.AutoSendInvoice = Convert.ToBoolean(readerClientData["AutoSendInvoice"]);

                        if (readerClientData["AllowTwoStepCompanyDiscounts"] != DBNull.Value)
                        {
                            // The (bool) unbox requires a bit column; any other storage type
                            // raises InvalidCastException.
                            cdClientData.AllowTwoStepCompanyDiscounts =
                                (bool)readerClientData["AllowTwoStepCompanyDiscounts"];
                        }

                        // The company list is fetched by ClientID while the reader is still open,
                        // like the other nested loads.
                        cdClientData.Company = GetCompanyList(ClientID);

                        if (readerClientData["EnableAutoGenerateSentQuoteXMLFile"] != DBNull.Value)
                        {
                            cdClientData.EnableAutoGenerateSentQuoteXMLFile =
                                Convert.ToBoolean(readerClientData["EnableAutoGenerateSentQuoteXMLFile"]);
                        }

                        cdClientData.AutoAddNewBrands = Convert.ToBoolean(readerClientData["AutoAddNewBrands"]);
                    }
                }
            }

            // Returns either the mapped client or, when no row matched, the default object built
            // at the start.
            return cdClientData;
        }

        /// <summary>
        /// Builds the full QuotingPreferences for the client and returns its serialized text, so it
        /// costs one preference query plus the two discount-code queries run inside
        /// GetClientPreferences.
        /// </summary>
        public override string GetClientPreferencesSerialized(Guid ClientID)
        {
            return GetClientPreferences(ClientID).GetSerialization();
        }

        /// <summary>
        /// Reads the client's preference row through the GetClientPreferences stored procedure. It
        /// fills a QuotingPreferences object from the row, then adds the client's company discount
        /// codes and customer list price codes. If the procedure returns no row, a
        /// default-constructed QuotingPreferences is returned and no discount codes are loaded.
        /// </summary>
        public override QuotingPreferences GetClientPreferences(Guid ClientID)
        {
            QuotingPreferences Preferences = new QuotingPreferences();

            using (SqlConnection Conn = new SqlConnection())
            {
                Conn.ConnectionString = this.sDataBaseLocation;
                Conn.Open();

                // No CommandTimeout is set on this command, so the SqlCommand default of 30
                // seconds applies here rather than CommandTimeOut.
                using (var command = new SqlCommand("GetClientPreferences", Conn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@ClientID", ClientID);

                    using (var ClientReader = command.ExecuteReader())
                    {
                        if (ClientReader.Read())
                        {
                            // The configurator preferences are stored as compressed bytes. They
                            // are unzipped to XML text and then loaded. When the column is NULL,
                            // ConfiguratorPreferences stays as constructed.
                            if (ClientReader["PreferencesXmlComp"] != DBNull.Value)
                            {
                                // this version has a zip column                            
                                string xmlPreferences = Zip.UnZipData((byte[])ClientReader["PreferencesXmlComp"]);
                                Preferences.ConfiguratorPreferences.LoadSerialization(xmlPreferences);

                                // Translation runs only when AppConfig is present and its
                                // CheckForTranslatedPrefsGlobalChanges flag is set. The translated
                                // list then replaces the loaded one.
                                if (this.AppConfig != null && this.AppConfig.CheckForTranslatedPrefsGlobalChanges)
                                {
                                    Preferences.ConfiguratorPreferences =
                                        QuotingPreferences.TranslatePreferenceList(
                                            Preferences.ConfiguratorPreferences,
                                            true);
                                }
                            }

                            // Margin, freight and labor amounts and percentages are narrowed to
                            // float, while the two tax rates are kept as double. A NULL column
                            // leaves the default value in place.
                            if (ClientReader["MarginAmt"] != DBNull.Value)
                                Preferences.MarginAmt = Convert.ToSingle(ClientReader["MarginAmt"]);

                            if (ClientReader["MarginPct"] != DBNull.Value)
                                Preferences.MarginPct = Convert.ToSingle(ClientReader["MarginPct"]);

                            if (ClientReader["Tax1"] != DBNull.Value)
                                Preferences.Tax1 = Convert.ToDouble(ClientReader["Tax1"]);

                            if (ClientReader["Tax2"] != DBNull.Value)
                                Preferences.Tax2 = Convert.ToDouble(ClientReader["Tax2"]);

                            if (ClientReader["FreightAmt"] != DBNull.Value)
                                Preferences.FreightAmt = Convert.ToSingle(ClientReader["FreightAmt"]);

                            if (ClientReader["FreightPct"] != DBNull.Value)
                                Preferences.FreightPct = Convert.ToSingle(ClientReader["FreightPct"]);

                            if (ClientReader["FreightTaxable"] != DBNull.Value)
                                Preferences.FreightTaxable = Convert.ToBoolean(ClientReader["FreightTaxable"]);

                            if (ClientReader["LaborAmt"] != DBNull.Value)
                                Preferences.LaborAmt = Convert.ToSingle(ClientReader["LaborAmt"]);

                            if (ClientReader["LaborPct"] != DBNull.Value)
                                Preferences.LaborPct = Convert.ToSingle(ClientReader["LaborPct"]);

                            if (ClientReader["LaborTaxable"] != DBNull.Value)
                                Preferences.LaborTaxable = Convert.ToBoolean(ClientReader["LaborTaxable"]);

                            if (ClientReader["Disclaimer"] != DBNull.Value)
                                Preferences.Disclaimer = ClientReader["Disclaimer"].ToString();

                            // Two separate calls, differing only in DiscountCodesContext, fill the
                            // company discounts and the customer list price codes. Each call opens
                            // its own connection while ClientReader is still open here.
                            Preferences.DiscountCodes =
                                GetClientDiscountCodes(ClientID, DiscountCodesContext.CompanyDiscounts);
                            Preferences.CustomerListPriceCodes =
                                GetClientDiscountCodes(ClientID, DiscountCodesContext.CustomerListPriceCodes);
                        }
                        ClientReader.Close();
                        Conn.Close();
                    }
                }
            }
            return Preferences;
        }

        /// <summary>
        /// Lists the discount codes of one type for a client through the GetClientDiscountCodes
        /// stored procedure. Codes are added in the order the procedure returns them, and an empty
        /// list comes back when there are no rows.
        /// </summary>
        public override DiscountCodeList GetClientDiscountCodes(Guid ClientID, DiscountCodesContext eDiscountType)
        {
            DiscountCodeList DiscCodes = new DiscountCodeList();

            using (SqlConnection Conn = new SqlConnection())
            {
                Conn.ConnectionString = this.sDataBaseLocation;
                Conn.Open();

                using (var commandDiscountCodeReader = new SqlCommand("GetClientDiscountCodes", Conn))
                {
                    commandDiscountCodeReader.CommandType = CommandType.StoredProcedure;
                    commandDiscountCodeReader.Parameters.AddWithValue("@ClientID", ClientID);
                    // The enum is sent as its integer value. For example, the
                    // CustomerListPriceCodes context goes out as that member's underlying number,
                    // not as its name.
                    commandDiscountCodeReader.Parameters.AddWithValue("@DiscountType", (int)eDiscountType);

                    using (var DiscountCodeReader = commandDiscountCodeReader.ExecuteReader())
                    {
                        while (DiscountCodeReader.Read())
                        {
                            DiscountCode Discount = new DiscountCode();

                            // DiscountCodeID is cast without a DBNull test, so every row the
                            // procedure returns must carry a non-null uniqueidentifier there, or
                            // the cast throws.
                            Discount.ID = (Guid)DiscountCodeReader["DiscountCodeID"];

                            if (DiscountCodeReader["Percentage"] != DBNull.Value)
                                Discount.Percent = Convert.ToDouble(DiscountCodeReader["Percentage"]);

                            if (DiscountCodeReader["Name"] != DBNull.Value)
                                Discount.Name = Convert.ToString(DiscountCodeReader["Name"]);

                            // BrandID is turned into text and parsed, so any integer-valued
                            // storage works; for example, a stored 42 becomes "42" and then 42.
                            // Text that is not a plain integer raises FormatException.
                            if (DiscountCodeReader["BrandID"] != DBNull.Value)
                                Discount.BrandID = int.Parse(DiscountCodeReader["BrandID"].ToString());

                            // Enum.Parse accepts either a member name or numeric text. A stored 1
                            // becomes "1" and yields the member whose value is 1, even if no
                            // member is defined with that value. A name that matches no member
                            // throws ArgumentException.
                            if (DiscountCodeReader["AutoGenerated"] != DBNull.Value)
                                Discount.AutoGenerated =
                                    (DiscountCode.AutoGeneratedTypes)Enum.Parse(
                                        typeof(DiscountCode.AutoGeneratedTypes),
                                        DiscountCodeReader["AutoGenerated"].ToString());

                            DiscCodes.Add(Discount);
                        }

                        DiscountCodeReader.Close();
                        Conn.Close();
                    }
                }
            }

            return DiscCodes;
        }

        /// <summary>
        /// Runs the LoadClientsForUser procedure and turns each row into a UserClientData. The
        /// Manufacturer flag decides which column layout the rows are read with. ClientIDs is a
        /// comma-joined GUID list, and null is treated as empty.
        /// </summary>
        private ParadigmPlus.WebCommon.UserClientDataList GetClientList(
            Guid UserID,
            bool Manufacturer,
            string ClientIDs)
        {
            // Null becomes an empty string, and anything longer than 8000 characters is rejected
            // with ArgumentException before any database work starts.
            if (ClientIDs == null)
                ClientIDs = "";
            else if (ClientIDs.Length > 8000)
                throw new ArgumentException("Cannot retrieve client list of more than 8000 characters", "ClientIDs");

            var ClientListForUser = new ParadigmPlus.WebCommon.UserClientDataList();

            using (SqlConnection Conn = new SqlConnection())
            {
                // This method uses ConnectionString, while the other client loaders in this file
                // use sDataBaseLocation.
                Conn.ConnectionString = this.ConnectionString;
                Conn.Open();

                using (var commandLoadClientsForUser = new SqlCommand("dbo.LoadClientsForUser", Conn))
                {
                    commandLoadClientsForUser.CommandType = CommandType.StoredProcedure;
                    commandLoadClientsForUser.CommandTimeout = CommandTimeOut;

                    // Parameter types are inferred from the values: the ID list goes out as a
                    // string, Manufacturer as bit, and UserID below as text rather than
                    // uniqueidentifier.
                    SqlParameter theParam = new SqlParameter("@ClientIDs", ClientIDs);
                    commandLoadClientsForUser.Parameters.Add(theParam);

                    theParam = new SqlParameter("@Manufacturer", Manufacturer);
                    commandLoadClientsForUser.Parameters.Add(theParam);

                    theParam = new SqlParameter("@UserID", UserID.ToString());
                    commandLoadClientsForUser.Parameters.Add(theParam);

                    // CloseConnection closes Conn as soon as the reader is disposed, and the
                    // surrounding using on Conn disposes it as well.
                    using (var reader = commandLoadClientsForUser.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            var ClientForUser = new ParadigmPlus.WebCommon.UserClientData();
                            // In manufacturer mode, column 0 is the client ID, column 1 the name
                            // and column 3 the client number. The user ID comes from the argument,
                            // not from the row.
                            if (Manufacturer)
                            {
                                ClientForUser.UserID = UserID;
                                ClientForUser.ClientID = reader.GetGuid(0);
                                if (!reader.IsDBNull(1))
                                    ClientForUser.clientName = reader.GetString(1);

                                // The number is appended after " - ". For example, name "Alpha"
                                // and number "1001" give "Alpha - 1001". If the name column is
                                // NULL but the number is not, the result is " - 1001", because
                                // concatenating onto null yields just the appended text.
                                if (!reader.IsDBNull(3))
                                    ClientForUser.clientName += " - " + reader.GetString(3);

                                // Manufacturer rows get a fixed, empty ZALDETIASecurity element
                                // instead of security XML from the database.
                                ClientForUser.SecurityXML = "<ZALDETIASecurity />";
                            }
                            else
                            {
                                // In the other layout, columns 0 to 3 are the user ID, client ID,
                                // client name and security XML. GetGuid and GetString throw
                                // SqlNullValueException on NULL, so the procedure must fill all
                                // four.
                                ClientForUser.UserID = reader.GetGuid(0);
                                ClientForUser.ClientID = reader.GetGuid(1);
                                ClientForUser.clientName = reader.GetString(2);
                                // The client number is read by column name here, while the
                                // manufacturer branch reads it by position.
                                if (reader["ClientNumber"] != DBNull.Value)
                                {
                                    ClientForUser.clientName += " - " + (string)reader["ClientNumber"];
                                }
                                ClientForUser.SecurityXML = reader.GetString(3);
                            }

                            // Both layouts are expected to include NeedsAttention and Status
                            // columns, because they are read by name after the branch; a missing
                            // column throws IndexOutOfRangeException.
                            if (reader["NeedsAttention"] != DBNull.Value)
                            {
                                ClientForUser.NeedsAttention = Convert.ToBoolean(reader["NeedsAttention"]);
                            }
                            else
                            {
                                ClientForUser.NeedsAttention = false;
                            }

                            // Flag inactive clients.
                            if (reader["Status"] != DBNull.Value)
                            {
                                // Only a status equal to ClientStatus.Inactive marks the entry
                                // inactive. Any other status, or NULL, leaves IsInactive false.
                                if (Convert.ToInt32(reader["Status"]) == (int)ClientData.ClientStatus.Inactive)
                                {
                                    ClientForUser.IsInactive = true;
                                }
                                else
                                {
                                    ClientForUser.IsInactive = false;
                                }
                            }
                            else
                            {
                                ClientForUser.IsInactive = false;
                            }

                            ClientListForUser.Add(ClientForUser);
                        }
                    }
                }
            }
            return ClientListForUser;
        }

        /// <summary>
        /// Turns a list of client GUIDs into the comma-joined string GetClientList expects. An
        /// empty list returns an empty result without touching the database, and a null list throws
        /// NullReferenceException at the foreach.
        /// </summary>
        public override ParadigmPlus.WebCommon.UserClientDataList GetClientListForUserFromClientIDs(
            Guid UserID,
            bool Manufacturer,
            List<Guid> clientIDs)
        {
            // Concat GUIDs in the format
            // "GUID1,GUID2,GUID3,"
            bool HaveIDs = false;
            // Each GUID is written in its default 36-character form followed by a comma, trailing
            // comma included. For example, two IDs give "id1,id2," at 74 characters.
            StringBuilder ClientIDs = new StringBuilder();
            foreach (var guid in clientIDs)
            {
                HaveIDs = true;
                ClientIDs.Append(guid.ToString());
                ClientIDs.Append(",");
            }

            // HaveIDs is set only inside the loop, so it is false exactly when the list is empty.
            if (!HaveIDs)
                return new ParadigmPlus.WebCommon.UserClientDataList();

            // At 37 characters per GUID, 216 IDs make 7992 characters and pass the length check,
            // while 217 make 8029 and cause GetClientList to throw ArgumentException.
            return GetClientList(UserID, Manufacturer, ClientIDs.ToString());
        }

        // Gets the client list for the user.
        public override ParadigmPlus.WebCommon.UserClientDataList GetClientListForUser(Guid UserID, bool Manufacturer)
        {
            // Sends an empty ID string, the same value GetClientList substitutes for null, so
            // @ClientIDs carries no IDs from this path.
            return GetClientList(UserID, Manufacturer, "");
        }

        #endregion
    }
}
