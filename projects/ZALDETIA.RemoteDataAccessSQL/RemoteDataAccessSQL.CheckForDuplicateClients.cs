/*
 * Implements client-related persistence against a SQL Server database by calling stored
 * procedures, with each method opening its own connection from sDataBaseLocation. Duplicate
 * checking builds a parameter set from the configured check fields and the client's non-empty
 * values, runs one stored procedure, and turns each returned row into a DuplicateClient whose
 * match text is filled in with billing wording. Saving preferences either deletes the stored
 * preferences or writes only the values that differ from a freshly constructed QuotingPreferences.
 * In both cases it then replaces the standard and customer-list discount codes. Discount codes and
 * brand links are each saved by deleting the existing set for the client or user and then
 * inserting the new entries one procedure call at a time, and brand listing reads base brand rows
 * into a CPBrandList, skipping null columns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.NameValue;


using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// Data Access class when using relational databases.
    /// </summary>
    /// <remarks>
    /// To create a "RemoteDataAccessAccess" class, this class should be copied and renamed appropriately,
    /// and then select methods in this class should be reimplemented.  Any method that does not
    /// include the virtual key-word and is not sealed MUST be reimplemented.
    /// </remarks>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Clients

        /// <summary>
        /// Returns every client row that the CheckForDuplicateClients procedure reports for the
        /// given client, judged only on the fields named in AppConfig.DuplicateClientCheckFields.
        /// The returned list is never null; it is empty when no fields are configured or when the
        /// procedure returns no rows.
        /// </summary>
        public override DuplicateClientList CheckForDuplicateClients(ClientData client)
        {
            DuplicateClientList lReturnList = new DuplicateClientList();

            // With no check fields configured the method returns before any connection is created,
            // so the database is not contacted at all.
            if (AppConfig.DuplicateClientCheckFields.Count == 0)
            {
                return lReturnList;
            }

            // The connection is disposed when this block ends, including when parameter building,
            // execution or row reading throws.
            using (SqlConnection connClients = new SqlConnection())
            {
                connClients.ConnectionString = sDataBaseLocation;
                connClients.Open();

                // The procedure name is schema-qualified here, unlike the other procedure calls in
                // this file, and this is the only command that applies CommandTimeOut; the others
                // keep the ADO.NET default of 30 seconds.
                SqlCommand cmdDuplicateCheck = new SqlCommand("[dbo].[CheckForDuplicateClients]", connClients);
                cmdDuplicateCheck.CommandType = CommandType.StoredProcedure;
                cmdDuplicateCheck.CommandTimeout = CommandTimeOut;
                // @ClientID is sent only for a client that already has an identifier; for
                // Guid.Empty the procedure is called without that parameter at all.
                if (client.ClientID != Guid.Empty) { cmdDuplicateCheck.Parameters.AddWithValue("@ClientID", client.ClientID); }
                // Each configured entry is a table.column name matched case-insensitively through
                // ToLower, so "Clients.BillCity" and "clients.billcity" select the same case.
                foreach (string sField in AppConfig.DuplicateClientCheckFields)
                {
                    switch (sField.ToLower())
                    {
                        case "clients.clientname":
                            // This continue applies to the enclosing foreach, not the switch, so a
                            // null or empty client value skips the field entirely and the
                            // procedure never receives that parameter; for example, a client with
                            // BillFax set to "" is not compared on fax even when fax is
                            // configured.
                            if (String.IsNullOrEmpty(client.ClientName)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ClientName", client.ClientName);
                            break;
                        case "clients.billto":
                            if (String.IsNullOrEmpty(client.BillTo)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillTo", client.BillTo);
                            break;
                        case "clients.billname":
                            if (String.IsNullOrEmpty(client.BillName)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillName", client.BillName);
                            break;
                        case "clients.billaddress1":
                            if (String.IsNullOrEmpty(client.BillAddress1)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillAddress1", client.BillAddress1);
                            break;
                        case "clients.billaddress2":
                            if (String.IsNullOrEmpty(client.BillAddress2)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillAddress2", client.BillAddress2);
                            break;
                        case "clients.billaddress3":
                            if (String.IsNullOrEmpty(client.BillAddress3)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillAddress3", client.BillAddress3);
                            break;
                        case "clients.billcity":
                            if (String.IsNullOrEmpty(client.BillCity)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillCity", client.BillCity);
                            break;
                        case "clients.billcounty":
                            if (String.IsNullOrEmpty(client.BillCounty)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillCounty", client.BillCounty);
                            break;
                        case "clients.billstate":
                            if (String.IsNullOrEmpty(client.BillState)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillState", client.BillState);
                            break;
                        case "clients.billzip":
                            if (String.IsNullOrEmpty(client.BillZip)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillZip", client.BillZip);
                            break;
                        case "clients.billcountry":
                            if (String.IsNullOrEmpty(client.BillCountry)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillCountry", client.BillCountry);
                            break;
                        case "clients.billphone":
                            if (String.IsNullOrEmpty(client.BillPhone)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillPhone", client.BillPhone);
                            break;
                        case "clients.billfax":
                            if (String.IsNullOrEmpty(client.BillFax)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillFax", client.BillFax);
                            break;
                        case "clients.email":
                            if (String.IsNullOrEmpty(client.Email)) { continue; }
                            // The client's email and integration ID go out as @BillEmail and
                            // @BillIntegrationID, which keeps them distinct from the ship-address
                            // flags @Email and @IntegrationID added further down; renaming either
                            // side requires the stored procedure parameters to match.
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillEmail", client.Email);
                            break;
                        case "clients.integrationid":
                            if (String.IsNullOrEmpty(client.IntegrationID)) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@BillIntegrationID", client.IntegrationID);
                            break;
                        case "clients.extrafield1":
                            // ExtraFields is read by zero-based position, so the configured field
                            // clients.extrafieldN maps to ExtraFields[N - 1] and to parameter
                            // @ExtraFieldN; ExtraFields must hold an entry at that position
                            // whenever the field is configured, or the indexer throws before the
                            // query runs.
                            if (String.IsNullOrEmpty(client.ExtraFields[0])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField1", client.ExtraFields[0]);
                            break;
                        case "clients.extrafield2":
                            if (String.IsNullOrEmpty(client.ExtraFields[1])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField2", client.ExtraFields[1]);
                            break;
                        case "clients.extrafield3":
                            if (String.IsNullOrEmpty(client.ExtraFields[2])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField3", client.ExtraFields[2]);
                            break;
                        case "clients.extrafield4":
                            if (String.IsNullOrEmpty(client.ExtraFields[3])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField4", client.ExtraFields[3]);
                            break;
                        case "clients.extrafield5":
                            if (String.IsNullOrEmpty(client.ExtraFields[4])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField5", client.ExtraFields[4]);
                            break;
                        case "clients.extrafield6":
                            if (String.IsNullOrEmpty(client.ExtraFields[5])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField6", client.ExtraFields[5]);
                            break;
                        case "clients.extrafield7":
                            if (String.IsNullOrEmpty(client.ExtraFields[6])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField7", client.ExtraFields[6]);
                            break;
                        case "clients.extrafield8":
                            if (String.IsNullOrEmpty(client.ExtraFields[7])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField8", client.ExtraFields[7]);
                            break;
                        case "clients.extrafield9":
                            if (String.IsNullOrEmpty(client.ExtraFields[8])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField9", client.ExtraFields[8]);
                            break;
                        case "clients.extrafield10":
                            if (String.IsNullOrEmpty(client.ExtraFields[9])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField10", client.ExtraFields[9]);
                            break;
                        case "clients.extrafield11":
                            if (String.IsNullOrEmpty(client.ExtraFields[10])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField11", client.ExtraFields[10]);
                            break;
                        case "clients.extrafield12":
                            if (String.IsNullOrEmpty(client.ExtraFields[11])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField12", client.ExtraFields[11]);
                            break;
                        case "clients.extrafield13":
                            if (String.IsNullOrEmpty(client.ExtraFields[12])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField13", client.ExtraFields[12]);
                            break;
                        case "clients.extrafield14":
                            if (String.IsNullOrEmpty(client.ExtraFields[13])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField14", client.ExtraFields[13]);
                            break;
                        case "clients.extrafield15":
                            if (String.IsNullOrEmpty(client.ExtraFields[14])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField15", client.ExtraFields[14]);
                            break;
                        case "clients.extrafield16":
                            if (String.IsNullOrEmpty(client.ExtraFields[15])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField16", client.ExtraFields[15]);
                            break;
                        case "clients.extrafield17":
                            if (String.IsNullOrEmpty(client.ExtraFields[16])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField17", client.ExtraFields[16]);
                            break;
                        case "clients.extrafield18":
                            if (String.IsNullOrEmpty(client.ExtraFields[17])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField18", client.ExtraFields[17]);
                            break;
                        case "clients.extrafield19":
                            if (String.IsNullOrEmpty(client.ExtraFields[18])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField19", client.ExtraFields[18]);
                            break;
                        case "clients.extrafield20":
                            if (String.IsNullOrEmpty(client.ExtraFields[19])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField20", client.ExtraFields[19]);
                            break;
                        case "clients.extrafield21":
                            if (String.IsNullOrEmpty(client.ExtraFields[20])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField21", client.ExtraFields[20]);
                            break;
                        case "clients.extrafield22":
                            if (String.IsNullOrEmpty(client.ExtraFields[21])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField22", client.ExtraFields[21]);
                            break;
                        case "clients.extrafield23":
                            if (String.IsNullOrEmpty(client.ExtraFields[22])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField23", client.ExtraFields[22]);
                            break;
                        case "clients.extrafield24":
                            if (String.IsNullOrEmpty(client.ExtraFields[23])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField24", client.ExtraFields[23]);
                            break;
                        case "clients.extrafield25":
                            if (String.IsNullOrEmpty(client.ExtraFields[24])) { continue; }
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraField25", client.ExtraFields[24]);
                            break;

                        // Ship-address cases pass the constant true instead of a value taken from
                        // the client, so nothing is checked for emptiness here; the parameter only
                        // signals that this column takes part in the comparison, and it is added
                        // whatever the client holds.
                        case "clientsshipaddresses.name":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Name", true);
                            break;
                        case "clientsshipaddresses.address1":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Address1", true);
                            break;
                        case "clientsshipaddresses.address2":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Address2", true);
                            break;
                        case "clientsshipaddresses.address3":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Address3", true);
                            break;
                        case "clientsshipaddresses.city":
                            cmdDuplicateCheck.Parameters.AddWithValue("@City", true);
                            break;
                        case "clientsshipaddresses.county":
                            cmdDuplicateCheck.Parameters.AddWithValue("@County", true);
                            break;
                        case "clientsshipaddresses.state":
                            cmdDuplicateCheck.Parameters.AddWithValue("@State", true);
                            break;
                        case "clientsshipaddresses.zip":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Zip", true);
                            break;
                        case "clientsshipaddresses.country":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Country", true);
                            break;
                        case "clientsshipaddresses.phone":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Phone", true);
                            break;
                        case "clientsshipaddresses.fax":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Fax", true);
                            break;
                        case "clientsshipaddresses.email":
                            cmdDuplicateCheck.Parameters.AddWithValue("@Email", true);
                            break;
                        case "clientsshipaddresses.integrationid":
                            cmdDuplicateCheck.Parameters.AddWithValue("@IntegrationID", true);
                            break;
                        // The ship-address extra fields use @ExtraShippingFieldN names so they
                        // stay apart from the billing @ExtraFieldN parameters; only five are
                        // recognised, so clientsshipaddresses.extrafield6 and higher fall through
                        // to default.
                        case "clientsshipaddresses.extrafield1":
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraShippingField1", true);
                            break;
                        case "clientsshipaddresses.extrafield2":
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraShippingField2", true);
                            break;
                        case "clientsshipaddresses.extrafield3":
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraShippingField3", true);
                            break;
                        case "clientsshipaddresses.extrafield4":
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraShippingField4", true);
                            break;
                        case "clientsshipaddresses.extrafield5":
                            cmdDuplicateCheck.Parameters.AddWithValue("@ExtraShippingField5", true);
                            break;
                        // Unrecognised entries are skipped with continue rather than raising an
                        // error, so a misspelt configuration field narrows the check without any
                        // notice.
                        default:
                            continue;
                    }
                }

                // The command is disposed by this using together with the reader, and rows are
                // consumed one at a time while the connection stays open.
                using (cmdDuplicateCheck)
                using (SqlDataReader reader = cmdDuplicateCheck.ExecuteReader())
                while (reader.Read())
                {
                    DuplicateClient dupClient = new DuplicateClient();
                    // ClientID is rebuilt from its text form, so the column must hold a GUID
                    // string; a DBNull value becomes an empty string, for which the Guid
                    // constructor throws FormatException.
                    dupClient.ClientID = new Guid(reader["ClientID"].ToString());
                    // ClientName and IntegrationID are read with ToString, so a DBNull column
                    // becomes an empty string rather than null.
                    dupClient.ClientName = reader["ClientName"].ToString();
                    dupClient.IntegrationID = reader["IntegrationID"].ToString();
                    // The Match column is used as a composite format string in which {0} and {1}
                    // are filled in below, so any literal braces in it must be doubled, and a
                    // placeholder beyond {1} makes String.Format throw.
                    string formatReplace = reader["Match"].ToString();
                    // When AddressReplaceTextForBilling is non-empty, both placeholders receive
                    // that same text; otherwise {0} becomes "Billing" and {1} becomes "Bill to".
                    // For example, a Match of "{0} city matches" gives "Billing city matches" by
                    // default, or "Invoice city matches" when the setting is "Invoice".
                    if (AppConfig.AddressReplaceTextForBilling != null && AppConfig.AddressReplaceTextForBilling.Length > 0)
                        formatReplace = String.Format(formatReplace, AppConfig.AddressReplaceTextForBilling, AppConfig.AddressReplaceTextForBilling);
                    else
                        formatReplace = String.Format(formatReplace, "Billing", "Bill to");
                    dupClient.Match = formatReplace;
                    // Rows are added in the order the procedure returns them, and no
                    // de-duplication happens here.
                    lReturnList.Add(dupClient);
                }
            }
            return lReturnList;
        }

        /// <summary>
        /// Saves or clears the client's stored quoting preferences and then always replaces both
        /// discount code sets, so calling it with preferences that hold no data still rewrites the
        /// codes.
        /// </summary>
        public override void SaveClientPreferences(Guid ClientID, QuotingPreferences oPreferences)
        {
            // HasData(false) decides between clearing and saving; when it reports no data the
            // stored preferences are removed through DeleteClientPreferences and no preferences
            // are written.
            if (!oPreferences.HasData(false))
            {
                DeleteClientPreferences(ClientID);
            }
            else
            {
                // A default QuotingPreferences is built only for comparison: each scalar below is
                // sent only when it differs from that default. For example, if MarginPct equals
                // the default value, @MarginPct is omitted and the procedure receives no value for
                // it.
                QuotingPreferences oDefaultPrefs = new QuotingPreferences();
                using (SqlConnection connClientPreferences = new SqlConnection())
                {
                    connClientPreferences.ConnectionString = sDataBaseLocation;
                    connClientPreferences.Open();

                    using (SqlCommand cmdAddClientPreferences = new SqlCommand("AddUpdateClientPreferences", connClientPreferences))
                    {
                        cmdAddClientPreferences.CommandType = CommandType.StoredProcedure;
                        cmdAddClientPreferences.Parameters.AddWithValue("@ClientID", ClientID);

                        // Configurator preferences are sent as a zipped serialization only when
                        // the list is non-null and non-empty; otherwise @PreferencesXmlComp is
                        // left off the call.
                        if ((oPreferences.ConfiguratorPreferences != null) && (oPreferences.ConfiguratorPreferences.Count > 0))
                        {
                            // When CheckForTranslatedPrefsGlobalChanges is on, the list is first
                            // passed through TranslatePreferenceList with false, and the result is
                            // serialized and zipped; otherwise the list's own serialization is
                            // zipped unchanged.
                            if ((AppConfig != null) && (AppConfig.CheckForTranslatedPrefsGlobalChanges))
                                cmdAddClientPreferences.Parameters.AddWithValue("@PreferencesXmlComp", Zip.ZipData(QuotingPreferences.TranslatePreferenceList(oPreferences.ConfiguratorPreferences, false).GetSerialization()));
                            else
                                cmdAddClientPreferences.Parameters.AddWithValue("@PreferencesXmlComp", Zip.ZipData(oPreferences.ConfiguratorPreferences.GetSerialization()));
                        }


                        // All eleven of these checks follow the same pattern, so adding a new
                        // preference means adding both the comparison against the default and a
                        // matching procedure parameter.
                        if (oPreferences.Disclaimer != oDefaultPrefs.Disclaimer) { cmdAddClientPreferences.Parameters.AddWithValue("@Disclaimer", oPreferences.Disclaimer); }
                        if (oPreferences.MarginAmt != oDefaultPrefs.MarginAmt) { cmdAddClientPreferences.Parameters.AddWithValue("@MarginAmt", oPreferences.MarginAmt); }
                        if (oPreferences.MarginPct != oDefaultPrefs.MarginPct) { cmdAddClientPreferences.Parameters.AddWithValue("@MarginPct", oPreferences.MarginPct); }
                        if (oPreferences.Tax1 != oDefaultPrefs.Tax1) { cmdAddClientPreferences.Parameters.AddWithValue("@Tax1", oPreferences.Tax1); }
                        if (oPreferences.Tax2 != oDefaultPrefs.Tax2) { cmdAddClientPreferences.Parameters.AddWithValue("@Tax2", oPreferences.Tax2); }
                        if (oPreferences.FreightAmt != oDefaultPrefs.FreightAmt) { cmdAddClientPreferences.Parameters.AddWithValue("@FreightAmt", oPreferences.FreightAmt); }
                        if (oPreferences.FreightPct != oDefaultPrefs.FreightPct) { cmdAddClientPreferences.Parameters.AddWithValue("@FreightPct", oPreferences.FreightPct); }
                        if (oPreferences.LaborAmt != oDefaultPrefs.LaborAmt) { cmdAddClientPreferences.Parameters.AddWithValue("@LaborAmt", oPreferences.LaborAmt); }
                        if (oPreferences.LaborPct != oDefaultPrefs.LaborPct) { cmdAddClientPreferences.Parameters.AddWithValue("@LaborPct", oPreferences.LaborPct); }
                        if (oPreferences.LaborTaxable != oDefaultPrefs.LaborTaxable) { cmdAddClientPreferences.Parameters.AddWithValue("@LaborTaxable", oPreferences.LaborTaxable); }
                        if (oPreferences.FreightTaxable != oDefaultPrefs.FreightTaxable) { cmdAddClientPreferences.Parameters.AddWithValue("@FreightTaxable", oPreferences.FreightTaxable); }

                        // One procedure call covers both insert and update of the client's
                        // preferences; the explicit Close is followed by the using blocks
                        // disposing the command and connection.
                        cmdAddClientPreferences.ExecuteNonQuery();
                        connClientPreferences.Close();
                    }
                }
            }

            //Save discount codes
            this.SaveClientDiscountCodes(ClientID, oPreferences.DiscountCodes, DiscountCodesContext.Standard);
            // The two calls use separate contexts, so Standard codes and CustomerList codes are
            // replaced independently; each call deletes only its own context before inserting, and
            // both run even after the preferences were deleted.
            this.SaveClientDiscountCodes(ClientID, oPreferences.CustomerListPriceCodes, DiscountCodesContext.CustomerList);
        }

        /// <summary>
        /// Removes the client's stored preferences through the DeleteClientPreferences procedure;
        /// this method makes no discount code call.
        /// </summary>
        public override void DeleteClientPreferences(Guid ClientID)
        {
            using (SqlConnection connClientPreferences = new SqlConnection())
            {
                connClientPreferences.ConnectionString = sDataBaseLocation;
                connClientPreferences.Open();

                using (SqlCommand cmdDeleteClientPreferences = new SqlCommand("DeleteClientPreferences", connClientPreferences))
                {
                    cmdDeleteClientPreferences.CommandType = CommandType.StoredProcedure;
                    cmdDeleteClientPreferences.Parameters.AddWithValue("@ClientID", ClientID);
                    cmdDeleteClientPreferences.ExecuteNonQuery();
                    connClientPreferences.Close();
                }
            }
        }

        /// <summary>
        /// Replaces the client's discount codes of one context: the existing codes of eDiscountType
        /// are deleted first, then each code in lCodes is inserted with its ID and percentage. An
        /// empty lCodes leaves the client with no codes of that context, and lCodes must not be
        /// null, since the foreach would throw after the delete has already run.
        /// </summary>
        public override void SaveClientDiscountCodes(Guid ClientID, DiscountCodeList lCodes, DiscountCodesContext eDiscountType)
        {
            // The delete runs on its own connection and completes before the inserts begin, and no
            // transaction spans the two, so an insert that throws leaves the old codes removed and
            // only the codes before it stored.
            this.DeleteClientDiscountCodes(ClientID, eDiscountType);

            using (SqlConnection connClientDiscountCodes = new SqlConnection())
            {
                connClientDiscountCodes.ConnectionString = sDataBaseLocation;
                connClientDiscountCodes.Open();

                // A new command is built for each code so every call gets a fresh parameter set,
                // while all inserts share the one open connection.
                string sCommand = "AddClientDiscountCode";
                foreach (DiscountCode oCode in lCodes)
                {
                    using (SqlCommand cmdAddClientDiscountCode = new SqlCommand(sCommand, connClientDiscountCodes))
                    {
                        cmdAddClientDiscountCode.CommandType = CommandType.StoredProcedure;
                        cmdAddClientDiscountCode.Parameters.AddWithValue("@ClientID", ClientID);
                        // The context is sent as its integer enum value, so the numbering of
                        // DiscountCodesContext must stay aligned with the values the database
                        // holds.
                        cmdAddClientDiscountCode.Parameters.AddWithValue("@DiscountType", (int)eDiscountType);
                        cmdAddClientDiscountCode.Parameters.AddWithValue("@DiscountCodeID", oCode.ID);
                        cmdAddClientDiscountCode.Parameters.AddWithValue("@Percentage", oCode.Percent);
                        cmdAddClientDiscountCode.ExecuteNonQuery();
                    }
                }
                connClientDiscountCodes.Close();
            }
        }

        /// <summary>
        /// Removes only the client's codes whose type equals the given context, sent as the same
        /// integer value that SaveClientDiscountCodes uses when inserting.
        /// </summary>
        public override void DeleteClientDiscountCodes(Guid ClientID, DiscountCodesContext eDiscountType)
        {
            using (SqlConnection connClientDiscountCodes = new SqlConnection())
            {
                connClientDiscountCodes.ConnectionString = sDataBaseLocation;
                connClientDiscountCodes.Open();

                using (SqlCommand cmdDeleteClientDiscountCodes = new SqlCommand("DeleteClientDiscountCodes", connClientDiscountCodes))
                {
                    cmdDeleteClientDiscountCodes.CommandType = CommandType.StoredProcedure;
                    cmdDeleteClientDiscountCodes.Parameters.AddWithValue("@ClientID", ClientID);
                    cmdDeleteClientDiscountCodes.Parameters.AddWithValue("@DiscountType", (int)eDiscountType);
                    cmdDeleteClientDiscountCodes.ExecuteNonQuery();
                    connClientDiscountCodes.Close();
                }
            }
        }
        #endregion

        #region Brands / Vendors

        /// <summary>
        /// Clears all brand links for a client; AddClientsToBrands calls it before inserting so the
        /// saved set replaces the old one instead of adding to it.
        /// </summary>
        private void DeleteClientsToBrands(Guid ClientID)
        {
            using (SqlConnection connClients = new SqlConnection())
            {
                connClients.ConnectionString = sDataBaseLocation;
                connClients.Open();

                using (SqlCommand cmdDeleteClientBrands = new SqlCommand("DeleteClientsToBrands", connClients))
                {
                    cmdDeleteClientBrands.CommandType = CommandType.StoredProcedure;
                    cmdDeleteClientBrands.Parameters.AddWithValue("@ClientID", ClientID);
                    cmdDeleteClientBrands.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Clears all brand links for a user; AddUsersToBrands calls it first so the saved set
        /// replaces the existing one.
        /// </summary>
        private void DeleteUsersToBrands(Guid UserID)
        {
            using (SqlConnection connClients = new SqlConnection())
            {
                connClients.ConnectionString = sDataBaseLocation;
                connClients.Open();

                using (SqlCommand cmdDeleteUserBrands = new SqlCommand("DeleteUsersToBrands", connClients))
                {
                    cmdDeleteUserBrands.CommandType = CommandType.StoredProcedure;
                    cmdDeleteUserBrands.Parameters.AddWithValue("@UserID", UserID);
                    cmdDeleteUserBrands.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Inserts a list of Brands (Vendor IDs) for a given Client ID
        /// </summary>
        /// <param name="ClientID"></param>
        /// <param name="lBrands"></param>
        public override void AddClientsToBrands(Guid ClientID, List<int> lBrands)
        {
            // The delete runs even when lBrands is null or empty, so passing either removes all of
            // the client's brand links and inserts nothing.
            DeleteClientsToBrands(ClientID);

            if ((lBrands != null) && lBrands.Count > 0)
            {
                using (SqlConnection connClients = new SqlConnection())
                {
                    connClients.ConnectionString = sDataBaseLocation;
                    connClients.Open();

                    // Each vendor ID becomes one procedure call on the shared connection, and no
                    // transaction spans the delete and the inserts, so a failing insert leaves
                    // only the brands before it linked.
                    foreach (int iVendorID in lBrands)
                    {
                        using (SqlCommand cmdAddClientBrand = new SqlCommand("AddClientsToBrands", connClients))
                        {
                            cmdAddClientBrand.CommandType = CommandType.StoredProcedure;
                            cmdAddClientBrand.Parameters.AddWithValue("@ClientID", ClientID);
                            cmdAddClientBrand.Parameters.AddWithValue("@BrandID", iVendorID);
                            cmdAddClientBrand.ExecuteNonQuery();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Inserts a list of Brands (Vendor IDs) for a given User ID
        /// </summary>
        /// <param name="UserID"></param>
        /// <param name="lBrands"></param>
        public override void AddUsersToBrands(Guid UserID, List<int> lBrands)
        {
            // As with clients, the delete runs first and unconditionally, so a null or empty
            // lBrands clears the user's brand links.
            DeleteUsersToBrands(UserID);

            if ((lBrands != null) && lBrands.Count > 0)
            {
                using (SqlConnection connUsers = new SqlConnection())
                {
                    connUsers.ConnectionString = sDataBaseLocation;
                    connUsers.Open();

                    // Each vendor ID is inserted with its own command on the one open connection,
                    // in list order.
                    foreach (int iVendorID in lBrands)
                    {
                        using (SqlCommand cmdAddUserBrand = new SqlCommand("AddUsersToBrands", connUsers))
                        {
                            cmdAddUserBrand.CommandType = CommandType.StoredProcedure;
                            cmdAddUserBrand.Parameters.AddWithValue("@UserID", UserID);
                            cmdAddUserBrand.Parameters.AddWithValue("@BrandID", iVendorID);
                            cmdAddUserBrand.ExecuteNonQuery();
                        }
                    }
                }
            }
        }
        #endregion

        #region CP Brands
        /// <summary>
        /// Returns a list of ConfigPoint Brands object.  
        /// </summary>
        /// <param name="ActiveBrandsOnly"></param>
        /// <returns></returns>
        public override TormeVex.Brands.CPBrandList GetCPBrands(bool ActiveBrandsOnly)
        {
            // Returns one CPBrand per row from GetBaseCPBrandsInformation, and an empty list when
            // the procedure returns no rows.
            TormeVex.Brands.CPBrandList oCPBrands = new TormeVex.Brands.CPBrandList();
            using (SqlConnection connCPBrands = new SqlConnection())
            {
                connCPBrands.ConnectionString = sDataBaseLocation;
                connCPBrands.Open();

                using (SqlCommand cmdCPBrands = new SqlCommand("GetBaseCPBrandsInformation", connCPBrands))
                {
                    cmdCPBrands.CommandType = CommandType.StoredProcedure;
                    // Convert.ToByte turns the flag into 1 for true and 0 for false for the
                    // procedure parameter.
                    cmdCPBrands.Parameters.AddWithValue("@ActiveBrandsOnly", Convert.ToByte(ActiveBrandsOnly));
                    using (SqlDataReader rsCPBrands = cmdCPBrands.ExecuteReader())
                    {
                        while (rsCPBrands.Read())
                        {
                            TormeVex.Brands.CPBrand oBrand = new TormeVex.Brands.CPBrand();

                            // Each column is checked for DBNull before conversion, so a null
                            // column leaves that property at whatever the new CPBrand holds; a row
                            // with a null DisplayName is still added with its BrandID and backend
                            // name.
                            if (rsCPBrands["BrandID"] != DBNull.Value)
                            {
                                oBrand.BrandID = Convert.ToInt32(rsCPBrands["BrandID"]);
                            }

                            if (rsCPBrands["DisplayName"] != DBNull.Value)
                            {
                                oBrand.DisplayName = Convert.ToString(rsCPBrands["DisplayName"]);
                            }

                            if (rsCPBrands["PKVendorBackendName"] != DBNull.Value)
                            {
                                oBrand.PKVendorBackendName = Convert.ToString(rsCPBrands["PKVendorBackendName"]);
                            }

                            // Brands are added in the order the reader returns them, with no
                            // filtering beyond what the procedure applies.
                            oCPBrands.Add(oBrand);
                        }
                    }
                }
            }
            return oCPBrands;
        }
        #endregion

    } //end of class
}
