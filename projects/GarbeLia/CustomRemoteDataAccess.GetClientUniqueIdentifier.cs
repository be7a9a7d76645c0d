/*
 * Static ADO.NET helpers that look up quote, client, address and discount data and return strings,
 * DataTables, address objects or keyed dictionaries. Most methods open their own SqlConnection
 * from a connection string, run a text query, and dispose the connection before returning. The
 * discount path is a chain on one already-open connection: the client's company discounts are read
 * first, then client effective-date rows active on the given date replace their percentages, then
 * preset links are followed to preset effective-date rows. A preset dictionary built in the first
 * step is changed in place by the later steps. The two lookup-by-list methods split their inputs
 * into batches of 500 named parameters and unwrap single-quoted values before binding them.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;
using PrineDex;
using System.Text;

namespace GarbeLia
{
    /// <summary>
    /// Class for implementing remote data access functions that are specific to Alvevio
    /// that don't exist in the base class
    /// </summary>
    public partial class CustomRemoteDataAccess
    {
        #region GetClientUnique Identifier

        /// <summary>
        /// Gets the client number as a string.
        /// </summary>
        /// <param name="clientID">The client ID.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <returns>The string value or empty string</returns>
        public static string GetClientUniqueIdentifier(Guid clientID, string connectionString)
        {
            // ExecuteScalar returns null when no client row matches. When a row exists but
            // ExtraField7 is NULL it returns DBNull.Value, whose ToString() is an empty string, so
            // both cases end with string.Empty.
            const string sql = "SELECT ExtraField7 FROM Clients WHERE ClientID = @ClientID";
            string val = string.Empty;
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                using (SqlCommand cmdGetClientUserName = new SqlCommand(sql, conn))
                {
                    // The connection is opened inside the command's using block. The outer using
                    // disposes it, which also closes it, even if ExecuteScalar throws.
                    conn.Open();
                    cmdGetClientUserName.CommandType = CommandType.Text;
                    cmdGetClientUserName.Parameters.AddWithValue("@ClientID", clientID);
                    object value = cmdGetClientUserName.ExecuteScalar();
                    if (value != null)
                    {
                        val = value.ToString();
                    }
                }
            }
            return val;
        }
        #endregion

        #region Get Quote Name and Project Name
        /// <summary>
        /// Gets the quote name and project name for the specified quote id.
        /// </summary>
        /// <param name="quoteID">The quote ID.</param>
        /// <param name="connectionString">The connection string.</param>
        /// <returns></returns>
        public static Tuple<string, string> GetQuoteNameAndProjectName(Guid quoteID, string connectionString)
        {
            // Only the first matching row is read. If the QuoteID does not exist, both names stay
            // string.Empty.
            const string sql = @"SELECT ProjectName,QuoteName FROM quotes WHERE QuoteID = @QuoteID";
            string quoteName = string.Empty;
            string projectName = string.Empty;
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    conn.Open();
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        if (rdr.Read())
                        {
                            // A NULL column becomes an empty string through DBNull.ToString(), so
                            // neither tuple item is ever null.
                            projectName = rdr["ProjectName"].ToString();
                            quoteName = rdr["QuoteName"].ToString();
                        }
                    }
                }
            }
            // The order is Item1 = ProjectName and Item2 = QuoteName, the reverse of the method
            // name. Callers must read the items in that order.
            return new Tuple<string, string>(projectName, quoteName);
        }
        #endregion

        #region GetPartLines
        /// <summary>
        /// Returns one row per LineItems record under a LineItemMaster of the quote whose
        /// configurator is named 'Parts'. When brandsToSend is non-empty, the rows are also limited
        /// to those brands. A null list throws on the Count check.
        /// </summary>
        public static DataTable GetPartLines(Guid quoteID, List<int> brandsToSend, string connectionString)
        {
            DataSet partsDataSet = new DataSet();

             string sql = @"SELECT LI.PartNumber,LI.LineItemQuantity, LIM.Quantity, LIM.BrandId,LIM.LineItemMasterID,LIM.LineNumber,LIM.Description,
                                                LI.DealerPrice,LI.ListPrice, LI.ProductCode
                                                FROM LineItemMaster LIM WITH (NOLOCK)
                                                INNER JOIN Configurators C WITH (NOLOCK) ON C.ConfiguratorID = LIM.ConfiguratorID
                                                INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID
                                                WHERE LIM.quoteid=@QuoteID
                                                AND ConfiguratorName='Parts' ";

            // An empty brand list adds no brand condition, so every brand is returned rather than
            // none.
            if (brandsToSend.Count > 0)
            {
                // The integers are joined into the IN list text. For example, brands {3, 7} append
                // " AND BrandId IN (3,7)".
                string brandids = string.Join(",", brandsToSend.ToArray());
                sql += " AND BrandId IN (" + brandids + ")";
            }

            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    conn.Open();
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);

                    // The adapter runs the command on the already-open connection and puts the
                    // single result set into a new table in the DataSet.
                    new SqlDataAdapter(cmd).Fill(partsDataSet);
                }
            }
            // The SELECT always yields one result set, so Tables[0] exists. When nothing matches,
            // it has the columns but no rows.
            return partsDataSet.Tables[0];
        }
        #endregion

        #region GetAddressInfo
        /// <summary>
        /// Gets the address info for the specified quote
        /// </summary>
        /// <returns></returns>
        public static AddressInfo GetAddressInfo(Guid quoteID, string connectionString)
        {
            // addressInfo holds the quote's own shipping address. newaddressInfo holds the client
            // shipping record it points to, if there is one. The final result is decided by
            // comparing the two.
            AddressInfo addressInfo = null;
            AddressInfo newaddressInfo = null;
            string sql = @"SELECT  [Name],[Address1],[Address2],[Address3],[City],[State],[Country],
                                               [PostalCode],[Phone],[Fax],[County],[Email],[MobilePhone], [ClientShippingRecordID]
                                                FROM QuoteShippingAddress
                                                WHERE QuoteID = @QuoteID ";
            // Guid.Empty means the quote row has no linked client shipping record, and the second
            // query is then skipped.
            Guid ShipingRecordID = Guid.Empty;
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        // Only the first QuoteShippingAddress row is used. With no row,
                        // addressInfo stays null and the method returns null.
                        if (rdr.Read())
                        {
                            addressInfo = new AddressInfo();
                            // Each property is assigned only when its column is non-NULL. NULL
                            // columns keep whatever default AddressInfo gives them, and the same
                            // rule applies to the second record, so the later field-by-field
                            // comparison treats matching NULLs as equal.
                            if (rdr["Name"] != DBNull.Value)
                            {
                                addressInfo.Name = Convert.ToString(rdr["Name"]);
                            }
                            if (rdr["Address1"] != DBNull.Value)
                            {
                                addressInfo.Address1 = Convert.ToString(rdr["Address1"]);
                            }
                            if (rdr["Address2"] != DBNull.Value)
                            {
                                addressInfo.Address2 = Convert.ToString(rdr["Address2"]);
                            }
                            if (rdr["Address3"] != DBNull.Value)
                            {
                                addressInfo.Address3 = Convert.ToString(rdr["Address3"]);
                            }
                            if (rdr["City"] != DBNull.Value)
                            {
                                addressInfo.City = Convert.ToString(rdr["City"]);
                            }
                            if (rdr["State"] != DBNull.Value)
                            {
                                addressInfo.State = Convert.ToString(rdr["State"]);
                            }
                            if (rdr["PostalCode"] != DBNull.Value)
                            {
                                addressInfo.PostalCode = Convert.ToString(rdr["PostalCode"]);
                            }
                            if (rdr["Country"] != DBNull.Value)
                            {
                                addressInfo.Country = Convert.ToString(rdr["Country"]);
                            }
                            if (rdr["County"] != DBNull.Value)
                            {
                                addressInfo.County = Convert.ToString(rdr["County"]);
                            }
                            if (rdr["Phone"] != DBNull.Value)
                            {
                                addressInfo.Phone = Convert.ToString(rdr["Phone"]);
                            }
                            if(rdr["MobilePhone"] != DBNull.Value)
                            {
                                addressInfo.MobilePhone = Convert.ToString(rdr["MobilePhone"]);
                            }
                            if (rdr["Fax"] != DBNull.Value)
                            {
                                addressInfo.Fax = Convert.ToString(rdr["Fax"]);
                            }
                            if (rdr["Email"] != DBNull.Value)
                            {
                                addressInfo.Email = Convert.ToString(rdr["Email"]);
                            }
                            if (rdr["ClientShippingRecordID"] != DBNull.Value)
                            {
                                // The uniqueidentifier is turned into a Guid through its string
                                // form.
                                ShipingRecordID = new Guid(rdr["ClientShippingRecordID"].ToString());
                            }
                        }
                    }
                }

                // This second command runs on the same connection only after the first reader has
                // been disposed, because a plain SqlConnection allows just one open reader at a
                // time.
                if (ShipingRecordID != Guid.Empty)
                {
                    string sql2 = @"SELECT  [Name],[Address1],[Address2],[Address3],[City],[State],[Country],
                                                            [Zip],[Phone],[Fax],[County],[Email],[MobilePhone] 
                                                    FROM ClientsShipAddresses 
                                                    WHERE ID = @ID ";
                    using (SqlCommand cmd = new SqlCommand(sql2, conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.AddWithValue("@ID", ShipingRecordID);
                        using (SqlDataReader rdr = cmd.ExecuteReader())
                        {
                            if (rdr.Read())
                            {
                                newaddressInfo = new AddressInfo();
                                if (rdr["Name"] != DBNull.Value)
                                {
                                    newaddressInfo.Name = Convert.ToString(rdr["Name"]);
                                }
                                if (rdr["Address1"] != DBNull.Value)
                                {
                                    newaddressInfo.Address1 = Convert.ToString(rdr["Address1"]);
                                }
                                if (rdr["Address2"] != DBNull.Value)
                                {
                                    newaddressInfo.Address2 = Convert.ToString(rdr["Address2"]);
                                }
                                if (rdr["Address3"] != DBNull.Value)
                                {
                                    newaddressInfo.Address3 = Convert.ToString(rdr["Address3"]);
                                }
                                if (rdr["City"] != DBNull.Value)
                                {
                                    newaddressInfo.City = Convert.ToString(rdr["City"]);
                                }
                                if (rdr["State"] != DBNull.Value)
                                {
                                    newaddressInfo.State = Convert.ToString(rdr["State"]);
                                }
                                // ClientsShipAddresses stores the postal code in a column named
                                // Zip. It is mapped onto PostalCode so the two records can be
                                // compared property by property.
                                if (rdr["Zip"] != DBNull.Value)
                                {
                                    newaddressInfo.PostalCode = Convert.ToString(rdr["Zip"]);
                                }
                                if (rdr["Country"] != DBNull.Value)
                                {
                                    newaddressInfo.Country = Convert.ToString(rdr["Country"]);
                                }
                                if (rdr["County"] != DBNull.Value)
                                {
                                    newaddressInfo.County = Convert.ToString(rdr["County"]);
                                }
                                if (rdr["Phone"] != DBNull.Value)
                                {
                                    newaddressInfo.Phone = Convert.ToString(rdr["Phone"]);
                                }
                                if (rdr["MobilePhone"] != DBNull.Value)
                                {
                                    newaddressInfo.MobilePhone = Convert.ToString(rdr["MobilePhone"]);
                                }
                                if (rdr["Fax"] != DBNull.Value)
                                {
                                    newaddressInfo.Fax = Convert.ToString(rdr["Fax"]);
                                }
                                if (rdr["Email"] != DBNull.Value)
                                {
                                    newaddressInfo.Email = Convert.ToString(rdr["Email"]);
                                }
                            }
                        }
                    }   
                }
            }

            // The result is null in three cases: the quote had no shipping row, the quote row
            // reports no address info, or it equals the linked client record in every field. It is
            // returned only when it differs from the saved client address.
            if (addressInfo != null)
            {
                if (addressInfo.HasAddressInfo)
                {
                    // The comparison uses string ==, which is ordinal and case-sensitive.
                    // Addresses that differ only in letter case or spacing therefore count as
                    // different, and the quote address is returned.
                    if (newaddressInfo != null
                        && addressInfo.Name == newaddressInfo.Name
                        && addressInfo.Address1 == newaddressInfo.Address1
                        && addressInfo.Address2 == newaddressInfo.Address2
                        && addressInfo.Address3 == newaddressInfo.Address3
                        && addressInfo.City == newaddressInfo.City
                        && addressInfo.State == newaddressInfo.State
                        && addressInfo.PostalCode == newaddressInfo.PostalCode
                        && addressInfo.Country == newaddressInfo.Country
                        && addressInfo.County == newaddressInfo.County
                        && addressInfo.Phone == newaddressInfo.Phone
                        && addressInfo.MobilePhone == newaddressInfo.MobilePhone
                        && addressInfo.Fax == newaddressInfo.Fax
                        && addressInfo.Email == newaddressInfo.Email)
                    {
                        addressInfo = null;
                    }
                }
                else
                {
                    addressInfo = null;
                }
            }

            return addressInfo;

        }

        #endregion

        #region CNR Discounts

        /// <summary>
        /// The overload opens a connection and delegates to the open-connection version. The result
        /// is fully built in memory before the using block disposes the connection.
        /// </summary>
        public static DiscountInfoList GetDiscountsForClientCompany(Guid clientID, Guid companyID, DateTime effectiveDate, string connectionstring)
        {
            using (SqlConnection conn = new SqlConnection(connectionstring))
            {
                conn.Open();
                return GetDiscountsForClientCompany(clientID, companyID, effectiveDate, conn);
            }
        }

        /// <summary>
        /// Precondition: openSQLConnection must already be open. The caller owns it, and this
        /// method and its helpers never close it.
        /// </summary>
        public static DiscountInfoList GetDiscountsForClientCompany(Guid clientID, Guid companyID, DateTime effectiveDate, SqlConnection openSQLConnection)
        {
            DiscountInfoList discInfo = new DiscountInfoList();
            
            SqlCommand cmd;
            // Prepare a DiscountID vs. Pre-Set_DiscountID collection for checking and overwriting Preset DiscountIds with effectivedates.
            Dictionary<Guid, Guid> discountsWithPresets = new Dictionary<Guid, Guid>();
            // Holds one ClientCompanyDiscountID per row read, in the same order as discInfo. The
            // effective-date lookup uses it.
            List<Guid> clientCompanyDiscountIDs = new List<Guid>();

            StringBuilder sbCommand = new StringBuilder();
            sbCommand.Append("SELECT Discounts.DiscountID, Discounts.DiscountName, CNR.Discounts2Clients.DiscountPercent, CNR.Discounts2Clients.PresetDiscountID, CNR.Discounts2Clients.ClientCompanyDiscountID ");
            sbCommand.Append("FROM Clients WITH (NOLOCK) ");
            sbCommand.Append("INNER JOIN CNR.Discounts2Clients WITH (NOLOCK) ON Clients.ClientID = CNR.Discounts2Clients.ClientID  ");
            sbCommand.Append("INNER JOIN Discounts WITH (NOLOCK) ON Discounts.DiscountID = CNR.Discounts2Clients.DiscountID ");
            sbCommand.Append("WHERE (((Clients.ClientID)=@ClientID) AND CompanyID=@CompanyID)");

            using (cmd = new SqlCommand(sbCommand.ToString(), openSQLConnection))
            {
                SqlParameter p = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                p.Value = clientID;
                cmd.Parameters.Add(p);

                SqlParameter p2 = new SqlParameter("@CompanyID", SqlDbType.UniqueIdentifier);
                p2.Value = companyID;
                cmd.Parameters.Add(p2);


                cmd.CommandType = CommandType.Text;
                using (SqlDataReader rdr = cmd.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        ClientCompanyDiscountInfo info = new ClientCompanyDiscountInfo();
                        // The direct casts assume DiscountID and DiscountName are never NULL; a
                        // DBNull value would throw InvalidCastException.
                        info.ID = (Guid)rdr["DiscountID"];
                        info.Name = (string)rdr["DiscountName"];
                        // check for preset discount
                        if (rdr["PresetDiscountID"] != DBNull.Value)
                        {
                            // Client has a Preset Discount
                            discountsWithPresets.Add(info.ID, (Guid)rdr["PresetDiscountID"]);
                        }
                        // This is the base percentage. ModifyDiscountValuesOnEffectiveDate may
                        // overwrite it from point-in-time records.
                        info.Value = Convert.ToSingle(rdr["DiscountPercent"]);
                        info.Source = DiscountInfo.DiscountSourceEnum.Client;

                        discInfo.Add(info);
                        // Get the ClientCompanyDiscountID to find a matching Point-in-Time record if necessary.
                        clientCompanyDiscountIDs.Add((Guid)rdr["ClientCompanyDiscountID"]);
                    }
                }

                // The client might have discounts that do not have discount or preset point in time records.
                // Get the Discount Point-in-Times that align with this DateTime stamp.
                Dictionary<Guid, ClientDiscountEffectiveDate> discountEffectiveDates = GetEffectiveDatesForClientDiscountIds(
                    clientID,
                    effectiveDate,
                    clientCompanyDiscountIDs,
                    openSQLConnection);

                // Go through the list of client discounts and make adjustments to 
                // discounts matching the effective dates just found that are matching the effective date parameter.
                ModifyDiscountValuesOnEffectiveDate(discInfo, discountEffectiveDates, discountsWithPresets, effectiveDate, openSQLConnection);

            }
            return discInfo;
        }

        /// <summary>
        /// Gets the discount effective dates by matching up the discount id and effective date, 
        /// but only returning records that pass the effective date parameter.
        /// </summary>
        /// <param name="clientId">The client id.</param>
        /// <param name="effectiveDate">The effective date.</param>
        /// <param name="clientCompanyDiscountIDs">The client company discount I ds.</param>
        /// <param name="conn">The conn.</param>
        /// <returns></returns>
        private static Dictionary<Guid, ClientDiscountEffectiveDate> GetEffectiveDatesForClientDiscountIds(Guid clientId, DateTime effectiveDate, List<Guid> clientCompanyDiscountIDs, SqlConnection conn)
        {
            // Keyed by DiscountID, not by ClientCompanyDiscountID. If two active rows resolve to
            // the same DiscountID, Add throws ArgumentException.
            Dictionary<Guid, ClientDiscountEffectiveDate> discountEffectiveDates = new Dictionary<Guid, ClientDiscountEffectiveDate>();
            #region Create Discount Effective Dates

            // With no ids, no query runs and an empty dictionary is returned. This also avoids
            // building an empty IN list.
            if (clientCompanyDiscountIDs.Count > 0)
            {
                // Check for the Discount IDs that match any effective dates, using the clientId as reference
                using (var discountEffectiveDatesCommand = new SqlCommand(
                    @"SELECT DiscountID, Value, CNR.DiscountEffectiveDate.PresetDiscountID, StartDate, EndDate, CNR.DiscountEffectiveDate.LastUpdated 
								FROM CNR.DiscountEffectiveDate
								INNER JOIN CNR.Discounts2Clients ON CNR.DiscountEffectiveDate.ClientCompanyDiscountID = CNR.Discounts2Clients.ClientCompanyDiscountID
								WHERE NOT StartDate > @EffectiveDate 
								AND (EndDate IS NULL OR NOT EndDate < @EffectiveDate)
								AND CNR.Discounts2Clients.ClientCompanyDiscountID IN ('" + string.Join("','", clientCompanyDiscountIDs.ToArray()) + "')", conn))
                {
                    discountEffectiveDatesCommand.Parameters.Add(new SqlParameter("EffectiveDate", effectiveDate));
                    using (SqlDataReader discountEffectiveDatesReader = discountEffectiveDatesCommand.ExecuteReader())
                    {
                        while (discountEffectiveDatesReader.Read())
                        {
                            ClientDiscountEffectiveDate cdEffectiveDate = new ClientDiscountEffectiveDate();
                            cdEffectiveDate.DiscountID = (Guid)discountEffectiveDatesReader[0];
                            // ClientID is copied from the argument rather than read from the row.
                            cdEffectiveDate.ClientID = clientId;
                            // When Value is NULL, Percent is left unassigned.
                            // ModifyDiscountValuesOnEffectiveDate still copies it onto the
                            // discount, so the discount gets that default value.
                            if (discountEffectiveDatesReader[1] != DBNull.Value)
                            {
                                cdEffectiveDate.Percent = Convert.ToSingle(discountEffectiveDatesReader[1]);
                            }
                            if (discountEffectiveDatesReader[2] != DBNull.Value)
                            {
                                cdEffectiveDate.PresetDiscountID = (Guid)discountEffectiveDatesReader[2];
                            }
                            cdEffectiveDate.StartDate = Convert.ToDateTime(discountEffectiveDatesReader[3]);
                            if (discountEffectiveDatesReader[4] != DBNull.Value)
                            {
                                cdEffectiveDate.EndDate = Convert.ToDateTime(discountEffectiveDatesReader[4]);
                            }
                            if (discountEffectiveDatesReader[5] != DBNull.Value)
                            {
                                cdEffectiveDate.LastUpdated = Convert.ToDateTime(discountEffectiveDatesReader[5]);
                            }
                            discountEffectiveDates.Add(cdEffectiveDate.DiscountID, cdEffectiveDate);
                        }
                    }
                }
            }
            #endregion
            return discountEffectiveDates;
        }

        /// <summary>
        /// Modifies the discount values on effective date.
        /// </summary>
        /// <param name="discounts">The discounts.</param>
        /// <param name="discountsEffectiveDates">The discounts effective dates.</param>
        /// <param name="discountsWithPresets">The discounts with presets.</param>
        /// <param name="effectiveDate">The effective date.</param>
        /// <param name="pplusConn">The ppplus conn.</param>
        private static void ModifyDiscountValuesOnEffectiveDate(DiscountInfoList discounts, Dictionary<Guid, ClientDiscountEffectiveDate> discountsEffectiveDates, Dictionary<Guid, Guid> discountsWithPresets, DateTime effectiveDate, SqlConnection pplusConn)
        {
            #region Modify the Discounts that match Effective Dates with the Client Discount Effective Date values.
            // Each element is cast to ClientCompanyDiscountInfo. GetDiscountsForClientCompany only
            // adds that type, but a list holding any other DiscountInfo subtype would throw
            // InvalidCastException here.
            foreach (ClientCompanyDiscountInfo discount in discounts)
            {
                ClientDiscountEffectiveDate clientEffectiveDate;
                // Discounts with no active client effective-date row keep their base percentage
                // and their base preset link.
                if (discountsEffectiveDates.TryGetValue(discount.ID, out clientEffectiveDate))
                {
                    // The active row's percentage replaces the base one, and its preset setting
                    // (present or absent) overrides the preset taken from the base row.
                    discount.Value = clientEffectiveDate.Percent;
                    discount.HasEffectiveDate = true;

                    if (clientEffectiveDate.PresetDiscountID != Guid.Empty)
                    {
                        // The Client Discount Date Effective has a Preset, so replace (or add if not currently set) some value
                        if (discountsWithPresets.ContainsKey(discount.ID))
                        {
                            // An active client row that names a preset redirects the discount to
                            // that preset, replacing any preset from Discounts2Clients.
                            discountsWithPresets[discount.ID] = clientEffectiveDate.PresetDiscountID;
                        }
                        else
                        {
                            discountsWithPresets.Add(discount.ID, clientEffectiveDate.PresetDiscountID);
                        }
                    }
                    else
                    {
                        // The Client Discount Data has no Preset Discount, so remove the value in the collection
                        if (discountsWithPresets.ContainsKey(discount.ID))
                        {
                            // An active client row without a preset removes the link. The second
                            // pass then leaves this discount at the percentage just set. For
                            // example, a base of 10% with preset P, plus an active row of 12% with
                            // no preset, ends at 12%.
                            discountsWithPresets.Remove(discount.ID);
                        }
                    }
                }
            }

            // If any of the record in the returned Client Discounts require a Preset (found in the collection) adjust the percentage to the value
            // from the effective date collection.

            if (discountsWithPresets.Count > 0)
            {
                // Several discounts may share one preset, so the list can contain duplicates. They
                // only repeat entries in the IN list.
                List<Guid> presetIds = discountsWithPresets.Values.ToList<Guid>();
                Dictionary<Guid, PresetDiscountEffectiveDate> discountEffectiveDates =
                    GetEffectiveDatesForPresetDiscountIds(
                    effectiveDate,
                    presetIds,
                    pplusConn);

                // Go through the list of client discounts and make adjustments to Preset discounts
                // matching the effective dates just found that are matching the effective date parameter.
                foreach (DiscountInfo discount in discounts)
                {
                    // Change the discount percentages if that record has a Preset that matches the effective date
                    if (discountsWithPresets.ContainsKey(discount.ID))
                    {
                        // If the preset has no active row on the effective date, the value from
                        // the first pass stays. Otherwise it is replaced. For example, an active
                        // client row of 12% with preset Q, where Q is active at 15%, ends at 15%.
                        Guid presetId = discountsWithPresets[discount.ID];
                        if (discountEffectiveDates.ContainsKey(presetId))
                        {
                            discount.Value = discountEffectiveDates[presetId].Percent;
                        }
                    }
                }
            }
            #endregion

        }


        /// <summary>
        /// Gets the discount effective dates by matching up the preset id and effective date, 
        /// but only returning records that pass the effective date parameter.
        /// </summary>
        /// <param name="effectiveDate">The effective date.</param>
        /// <param name="presetIds">The preset I ds.</param>
        /// <param name="conn">The conn.</param>
        /// <returns></returns>
        private static Dictionary<Guid, PresetDiscountEffectiveDate> GetEffectiveDatesForPresetDiscountIds(DateTime effectiveDate, List<Guid> presetIds, SqlConnection conn)
        {
            // Keyed by PresetDiscountID. Two active rows for the same preset make Add throw
            // ArgumentException.
            Dictionary<Guid, PresetDiscountEffectiveDate> discountEffectiveDates = new Dictionary<Guid, PresetDiscountEffectiveDate>();
            #region Create Discount Effective Dates

            // An empty list skips the query and returns an empty dictionary. The only caller in
            // this file already checks the count first.
            if (presetIds.Count > 0)
            {
                // Check for the Preset Discount IDs that match any effective dates from the provided effective date
                using (var discountEffectiveDatesCommand = new SqlCommand(
                    @"SELECT PresetDiscountID, Value, StartDate, EndDate, LastUpdated 
								FROM PresetDiscountEffectiveDates
								WHERE NOT StartDate > @EffectiveDate 
								AND NOT EndDate < @EffectiveDate
								AND PresetDiscountID IN ('" + string.Join("','", presetIds.ToArray()) + "')", conn))
                {
                    discountEffectiveDatesCommand.Parameters.Add(new SqlParameter("EffectiveDate", effectiveDate));
                    using (SqlDataReader discountEffectiveDatesReader = discountEffectiveDatesCommand.ExecuteReader())
                    {
                        while (discountEffectiveDatesReader.Read())
                        {
                            PresetDiscountEffectiveDate pdEffectiveDate = new PresetDiscountEffectiveDate();
                            pdEffectiveDate.PresetDiscountID = (Guid)discountEffectiveDatesReader[0];
                            // Value and LastUpdated are converted without a DBNull check. A NULL
                            // in either column makes Convert.ToDateTime or Convert.ToSingle throw
                            // InvalidCastException.
                            pdEffectiveDate.Percent = Convert.ToSingle(discountEffectiveDatesReader[1]);

                            pdEffectiveDate.StartDate = Convert.ToDateTime(discountEffectiveDatesReader[2]);
                            if (discountEffectiveDatesReader[3] != DBNull.Value)
                            {
                                pdEffectiveDate.EndDate = Convert.ToDateTime(discountEffectiveDatesReader[3]);
                            }
                            pdEffectiveDate.LastUpdated = Convert.ToDateTime(discountEffectiveDatesReader[4]);

                            discountEffectiveDates.Add(pdEffectiveDate.PresetDiscountID, pdEffectiveDate);
                        }
                    }
                }
            }

            #endregion
            return discountEffectiveDates;
        }
        #endregion

        #region Export Discount Effectives

        /// <summary>
        /// Builds the export query incrementally. The base WHERE 1=1 lets every optional filter be
        /// appended as " AND ...", and most filter values are bound through filterParameters.
        /// </summary>
        public static DataTable GetExportClientDiscountEffectiveDates(ExportDiscountFilters filters, string connectionString)
        {
            DataSet ds = new DataSet();
            List<SqlParameter> filterParameters = new List<SqlParameter>();
            StringBuilder strBld = new StringBuilder();
            strBld.Append(@"SELECT C.ClientName,C.IntegrationID,D.DiscountName, D.Description, ADF.BackOffice, ADF.PriceMethod, CDE.StartDate,CDE.EndDate,CDE.Value,DC.DiscountPercent
                                 FROM Discounts2Clients DC WITH (NOLOCK)
                                 INNER JOIN ClientDiscountEffectiveDates CDE WITH (NOLOCK)  ON DC.ClientID=CDE.ClientID AND DC.DiscountID=CDE.DiscountID
                                 INNER JOIN Clients C  WITH (NOLOCK) ON C.ClientID=DC.ClientID
                                 INNER JOIN Discounts D WITH (NOLOCK) ON D.DiscountID=DC.DiscountID
                                 LEFT JOIN CNR.AdditionalDiscountFields AS ADF ON ADF.DiscountID = D.DiscountID
                                 WHERE 1=1 ");
            // In ClientName and Description, every '*' becomes the SQL LIKE wildcard '%'. For
            // example, "Acme*" matches names starting with Acme.
            if (!string.IsNullOrEmpty(filters.ClientName))
            {
                strBld.AppendLine(" AND C.ClientName LIKE @ClientName");
                filterParameters.Add(new SqlParameter("@ClientName", filters.ClientName.Replace("*", "%")));
            }
            if (!string.IsNullOrEmpty(filters.ClientNumber))
            {
                var cnumber = filters.ClientNumber;

                // The client number is converted only when it ends with '*'. Then every '*' in it
                // is replaced, so "12*" becomes "12%", while "*12" stays as typed and matches a
                // literal asterisk.
                if (cnumber.EndsWith("*"))
                {
                    cnumber = filters.ClientNumber.Replace("*", "%");
                }

                // RTRIM removes trailing padding from IntegrationID, so a pattern without a
                // trailing wildcard can still match a padded value.
                strBld.AppendLine(" AND RTRIM(C.IntegrationID) LIKE @ClientNumber");
                filterParameters.Add(new SqlParameter("@ClientNumber", cnumber));
            }
            if (!string.IsNullOrEmpty(filters.DiscountName))
            {
                // DiscountName and BackOffice are exact matches with no wildcard handling.
                strBld.AppendLine(" AND D.DiscountName = @DiscountName");
                filterParameters.Add(new SqlParameter("@DiscountName", filters.DiscountName));
            }
            if (!string.IsNullOrEmpty(filters.Description))
            {
                strBld.AppendLine(" AND D.Description LIKE @Description");
                filterParameters.Add(new SqlParameter("@Description", filters.Description.Replace("*", "%")));
            }
            if (!string.IsNullOrEmpty(filters.BackOffice))
            {
                strBld.AppendLine(" AND ADF.BackOffice = @BackOffice");
                filterParameters.Add(new SqlParameter("@BackOffice", filters.BackOffice));
            }
            // PriceMethods.None means no price-method filter. Any other value is compared by its
            // integer value.
            if (filters.PriceMethod != PriceMethods.None)
            {
                strBld.AppendLine(string.Format(" AND ADF.PriceMethod = '{0}'", (int)filters.PriceMethod));
            }
            // The status flags are combined with OR. The group starts with " AND ( 1 = 0 " so each
            // chosen condition can be appended as " OR ...". A row passes if it meets any chosen
            // status.
            if (filters.Inactive || filters.Current || filters.Future || filters.Custom)
            {
                // The current time is the server's local DateTime.Now, taken once, so all three
                // conditions use the same instant.
                string datetimenow = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss");
                StringBuilder strBldOR = new StringBuilder(" AND ( 1 = 0 ");
                string inactiveCondition = string.Format(" OR (CDE.EndDate < '{0}') ", datetimenow);
                // Both comparisons are strict. A row whose StartDate equals the instant is neither
                // current nor future. Rows with a NULL EndDate never satisfy the inactive or
                // current conditions.
                string currentCondition = string.Format(" OR (CDE.StartDate < '{0}' AND '{0}' < CDE.EndDate) ", datetimenow);
                string futureCondition = string.Format(" OR ('{0}' < CDE.StartDate ) ", datetimenow);

                if (filters.Inactive)
                {
                    strBldOR.Append(inactiveCondition);
                }
                if (filters.Current)
                {
                    strBldOR.Append(currentCondition);
                }
                if (filters.Future)
                {
                    strBldOR.Append(futureCondition);
                }
                if (filters.Custom)
                {
                    // The custom range starts with 1=1 and adds one AND per bound.
                    // DateTime.MinValue means a bound is unset. If Custom is chosen with no
                    // bounds, this branch matches every row.
                    StringBuilder strCustomBld = new StringBuilder(" OR ( 1 = 1 ");
                    if (filters.StartDate1 != DateTime.MinValue)
                    {
                        // The date is passed as a typed parameter, so no text format is involved.
                        strCustomBld.AppendLine(" AND CDE.StartDate >= @StartDate1");
                        filterParameters.Add(new SqlParameter("@StartDate1", filters.StartDate1));
                    }
                    if (filters.StartDate2 != DateTime.MinValue)
                    {
                        strCustomBld.AppendLine(" AND CDE.StartDate <= @StartDate2");
                        filterParameters.Add(new SqlParameter("@StartDate2", filters.StartDate2));
                    }
                    if (filters.EndDate1 != DateTime.MinValue)
                    {
                        strCustomBld.AppendLine(" AND CDE.EndDate >= @EndDate1");
                        filterParameters.Add(new SqlParameter("@EndDate1", filters.EndDate1));
                    }
                    if (filters.EndDate2 != DateTime.MinValue)
                    {
                        strCustomBld.AppendLine(" AND CDE.EndDate <= @EndDate2");
                        filterParameters.Add(new SqlParameter("@EndDate2", filters.EndDate2));
                    }
                    strCustomBld.Append(" ) ");
                    strBldOR.Append(strCustomBld.ToString());
                }
                strBldOR.Append(" ) ");
                strBld.AppendLine(strBldOR.ToString());
            }

            // Rows come back sorted by client, then discount, then start date.
            strBld.AppendLine("ORDER BY C.ClientName,D.DiscountName,CDE.StartDate");
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                using (var cmd = new SqlCommand(strBld.ToString(), conn))
                {
                    conn.Open();
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddRange(filterParameters.ToArray());
                    new SqlDataAdapter(cmd).Fill(ds);
                }
            }
            return ds.Tables[0];
        }

        #endregion Export Discount Effectives

        /// <summary>
        /// Fills one dictionary in batches of at most 500 ids, which keeps each command well under
        /// SQL Server's 2100-parameter limit. For example, 1203 ids give three queries of 500, 500
        /// and 203. An empty list runs no query.
        /// </summary>
        public static Dictionary<string, Guid> GetClientIDs(List<string> IntegrationIDs, string connectionString)
        {
            Dictionary<string, Guid> container = new Dictionary<string, Guid>();
            List<string> splitcontainerIDs = new List<string>();
            for (int i = 0; i < IntegrationIDs.Count; i++)
            {
                splitcontainerIDs.Add(IntegrationIDs[i]);

                // The check on the last index flushes the final partial batch. Clear() lets the
                // same list collect the next batch.
                if (splitcontainerIDs.Count == 500 || i == IntegrationIDs.Count - 1)
                {
                    GetClientIDs(container, splitcontainerIDs, connectionString);
                    splitcontainerIDs.Clear();
                }
            }
            return container;
        }

        /// <summary>
        /// Each batch opens its own connection and adds its rows to the shared clientContainer.
        /// </summary>
        private static void GetClientIDs(Dictionary<string, Guid> clientContainer, List<string> IntegrationIDs, string connectionString)
        {
            List<string> parameterNames = new List<string>();
            for (int i = 0; i < IntegrationIDs.Count; i++)
            {
                // Parameter names are numbered by position in the batch: @IntegrationID0,
                // @IntegrationID1, and so on. The binding loop below must use the same order.
                parameterNames.Add("@IntegrationID" + i);
            }
            string sqlTxt = string.Format(@"SELECT DISTINCT ClientID, IntegrationID FROM Clients WITH (NOLOCK) WHERE IntegrationID IN ({0}) ", string.Join(",", parameterNames));
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sqlTxt, conn))
                {
                    for (int i = 0; i < IntegrationIDs.Count; i++)
                    {
                        // Values are bound as parameters after GetLiteralValue removes one pair of
                        // surrounding single quotes.
                        cmd.Parameters.AddWithValue(parameterNames[i], GetLiteralValue(IntegrationIDs[i]));
                    }
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // Keys are trimmed and upper-cased, so callers must normalize lookup
                            // keys the same way. Add throws ArgumentException if an IntegrationID
                            // returns more than one ClientID, if ids differ only by case or
                            // spacing, or if a duplicate input falls into a later batch.
                            clientContainer.Add(rdr["IntegrationID"].ToString().Trim().ToUpper(), Guid.Parse(rdr["ClientID"].ToString()));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Uses the same 500-per-batch splitting as GetClientIDs, but keys the results by discount
        /// name.
        /// </summary>
        public static Dictionary<string, DiscountAddionalInfo> GetDiscountAddionalInfo(List<string> DiscountNames, string connectionString)
        {
            Dictionary<string, DiscountAddionalInfo> container = new Dictionary<string, DiscountAddionalInfo>();
            List<string> splitcontainerIDs = new List<string>();
            for (int i = 0; i < DiscountNames.Count; i++)
            {
                splitcontainerIDs.Add(DiscountNames[i]);

                if (splitcontainerIDs.Count == 500 || i == DiscountNames.Count - 1)
                {
                    GetDiscountAddionalInfo(container, splitcontainerIDs, connectionString);
                    splitcontainerIDs.Clear();
                }
            }
            return container;
        }

        private static void GetDiscountAddionalInfo(Dictionary<string, DiscountAddionalInfo> discountContainer, List<string> DiscountNamess, string connectionString)
        {
            // The LEFT JOIN keeps discounts that have no AdditionalDiscountFields row. Their
            // BackOffice and PriceMethod columns come back NULL, and those properties are left
            // unassigned.
            string sqlTxt = string.Format(@"SELECT D.DiscountID, D.DiscountName, D.Description,AD.BackOffice,AD.PriceMethod FROM Discounts D WITH (NOLOCK) 
                                            LEFT JOIN CNR.AdditionalDiscountFields AD ON AD.DiscountID = D.DiscountID
                                            WHERE DiscountName IN ({0}) ", string.Join(",", Enumerable.Range(0, DiscountNamess.Count).Select(i => "@DiscountName" + i)));
            using (SqlConnection conn = new SqlConnection(connectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sqlTxt, conn))
                {
                    for (int i = 0; i < DiscountNamess.Count; i++)
                    {
                        // The parameter names here must match the @DiscountName0..n list built by
                        // Enumerable.Range above.
                        cmd.Parameters.AddWithValue("@DiscountName" + i, GetLiteralValue(DiscountNamess[i]));
                    }
                    using (SqlDataReader rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            DiscountAddionalInfo discount = new DiscountAddionalInfo();
                            // GetGuid and GetString throw on NULL, so DiscountID and DiscountName
                            // must be non-NULL. Column 4 must be an int column for GetInt32 to
                            // read it.
                            discount.DiscountID = rdr.GetGuid(0);
                            // The name is trimmed and upper-cased to form the dictionary key. Two
                            // discounts whose names differ only by case or padding, or one
                            // discount joined to several AdditionalDiscountFields rows, make Add
                            // throw ArgumentException.
                            discount.DiscountName = rdr.GetString(1).Trim().ToUpper();
                            if (rdr[2] != DBNull.Value)
                            { discount.Description = rdr.GetString(2); }
                            if (rdr[3] != DBNull.Value)
                            { discount.BackOffice = rdr.GetString(3); }
                            if (rdr[4] != DBNull.Value)
                            { discount.PriceMethod = (PriceMethods)Enum.ToObject(typeof(PriceMethods), rdr.GetInt32(4)); }
                            discountContainer.Add(discount.DiscountName, discount);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Unwraps a SQL-style quoted literal. If the trimmed value starts and ends with a single
        /// quote and has at least two characters, the outer quotes are removed and each doubled
        /// quote becomes one. For example, 'O''Neil' becomes O'Neil.
        /// </summary>
        private static string GetLiteralValue(string value)
        {
            string trimmed = value == null ? null : value.Trim();
            if (trimmed != null && trimmed.Length >= 2 && trimmed[0] == '\'' && trimmed[trimmed.Length - 1] == '\'')
            {
                return trimmed.Substring(1, trimmed.Length - 2).Replace("''", "'");
            }
            // Unquoted input is returned as given, untrimmed, so surrounding spaces are kept. A
            // null value is returned as null.
            return value;
        }
    }
}
