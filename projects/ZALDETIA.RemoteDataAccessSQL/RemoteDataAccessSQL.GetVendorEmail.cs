/*
 * Reads single values and lists from SQL Server for a partial remote data-access class: vendor
 * email and fax, an invoice's client, a client's invoice method, default pay terms and shipping
 * method, a shipping method's name, and the vendor list. Each single-value lookup opens its own
 * connection, runs one parameterized query, reads at most the first row and returns a default
 * (empty string, Guid.Empty or zero) when no row or a NULL comes back. Several lookups hold
 * m_oLockObject for their whole run, so those calls on one instance run one at a time. The product
 * filter loader reads the newest rules XML per brand and deserializes each into a rule set. The
 * public overloads then keep only the rules granted to the given client or its groupings and in
 * force on the given day.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using TormeVex;
    using TormeVex.CentralizedProductFiltering;
    using TormeVex.Inventory;
    using ZALDETIA.IDataAccess;
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text;
    using System.Xml;

    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns the vendor's Email, or an empty string when no vendor row matches or its Email
        /// is NULL; the connection string comes from the caller rather than sDataBaseLocation.
        /// </summary>
        public override string GetVendorEmail(Guid VendorID, string invDataBaseLocation)
        {
            // Holding m_oLockObject across the whole query serializes this call with the other
            // locked lookups on the same instance.
            lock (m_oLockObject)
            {
                string strEmail = "";

                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = invDataBaseLocation;
                    conn.Open();

                    using (SqlCommand command = new SqlCommand("SELECT Email FROM Vendor WHERE VendorID = @VendorID", conn))
                    {
                        command.CommandTimeout = CommandTimeOut;
                        command.CommandType = System.Data.CommandType.Text;
                        // AddWithValue infers an nvarchar parameter here because it is given the
                        // string form of the Guid.
                        command.Parameters.AddWithValue("@VendorID", VendorID.ToString());
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            // Only the first matching row is read; any further rows are ignored.
                            if (reader.Read())
                            {
                                if (reader["Email"] != DBNull.Value)
                                {
                                    // The direct cast expects a string column; any other type
                                    // would throw InvalidCastException.
                                    strEmail = (string)reader["Email"];
                                }
                            }

                        }
                    }
                }

                return strEmail;
            }
        }

        /// <summary>
        /// Works the same way as GetVendorEmail but reads Fax instead: empty string on no row or
        /// NULL, a caller-supplied connection string, and the same lock.
        /// </summary>
        public override string GetVendorFaxNumber(Guid VendorID, string invDataBaseLocation)
        {
            lock (m_oLockObject)
            {
                string strFax = "";

                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = invDataBaseLocation;
                    conn.Open();

                    using (SqlCommand command = new SqlCommand("SELECT Fax FROM Vendor WHERE VendorID = @VendorID", conn))
                    {
                        command.CommandTimeout = CommandTimeOut;
                        command.CommandType = System.Data.CommandType.Text;
                        command.Parameters.AddWithValue("@VendorID", VendorID.ToString());
                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                if (reader["Fax"] != DBNull.Value)
                                {
                                    strFax = (string)reader["Fax"];
                                }
                            }

                        }
                    }
                }

                return strFax;
            }
        }

        /// <summary>
        /// Returns the non-deleted vendors sorted by name, treating a NULL IsDeleted as not
        /// deleted; this method takes no lock and connects through GetSqlConnection.
        /// </summary>
        public override VendorLimitedInfoList GetAllVendorsLimitedInfo()
        {
            VendorLimitedInfoList oVendors = null;

            using (SqlConnection conn = GetSqlConnection())
            {
                // Vendors are only listed when the database is a Calnovio environment;
                // otherwise this returns null rather than an empty list, so callers must check for
                // null.
                if (ApplicationDatabaseSchema.IsCalnovioEnvironment(conn, ref m_IsCalnovioEnvironment))
                {
                    // Reaching here means the environment check passed; m_IsCalnovioEnvironment is
                    // passed by ref, so the check can read or update that field.
                    oVendors = new VendorLimitedInfoList();
                    SqlCommand command = new SqlCommand(@"SELECT VendorID, Name FROM Vendors
                                                            WHERE (IsDeleted = 0 or IsDeleted is Null)
                                                            ORDER BY Name", conn);
                    command.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        VendorLimitedInfo oVendor = null;

                        while (reader.Read())
                        {
                            oVendor = new VendorLimitedInfo();
                            // Convert.ToInt32 accepts any numeric column type but throws on a NULL
                            // VendorID, while Convert.ToString turns a NULL Name into an empty
                            // string.
                            oVendor.ID = Convert.ToInt32(reader["VendorID"]);
                            oVendor.Name = Convert.ToString(reader["Name"]);
                            oVendors.Add(oVendor);
                        }
                    }
                }
            }

            // The result is null when the environment check fails and an empty list when it passes
            // but no vendor qualifies.
            return oVendors;
        }

        /// <summary>
        /// Filters against today's date; DateTime.Today carries no time part.
        /// </summary>
        public override CentralizedProductFilterRuleSets LoadCentralizedProductFilterSets(Guid? clientID, ClientGroupingList clientGroupings, int? brandID)
        {
            return LoadCentralizedProductFilterSets(clientID, clientGroupings, brandID, DateTime.Today);
        }

        /// <summary>
        /// Returns the newest rule set per brand, limited to rules that apply to the client and
        /// cover effectiveDate; with no clientID, every loaded rule is returned unchecked.
        /// </summary>
        public CentralizedProductFilterRuleSets LoadCentralizedProductFilterSets(Guid? clientID, ClientGroupingList clientGroupings, int? brandID, DateTime effectiveDate)
        {
            // Dropping the time part makes the range check compare against midnight: a rule whose
            // EndDate falls later that same day still covers it, but one whose EffectiveDate is
            // later that day does not.
            effectiveDate = effectiveDate.Date;
            // Without a client there is nothing to check, so the loaded sets come back as they
            // are, and BuildFilterRulesHashTable is not called on them.
            if (!clientID.HasValue) return LoadCentralizedProductFilterSetsUnfiltered(brandID, effectiveDate);

            CentralizedProductFilterRuleSets uncheckedRuleSets = LoadCentralizedProductFilterSetsUnfiltered(brandID, effectiveDate);

            CentralizedProductFilterRuleSets oGrantedRuleSets = new CentralizedProductFilterRuleSets();

            foreach (CentralizedProductFilterRuleSet oCentralizedProductFilterRuleSet in uncheckedRuleSets.Values)
            {
                // The fresh set copies only brand and version, and rules are added back one by one
                // only when they pass both checks; a brand whose rules all fail still appears,
                // with an empty set.
                CentralizedProductFilterRuleSet oGranteRuleSet = new CentralizedProductFilterRuleSet();
                oGranteRuleSet.BrandId = oCentralizedProductFilterRuleSet.BrandId;
                oGranteRuleSet.VersionNumber = oCentralizedProductFilterRuleSet.VersionNumber;

                foreach (CentralizedProductFilterRule oCentralizedProductFilterRule in oCentralizedProductFilterRuleSet)
                {
                    bool isClientGranted = false;
                    bool isDateCovered = false;

                    // AllClients grants the rule to everyone, skipping the grouping and client
                    // lists.
                    if (oCentralizedProductFilterRule.AllClients)
                    {
                        isClientGranted = true;
                    }
                    else
                    {
                        // Groupings count only when the list has entries and a non-empty
                        // HashedIDList; otherwise the grouping check is skipped and only direct
                        // client IDs can grant the rule.
                        if ((clientGroupings != null) &&
                                (clientGroupings.Count > 0) &&
                                (clientGroupings.HashedIDList != null) &&
                                (clientGroupings.HashedIDList.Count > 0))
                        {
                            // For example, if the rule lists groupings G1 and G2 and HashedIDList
                            // contains G2, the loop stops at G2 with the rule granted.
                            foreach (Guid oGuid in oCentralizedProductFilterRule.ClientGroupingIds)
                            {
                                if (clientGroupings.HashedIDList.Contains(oGuid))
                                {
                                    isClientGranted = true;
                                    break;
                                }
                            }
                        }

                        // Direct client IDs are tried only when no grouping matched; clientID
                        // always has a value here because the null case returned early.
                        if (!isClientGranted && clientID.HasValue)
                        {
                            foreach (Guid oGuid in oCentralizedProductFilterRule.ClientIds)
                            {
                                if (clientID.HasValue && oGuid == clientID.Value)
                                {
                                    isClientGranted = true;
                                    break;
                                }
                            }
                        }
                    }

                    // Both ends are inclusive, and the date check runs for every rule, so an
                    // AllClients rule outside its range is still dropped.
                    isDateCovered = oCentralizedProductFilterRule.EffectiveDate <= effectiveDate && effectiveDate <= oCentralizedProductFilterRule.EndDate;

                    if (isClientGranted && isDateCovered)
                    {
                        oGranteRuleSet.Add(oCentralizedProductFilterRule);
                    }
                }

                // Only the first set for a brand is kept, so a brand never appears twice in the
                // result.
                if (!oGrantedRuleSets.ContainsKey(oGranteRuleSet.BrandId))
                {
                    oGrantedRuleSets.Add(oGranteRuleSet.BrandId, oGranteRuleSet);
                }
            }

            CentralizedProductFilterRuleSets returnValue = oGrantedRuleSets;

            // The lookup table is built once, after every granted rule has been added.
            returnValue.BuildFilterRulesHashTable();

            return returnValue;
        }

        /// <summary>
        /// Builds one of two queries that return, per brand, the highest version number and that
        /// version's rules XML, then turns each row that has XML into a rule set keyed by brand.
        /// </summary>
        private CentralizedProductFilterRuleSets LoadCentralizedProductFilterSetsUnfiltered(int? brandID, DateTime effectiveDate)
        {
            CentralizedProductFilterRuleSets oCentralizedProductFilterRuleSets = new CentralizedProductFilterRuleSets();
            StringBuilder sb = new StringBuilder();

            // With version filtering on, versions come from BrandVersionFilteringRules rows of
            // RuleType 1 whose start-to-end range contains effectiveDate, so the newest version in
            // force on that date wins; otherwise the newest stored version per brand is used
            // regardless of date.
            if (this.AppConfig != null && this.AppConfig.EnableProductFilterVersionFilteringRules)
            {
                //J-08166   To fixn effective date filtering, added conditions in query
                sb.AppendLine(@" SELECT BV.BrandID, MAX(BV.BrandVersion) AS MaxVersion, ");
                sb.AppendLine(@" ( ");
                sb.AppendLine(@" SELECT CentralizedProductFilterRuleVersions.rulesxml ");
                sb.AppendLine(@" FROM CentralizedProductFilterRuleVersions ");
                sb.AppendLine(@" WHERE BrandID = BV.BrandID ");
                sb.AppendLine(@" And ");
                sb.AppendLine(@" VersionNumber = MAX(BV.BrandVersion)) ");
                sb.AppendLine(@" AS RulesXML  ");
                sb.AppendLine(@" FROM BrandVersionFilteringRules BV ");
                sb.AppendLine(@" WHERE BV.RuleType = 1 ");
                if (brandID.HasValue)
                {
                    // The brand filter joins the query text only when a brand is given.
                    sb.AppendLine(" AND BV.brandid = @BrandID");
                }
                sb.AppendLine(" AND BV.StartDate <= @EffectiveDate ");
                sb.AppendLine(" AND BV.EndDate >= @EffectiveDate ");
                sb.AppendLine(@" GROUP BY BV.BrandID ");
                sb.AppendLine(" ORDER BY BV.BrandID ");
            }
            else
            {
                sb.AppendLine(@"SELECT DISTINCT CPFRV.brandid, ");
                sb.AppendLine(@"MAX(CPFRV.VersionNumber) AS maxversion, ");
                sb.AppendLine(@"( ");
                sb.AppendLine(@"SELECT CentralizedProductFilterRuleVersions.rulesxml ");
                sb.AppendLine(@"FROM CentralizedProductFilterRuleVersions ");
                sb.AppendLine(@"WHERE BrandID = CPFRV.brandid ");
                sb.AppendLine(@"	And ");
                sb.AppendLine(@"	VersionNumber = MAX(CPFRV.VersionNumber) ");
                sb.AppendLine(@") AS RulesXML ");
                sb.AppendLine(@"FROM CentralizedProductFilterRuleVersions CPFRV  ");

                if (brandID.HasValue)
                {
                    sb.AppendLine(@" where CPFRV.brandid = @BrandID");
                }

                sb.AppendLine(@"GROUP BY CPFRV.brandid  ");
                sb.AppendLine(@"ORDER BY CPFRV.brandid ");
            }
            

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand(sb.ToString(), conn))
                {
                    // Parameters are added under the same conditions that put them in the query
                    // text; a referenced parameter left unsupplied would make the command fail.
                    if (brandID.HasValue)
                    {
                        command.Parameters.AddWithValue("@BrandID", brandID.Value);
                    }
                    if (this.AppConfig != null && this.AppConfig.EnableProductFilterVersionFilteringRules)
                    {
                        command.Parameters.AddWithValue("@EffectiveDate", effectiveDate);
                    }

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // A NULL brandid or maxversion leaves the value at 0.
                            int iBrandId = 0, iMaxVersion = 0;
                            if (reader["brandid"] != DBNull.Value)
                            {
                                // Parsing the text form accepts whichever integer column type the
                                // server returns.
                                iBrandId = Int32.Parse(reader["brandid"].ToString());
                            }

                            if (reader["maxversion"] != DBNull.Value)
                            {
                                iMaxVersion = Int32.Parse(reader["maxversion"].ToString());
                            }

                            // Rows whose newest version has no XML are skipped, so that brand is
                            // absent from the result.
                            if (reader["RulesXML"] != DBNull.Value)
                            {
                                XmlDocument xdDoc = new XmlDocument();
                                // Malformed XML makes LoadXml throw, which ends the whole load
                                // with no partial result returned; the using blocks still close
                                // the reader and the connection.
                                xdDoc.LoadXml((string)reader["RulesXML"]);
                                CentralizedProductFilterRuleSet oCentralizedProductFilterRuleSet = new CentralizedProductFilterRuleSet();
                                oCentralizedProductFilterRuleSet.LoadSerialization(xdDoc.DocumentElement);
                                // The rules XML holds the rules alone: the set's brand and version are the row's.
                                oCentralizedProductFilterRuleSet.BrandId = iBrandId;
                                oCentralizedProductFilterRuleSet.VersionNumber = iMaxVersion;

                                // Negative brand IDs are dropped, and if a brand ever came back
                                // twice only its first row would be kept.
                                if (oCentralizedProductFilterRuleSet.BrandId >= 0 && !oCentralizedProductFilterRuleSets.Keys.Contains(oCentralizedProductFilterRuleSet.BrandId))
                                {
                                    oCentralizedProductFilterRuleSets.Add(oCentralizedProductFilterRuleSet.BrandId, oCentralizedProductFilterRuleSet);
                                }
                            }
                        }
                    }
                }
            }

            return oCentralizedProductFilterRuleSets;
        }

        /// <summary>
        /// Returns the invoice's ClientID from the sDataBaseLocation database under m_oLockObject,
        /// or Guid.Empty when no invoice matches or the value is NULL.
        /// </summary>
        public override Guid GetClientIDForInvoice(Guid InvoiceID)
        {
            lock (m_oLockObject)
            {
                Guid guidClientID = Guid.Empty;

                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = sDataBaseLocation;
                    conn.Open();

                    using (SqlCommand command = new SqlCommand(
                         "SELECT ClientID FROM Invoices WHERE InvoiceId = @InvoiceID",
                        conn))
                    {
                        command.CommandTimeout = CommandTimeOut;
                        command.CommandType = System.Data.CommandType.Text;
                        command.Parameters.AddWithValue("@InvoiceID", InvoiceID.ToString());

                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                if (reader["ClientID"] != DBNull.Value)
                                {
                                    // The unboxing cast expects a uniqueidentifier column; any
                                    // other type throws InvalidCastException.
                                    guidClientID = (Guid)reader["ClientID"];
                                }
                            }
                        }
                    }
                }

                return guidClientID;
            }
        }

        /// <summary>
        /// Returns the client's InvoiceMethod, or 0 when the client is missing or the value is
        /// NULL, so callers can't tell those cases from a stored 0.
        /// </summary>
        public override int GetInvoiceMethod(Guid ClientID)
        {
            lock (m_oLockObject)
            {
                int iInvoiceMethod = 0;

                using (SqlConnection conn = new SqlConnection())
                {
                    conn.ConnectionString = sDataBaseLocation;
                    conn.Open();

                    using (SqlCommand command = new SqlCommand(
                        "SELECT InvoiceMethod FROM clients WHERE clientid = @ClientID",
                        conn))
                    {
                        command.CommandTimeout = CommandTimeOut;
                        command.CommandType = System.Data.CommandType.Text;
                        command.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                        using (SqlDataReader reader = command.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                if (reader["InvoiceMethod"] != DBNull.Value)
                                {
                                    // Unboxing to int needs an int column; a smallint or bigint
                                    // value would throw InvalidCastException.
                                    iInvoiceMethod = (int)reader["InvoiceMethod"];
                                }
                            }
                        }
                    }
                }

                return iInvoiceMethod;
            }
        }

        /// <summary>
        /// Returns the PayTermsID of the first ClientsToPayTerms row for the client, or Guid.Empty;
        /// unlike the lookups above, it takes no lock.
        /// </summary>
        public override Guid GetDefaultPayTerms(Guid ClientID)
        {
            Guid guidPayTermsID = Guid.Empty;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand command = new SqlCommand(
                    "SELECT PayTermsID FROM ClientsToPayTerms WHERE ClientID = @ClientID",
                    conn))
                {
                    command.CommandTimeout = CommandTimeOut;
                    command.CommandType = System.Data.CommandType.Text;
                    command.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // A client with several pay-terms rows gets whichever row the server
                        // returns first, as the query has no ORDER BY.
                        if (reader.Read())
                        {
                            if (reader["PayTermsID"] != DBNull.Value)
                            {
                                guidPayTermsID = (Guid)reader["PayTermsID"];
                            }
                        }
                    }
                }
            }

            return guidPayTermsID;
        }

        /// <summary>
        /// Uses the FENMERO connection rather than sDataBaseLocation. Returns an empty string when the
        /// procedure returns no row.
        /// </summary>
        public override String GetShippingMethodName(Guid shippingMethodID)
        {
            var shippingMethodName = string.Empty;

            using (var sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = m_sFENMEROConnectionNoEnlist;
                sqlConnection.Open();

                using (var sqlCommand = new SqlCommand("GetShippingMethodName", sqlConnection))
                {
                    sqlCommand.CommandTimeout = CommandTimeOut;
                    sqlCommand.CommandType = System.Data.CommandType.StoredProcedure;

                    // Here the Guid is passed as a Guid, so AddWithValue infers a uniqueidentifier
                    // parameter.
                    sqlCommand.Parameters.AddWithValue("@ID", shippingMethodID);

                    using (SqlDataReader reader = sqlCommand.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // GetString throws if the first column is NULL, and it needs that
                            // column to be a string type.
                            shippingMethodName = reader.GetString(0);
                        }
                    }
                }
            }

            return shippingMethodName;
        }

        /// <summary>
        /// Follows the client's ship addresses through their linked shipping methods and returns
        /// the first ShippingMethodID found, or Guid.Empty when the client has none.
        /// </summary>
        public override Guid GetDefaultShippingMethods(Guid ClientID)
        {
            Guid guidShippingMethodID = Guid.Empty;

            using (SqlConnection conn = new SqlConnection())
            {
                conn.ConnectionString = sDataBaseLocation;
                conn.Open();

                using (SqlCommand command = new SqlCommand(
                     "SELECT SM.ShippingMethodID, Clients.ClientID FROM Clients INNER JOIN ClientsShipAddresses CSA ON Clients.ClientID = CSA.ClientID INNER JOIN ClientShippingAddrToShipMethod CSM ON CSA.ID = CSM.ClientShipAddrID INNER JOIN ShippingMethods SM ON CSM.ShippingMethodID = SM.ShippingMethodID WHERE Clients.ClientID = @ClientID",
                    conn))
                {
                    // No CommandTimeout is set here, so the SqlCommand default applies instead of
                    // CommandTimeOut.
                    command.CommandType = System.Data.CommandType.Text;
                    command.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // The joins can yield one row per address and method pair; only the first
                        // row the server returns is used, since there is no ORDER BY.
                        if (reader.Read())
                        {
                            // IsDBNull guards GetGuid, which would throw on a NULL value.
                            if (!reader.IsDBNull(0))
                            {
                                guidShippingMethodID = reader.GetGuid(0);
                            }
                        }
                    }
                }
            }

            return guidShippingMethodID;
        }
    }
}
