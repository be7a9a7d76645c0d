/*
 * Reads discount, bucket, shipping-branch and shipping-zone data from SQL Server through ADO.NET,
 * and writes some line-item, quote and shipping-branch changes back. Public entry points either
 * take a connection from GetSqlConnection or open one from a connection string. They then pass
 * that connection to private overloads, so several queries share it, and the overloads that take a
 * SqlConnection expect it already open. Each reader is disposed before the next command runs on
 * the same connection, because by default a connection allows only one open reader.
 * GetDiscountsForClient and the public GetBucketsForDiscount hold m_oLockObject for all their
 * database work, so those calls run one at a time for callers that share that lock object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Transactions;
using System.Text;
using System.Linq;
using TormeVex;
using System.Data.SqlTypes;
using System.Globalization;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        //------------------------------ PrstDiscountEffectiveDate -----------------------//
        public override PresetDiscountEffectiveDateList GetPresetDiscountEffectiveDates(Guid presetDiscountID)
        {
            // Returns every effective-date row for the given preset, or every row in the table
            // when presetDiscountID is Guid.Empty; the list is empty when nothing matches.
            PresetDiscountEffectiveDateList presetDiscountEffectiveDateList = new PresetDiscountEffectiveDateList();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                StringBuilder sb = new StringBuilder();
                sb.Append("SELECT PresetDiscountEffectiveDates.* FROM PresetDiscountEffectiveDates WITH(NOLOCK) ");
                if (presetDiscountID != Guid.Empty)
                {
                    sb.Append("WHERE PresetDiscountID = @PresetDiscountID");
                }

                using (SqlCommand cmd = new SqlCommand(sb.ToString(), pplusConn))
                {
                    if (presetDiscountID != Guid.Empty)
                    {
                        SqlParameter param0 = new SqlParameter("@PresetDiscountID", SqlDbType.UniqueIdentifier);
                        param0.Value = presetDiscountID;
                        cmd.Parameters.Add(param0);
                    }

                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.Text;

                    presetDiscountEffectiveDateList = new PresetDiscountEffectiveDateList();

                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            PresetDiscountEffectiveDate presetDiscountEffectiveDate = new PresetDiscountEffectiveDate();
                            // Every row gets its stored ID; when the ID is Guid.Empty the query
                            // is unfiltered and all rows come back, each with its own ID.
                            presetDiscountEffectiveDate.PresetDiscountID = (Guid)dataReader["PresetDiscountID"];
                            // Value is read without a null check, and Convert.ToSingle on DBNull
                            // throws InvalidCastException, so a row with no Value ends the read
                            // with an exception.
                            presetDiscountEffectiveDate.Percent = Convert.ToSingle(dataReader["Value"]);

                            object value = dataReader["StartDate"];
                            // A missing StartDate becomes DateTime.MaxValue here, and a missing
                            // EndDate below does the same, while a missing LastUpdated becomes
                            // DateTime.MinValue; the caller sees these values in place of null.
                            DateTime startDate = (value == DBNull.Value) ? DateTime.MaxValue : Convert.ToDateTime(value);
                            presetDiscountEffectiveDate.StartDate = startDate;

                            value = dataReader["EndDate"];
                            DateTime endDate = (value == DBNull.Value) ? DateTime.MaxValue : Convert.ToDateTime(value);
                            presetDiscountEffectiveDate.EndDate = endDate;

                            value = dataReader["LastUpdated"];
                            presetDiscountEffectiveDate.LastUpdated = (value == DBNull.Value) ? DateTime.MinValue : Convert.ToDateTime(value);

                            presetDiscountEffectiveDateList.Add(presetDiscountEffectiveDate);
                        }
                    }
                    return presetDiscountEffectiveDateList;
                }
            }
        }

        //---------------------------------- ClientDiscountEffectiveDate ------------------//
        //TFS4544 10/2/18 - Get the base effective date data (ie what's not impacted by calendar modifiers) for the client's discounts, if any
        private Dictionary<Guid, ClientDiscountEffectiveDate> GetEffectiveDatesForClientDiscountIds(DateTime effectiveDate, Guid clientId, List<Guid> discountIds, SqlConnection conn)
        {
            // Returns the rows for one client that cover effectiveDate, limited to the ids in
            // discountIds and keyed by DiscountID.
            Dictionary<Guid, ClientDiscountEffectiveDate> clientDiscountEffectiveDates = new Dictionary<Guid, ClientDiscountEffectiveDate>();
            //TFS5704 10/18/18 - if there are no discounts, the query below will build a bad SQL select statement and throw an exception.  So we just return with the empty dictionary
            if(discountIds.Count <= 0)
            {
                return clientDiscountEffectiveDates;
            }
            // NOT StartDate > @EffectiveDate keeps rows that start on or before the date, and NOT
            // EndDate < @EffectiveDate keeps rows that end on or after it, so both bounds are
            // inclusive. A null StartDate makes the comparison unknown in SQL, so those rows are
            // dropped, while a null EndDate passes as open-ended. The ids are written into the
            // text in Guid's default dashed form, so two ids give IN ('id1','id2').
            string sql = @"SELECT DiscountID, Value, PresetDiscountID, StartDate, EndDate, LastUpdated 
                                FROM ClientDiscountEffectiveDates
                                WHERE ClientID = @ClientId 
                                AND NOT StartDate > @EffectiveDate 
                                AND (EndDate IS NULL OR NOT EndDate < @EffectiveDate)
                                AND DiscountID IN ('" + String.Join<Guid>("','", discountIds.ToArray()) + "')";
            using (var command = new SqlCommand(sql, conn))
            {
                // The parameter names lack the @ prefix; SqlClient still binds them to @ClientId
                // and @EffectiveDate in the command text.
                command.Parameters.Add(new SqlParameter("ClientId", clientId));
                command.Parameters.Add(new SqlParameter("EffectiveDate", effectiveDate));
                using (var read = command.ExecuteReader())
                {
                    while (read.Read())
                    {
                        ClientDiscountEffectiveDate discount = new ClientDiscountEffectiveDate();
                        // Columns are read by position, so this order must match the SELECT list:
                        // 0 DiscountID, 1 Value, 2 PresetDiscountID, 3 StartDate, 4 EndDate, 5
                        // LastUpdated.
                        discount.DiscountID = (Guid)read[0];
                        discount.ClientID = clientId;
                        // When Value, PresetDiscountID, EndDate or LastUpdated is null, that
                        // property keeps whatever the new object holds by default.
                        if (read[1] != DBNull.Value)
                        {
                            discount.Percent = Convert.ToSingle(read[1]);
                        }
                        if (read[2] != DBNull.Value)
                        {
                            discount.PresetDiscountID = (Guid)read[2];
                        }
                        // StartDate needs no null check because the WHERE clause already excludes
                        // rows whose StartDate is null.
                        discount.StartDate = Convert.ToDateTime(read[3]);
                        if (read[4] != DBNull.Value)
                        {
                            discount.EndDate = Convert.ToDateTime(read[4]);
                        }
                        if (read[5] != DBNull.Value)
                        {
                            discount.LastUpdated = Convert.ToDateTime(read[5]);
                        }
                        // Dictionary.Add throws ArgumentException if two matching rows share a
                        // DiscountID, so the data is expected to hold at most one covering row per
                        // client and discount for a given date.
                        clientDiscountEffectiveDates.Add(discount.DiscountID, discount);
                    }
                }
            }
            return clientDiscountEffectiveDates;
        }

        //---------------------------------- PresetDiscountEffectiveDate ------------------//
        //TFS4544 10/2/18 - Get the base effective date data (ie what's not impacted by calendar modifiers) for the client's discounts, if any
        private Dictionary<Guid, PresetDiscountEffectiveDate> GetEffectiveDatesForPresetDiscountIds(DateTime effectiveDate, List<Guid> presetIds, SqlConnection conn)
        {
            // Follows the same pattern as the client version above but without the client filter:
            // it returns preset rows that cover effectiveDate, keyed by PresetDiscountID.
            Dictionary<Guid, PresetDiscountEffectiveDate> presetDiscountEffectiveDates = new Dictionary<Guid, PresetDiscountEffectiveDate>();
            //TFS5704 10/18/18 - if there are no discounts, the query below will build a bad SQL select statement and throw an exception.  So we just return with the empty dictionary
            if (presetIds.Count <= 0)
            {
                return presetDiscountEffectiveDates;
            }
            // Both bounds are inclusive, as in the client query, but this WHERE clause has no
            // EndDate IS NULL branch.
            string sql = @"SELECT PresetDiscountID, Value, StartDate, EndDate, LastUpdated 
                                FROM PresetDiscountEffectiveDates
                                WHERE NOT StartDate > @EffectiveDate 
                                AND NOT EndDate < @EffectiveDate
                                AND PresetDiscountID IN ('" + String.Join<Guid>("','", presetIds.ToArray()) + "')";
            using (var command = new SqlCommand(sql, conn))
            {
                command.Parameters.Add(new SqlParameter("EffectiveDate", effectiveDate));
                using (var read = command.ExecuteReader())
                {
                    while (read.Read())
                    {
                        PresetDiscountEffectiveDate discount = new PresetDiscountEffectiveDate();
                        // Columns are read by position in SELECT order: 0 PresetDiscountID, 1
                        // Value, 2 StartDate, 3 EndDate, 4 LastUpdated. Value and LastUpdated have
                        // no null checks, so a null in either throws InvalidCastException.
                        discount.PresetDiscountID = (Guid)read[0];
                        discount.Percent = Convert.ToSingle(read[1]);
                        discount.StartDate = Convert.ToDateTime(read[2]);
                        if (read[3] != DBNull.Value)
                        {
                            discount.EndDate = Convert.ToDateTime(read[3]);
                        }
                        discount.LastUpdated = Convert.ToDateTime(read[4]);
                        // As above, Add throws ArgumentException when two covering rows share a
                        // PresetDiscountID.
                        presetDiscountEffectiveDates.Add(discount.PresetDiscountID, discount);
                    }
                }
            }
            return presetDiscountEffectiveDates;
        }

        //---------------------------------- DiscountBuckets ------------------//
        private Dictionary<Guid, DiscountBucketList> GetDiscountBucketsForClient(Guid ClientID, SqlConnection pplusConn, DateTime EffectiveDate)
        {
            // Collects the buckets whose date range covers EffectiveDate for every discount linked
            // to the client, grouped into one list per DiscountID.
            Dictionary<Guid, DiscountBucketList> discountBuckets = new Dictionary<Guid, DiscountBucketList>();

            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT Discounts2Clients.DiscountID, DiscountBuckets.* ");
            sb.Append("FROM Clients WITH (NOLOCK) ");
            sb.Append("INNER JOIN Discounts2Clients WITH (NOLOCK) ON Clients.ClientID = Discounts2Clients.ClientID ");
            sb.Append("LEFT OUTER JOIN DiscountBuckets WITH (NOLOCK) ON Discounts2Clients.DiscountID = DiscountBuckets.DiscountID ");
            sb.Append("WHERE (((Clients.ClientID)=@ClientID))");

            using (SqlCommand cmd = new SqlCommand(sb.ToString(), pplusConn))
            {
                SqlParameter param0 = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                param0.Value = ClientID;
                cmd.Parameters.Add(param0);

                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.Text;

                using (SqlDataReader dataReader = cmd.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                        object value = dataReader["StartDate"];
                        // A missing bound becomes DateTime.MinValue and then counts as open on
                        // that side. For example, a bucket with a null start and an end on some
                        // day is kept for every EffectiveDate up to and including that end moment.
                        DateTime bucketStartDate = (value == DBNull.Value) ? DateTime.MinValue : Convert.ToDateTime(value);

                        value = dataReader["EndDate"];
                        DateTime bucketEndDate = (value == DBNull.Value) ? DateTime.MinValue : Convert.ToDateTime(value);

                        if (dataReader["DiscountBucketID"] != DBNull.Value)
                        {
                            // Both bounds are inclusive and are compared with their time of day
                            // intact, unlike the single-discount overload, which cuts them to
                            // midnight first.
                            if ((bucketStartDate == DateTime.MinValue) || (EffectiveDate >= bucketStartDate))
                            {
                                if ((bucketEndDate == DateTime.MinValue) || (EffectiveDate <= bucketEndDate))
                                {
                                    DiscountBucket bucket = new DiscountBucket();
                                    bucket.DiscountBucketID = Convert.ToInt32(dataReader["DiscountBucketID"]);

                                    if (dataReader["Name"] != DBNull.Value)
                                        bucket.Name = dataReader["Name"].ToString();

                                    bucket.DiscountID = (Guid)dataReader["DiscountID"];

                                    if (dataReader["TreeID"] != DBNull.Value)
                                        bucket.TreeID = Convert.ToInt32(dataReader["TreeID"]);

                                    if (dataReader["DiscountPercent"] != DBNull.Value)
                                        bucket.DiscountPercent = (float)Convert.ToDouble(dataReader["DiscountPercent"]);

                                    if (dataReader["LowThreshold"] != DBNull.Value)
                                        bucket.LowThreshold = (float)Convert.ToDouble(dataReader["LowThreshold"]);

                                    if (dataReader["HighThreshold"] != DBNull.Value)
                                        bucket.HighThreshold = (float)Convert.ToDouble(dataReader["HighThreshold"]);

                                    if (dataReader["Priority"] != DBNull.Value)
                                        bucket.Priority = Convert.ToByte(dataReader["Priority"]);

                                    bucket.StartDate = bucketStartDate;
                                    bucket.EndDate = bucketEndDate;

                                    // The first bucket seen for a DiscountID creates its list and
                                    // later ones are appended, so buckets keep the order the
                                    // reader returns them in, which the query does not sort.
                                    if (!discountBuckets.ContainsKey(bucket.DiscountID))
                                    {
                                        discountBuckets.Add(bucket.DiscountID, new DiscountBucketList());
                                    }
                                    discountBuckets[bucket.DiscountID].Add(bucket);
                                }
                            }
                        }
                    }
                }
            }
            return discountBuckets;
        }

        //////Gets the discounts from client
        public override DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate)
        {
            // Guid.Empty returns an empty list without touching the database. Otherwise the whole
            // read runs under m_oLockObject on a new connection, which is disposed when the
            // overload returns.
            if (ClientID != Guid.Empty)
            {
                lock (m_oLockObject)
                {
                    using (SqlConnection pplusConn = GetSqlConnection())
                    {
                        return GetDiscountsForClient(ClientID, EffectiveDate, pplusConn);
                    }
                }
            }
            else
                return new DiscountInfoList();
        }

        /// <summary>
        /// Returns a list of discounts related to client ships address
        /// </summary>
        /// <param name="ShipID">The ships client ID to get appropriate from</param>
        /// <returns>All discount information related to the client</returns>
        private DiscountInfoList GetDiscountsForClientShipAddr(Guid ShipID, DateTime EffectiveDate, SqlConnection pplusConn)
        {
            // Builds the discount list for one ship-to address. It reads the address's discounts,
            // fetches their effective-date rows, passes both to
            // ModifyDiscountValuesOnEffectiveDate, and then attaches buckets to each entry.
            DiscountInfoList retList = new DiscountInfoList();
            //TFS4544 10/2/18 - For getting ClientDiscountEffectiveDate list keyed by client & discount ids
            List<Guid> discountIDs = new List<Guid>();
            //TFS4544 24/2/18 - For getting preset information on ClientDiscountEffectiveDates for calendar modifiers
            Dictionary<Guid, Guid> discountToPresetIdMap = new Dictionary<Guid, Guid>();
            using (SqlCommand cmd = new SqlCommand(@"SELECT Discounts.DiscountID, Discounts.DiscountName, Discounts2ClientsShipAddresses.DiscountPercent, Discounts2ClientsShipAddresses.Token, Discounts2ClientsShipAddresses.PresetDiscountID FROM ClientsShipAddresses INNER JOIN (Discounts INNER JOIN Discounts2ClientsShipAddresses ON Discounts.DiscountID = Discounts2ClientsShipAddresses.DiscountID) ON ClientsShipAddresses.ID = Discounts2ClientsShipAddresses.ClientShipAddressID WHERE ClientsShipAddresses.ID = @ClientsShipAddressesID", pplusConn))
            {
                SqlParameter param0 = new SqlParameter("@ClientsShipAddressesID", SqlDbType.UniqueIdentifier);
                param0.Value = ShipID;
                cmd.Parameters.Add(param0);

                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.Text;

                using (SqlDataReader datareader = cmd.ExecuteReader())
                {
                    while (datareader.Read())
                    {
                        DiscountInfo i = new DiscountInfo();
                        i.ID = (System.Guid)datareader["DiscountID"];
                        // DiscountName and DiscountPercent are read without null checks, so a null
                        // in either throws on the cast or the conversion.
                        i.Name = (String)datareader["DiscountName"];
                        i.Value = Convert.ToSingle(datareader["DiscountPercent"]);
                        i.Source = DiscountInfo.DiscountSourceEnum.ShippingAddress;
                        if (datareader["Token"] != DBNull.Value) //TFS 4544
                        {
                            i.Token = (String)datareader["Token"];
                        }
                        if (datareader["PresetDiscountID"] != DBNull.Value) //TFS 4544
                        {
                            // Only discounts with a preset get a map entry; Add throws
                            // ArgumentException if the same DiscountID appears twice with a
                            // preset.
                            discountToPresetIdMap.Add(i.ID, (System.Guid)datareader["PresetDiscountID"]);
                        }
                        retList.Add(i);
                        // discountIDs receives every discount id, with or without a preset, and
                        // supplies the IN list for the effective-date lookup.
                        discountIDs.Add(i.ID);
                    }
                }
            }
            //TFS4544 10/2/18 - Get the non-modified effective dates for this client's discounts, if any
            Dictionary<Guid, ClientDiscountEffectiveDate> effectiveDates = GetEffectiveDatesForShippingDiscountIds(EffectiveDate, ShipID, discountIDs, pplusConn);
            //TFS4544 10/2/18 - Adjust the percent and start/end dates on the discounts in the List, and then add any calendar discount entries
            ModifyDiscountValuesOnEffectiveDate(retList, effectiveDates, discountToPresetIdMap, EffectiveDate, pplusConn);
            // This loop runs after the adjustment call, so buckets are fetched for whatever
            // retList holds at that point. It makes one query per entry, filtered by the same
            // EffectiveDate.
            foreach (DiscountInfo di in retList)
            {
                di.Buckets = this.GetBucketsForDiscount(di.ID, pplusConn, EffectiveDate);
            }
            return retList;
        }

        //---------------------------------- DiscountBuckets ------------------//
        public DiscountBucketList GetBucketsForDiscount(Guid DiscountID, DateTime EffectiveDate)
        {
            // Public wrapper that opens its own connection from sDataBaseLocation under
            // m_oLockObject and delegates to the private overload; the connection is disposed
            // before the lock is released.
            DiscountBucketList retList = null;
            lock (m_oLockObject)
            {
                //'Connect to the pricing database
                using (SqlConnection pplusConn = new SqlConnection())
                {
                    pplusConn.ConnectionString = sDataBaseLocation;
                    pplusConn.Open();

                    retList = GetBucketsForDiscount(DiscountID, pplusConn, EffectiveDate);
                }
            }
            return retList;
        }

        //---------------------------------- DiscountBuckets ------------------//
        private DiscountBucketList GetBucketsForDiscount(Guid DiscountID, SqlConnection pplusConn, DateTime EffectiveDate)
        {
            // Returns the buckets of one discount whose date range covers EffectiveDate, in reader
            // order, or an empty list if none do.
            DiscountBucketList discountBuckets = new DiscountBucketList();

            Guid myDiscountID = DiscountID;

            StringBuilder sb = new StringBuilder();
            sb.Append("SELECT DiscountBuckets.* FROM DiscountBuckets ");
            sb.Append("WHERE DiscountID = @DiscountID"); 

            using (SqlCommand cmd = new SqlCommand(sb.ToString(), pplusConn))
            {
                SqlParameter param0 = new SqlParameter("@DiscountID", SqlDbType.UniqueIdentifier);
                param0.Value = myDiscountID;
                cmd.Parameters.Add(param0);
                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.Text;

                using (SqlDataReader dataReader = cmd.ExecuteReader())
                {
                    while (dataReader.Read())
                    {
                    object value = dataReader["StartDate"];
                    // The stored StartDate and EndDate are cut to midnight with .Date before
                    // comparing, while EffectiveDate keeps its time. A StartDate of 09:30 on some
                    // day becomes midnight, so an EffectiveDate of 08:00 that day already passes
                    // the start test. DateTime.MinValue.Date is still MinValue, so the open-bound
                    // marker survives the cut.
                    DateTime bucketStartDate = ((value == DBNull.Value) ? DateTime.MinValue : Convert.ToDateTime(value)).Date;

                    value = dataReader["EndDate"];
                    DateTime bucketEndDate = ((value == DBNull.Value) ? DateTime.MinValue : Convert.ToDateTime(value)).Date;

                    // Uses the same inclusive test, with MinValue meaning open, as
                    // GetDiscountBucketsForClient; the truncated dates are the ones stored on the
                    // bucket.
                    if ((bucketStartDate == DateTime.MinValue) || (EffectiveDate >= bucketStartDate))
                    {
                        if ((bucketEndDate == DateTime.MinValue) || (EffectiveDate <= bucketEndDate))
                        {
                            DiscountBucket bucket = new DiscountBucket();
                            // Unlike the outer-join query above, rows here come straight from
                            // DiscountBuckets, and DiscountBucketID is read without a null check.
                            bucket.DiscountBucketID = Convert.ToInt32(dataReader["DiscountBucketID"]);

                            if (dataReader["Name"] != DBNull.Value)
                                bucket.Name = dataReader["Name"].ToString();

                            bucket.DiscountID = (Guid)dataReader["DiscountID"];

                            if (dataReader["TreeID"] != DBNull.Value)
                                bucket.TreeID = Convert.ToInt32(dataReader["TreeID"]);

                            if (dataReader["DiscountPercent"] != DBNull.Value)
                                bucket.DiscountPercent = (float)Convert.ToDouble(dataReader["DiscountPercent"]);

                            if (dataReader["LowThreshold"] != DBNull.Value)
                                bucket.LowThreshold = (float)Convert.ToDouble(dataReader["LowThreshold"]);

                            if (dataReader["HighThreshold"] != DBNull.Value)
                                bucket.HighThreshold = (float)Convert.ToDouble(dataReader["HighThreshold"]);

                            if (dataReader["Priority"] != DBNull.Value)
                                bucket.Priority = Convert.ToByte(dataReader["Priority"]);

                            bucket.StartDate = bucketStartDate;
                            bucket.EndDate = bucketEndDate;

                            discountBuckets.Add(bucket);
                        }
                    }
                }
                }
            }

            return discountBuckets;
        }

        /// <summary>
        /// Stamps SpecialOrderEmailSent for one line item. SwitchToLatestDBSchemaVersion picks
        /// whether the column is in LineItemsSpecialOrderUnit or in lineitems; the rest of the
        /// statement is the same.
        /// </summary>
        public override void UpdateSpecialOrderEmail(System.Guid LineItemID, System.DateTime timestamp)
        {
            //'Connect to the pricing database
            SqlConnection pplusConn = new SqlConnection();
            try
            {
                // The connection is built by hand from sDataBaseLocation. The finally block
                // disposes it even when Open or ExecuteNonQuery throws, and the exception then
                // reaches the caller.
                pplusConn.ConnectionString = this.sDataBaseLocation;
                pplusConn.Open();
                string sql;
                if (SwitchToLatestDBSchemaVersion)
                {
                    // The timestamp is written as an ISO 8601 text literal, which SQL Server
                    // reads the same under any session language and date format settings.
                    sql = "update LineItemsSpecialOrderUnit set SpecialOrderEmailSent = '" + timestamp.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) + "' where lineitemid = '" + LineItemID.ToString() + "'";
                }
                else
                {
                    sql = "update lineitems set SpecialOrderEmailSent = '" + timestamp.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) + "' where lineitemid = '" + LineItemID.ToString() + "'";
                }
                using (SqlCommand comm = new SqlCommand(sql, pplusConn))
                {
                    comm.CommandTimeout = CommandTimeOut;
                    // The affected-row count from ExecuteNonQuery is ignored, so an unknown
                    // LineItemID changes nothing and raises no error.
                    comm.ExecuteNonQuery();
                    pplusConn.Close();
                }
            }
            finally
            {
                if (pplusConn != null)
                    ((IDisposable)pplusConn).Dispose();
            }
        }

        /// <summary>
        /// Has the same shape as UpdateSpecialOrderEmail; Convert.ToInt32 turns the bool into 1 or
        /// 0, which is written as a bare number into SpecialOrderOpened.
        /// </summary>
        public override void UpdateSpecialOrderOpened(System.Guid LineItemID, bool status)
        {
            //'Connect to the pricing database
            SqlConnection pplusConn = new SqlConnection();
            try
            {
                pplusConn.ConnectionString = this.sDataBaseLocation;
                pplusConn.Open();
                string sql;
                if (SwitchToLatestDBSchemaVersion)
                {
                    sql = "update LineItemsSpecialOrderUnit set SpecialOrderOpened = " + Convert.ToInt32(status).ToString() + " where lineitemid = '" + LineItemID.ToString() + "'";
                }
                else
                {
                    sql = "update lineitems set SpecialOrderOpened = " + Convert.ToInt32(status).ToString() + " where lineitemid = '" + LineItemID.ToString() + "'";
                }
                using (SqlCommand comm = new SqlCommand(sql, pplusConn))
                {
                    comm.CommandTimeout = CommandTimeOut;
                    comm.ExecuteNonQuery();
                    pplusConn.Close();
                }
            }
            finally
            {
                if (pplusConn != null)
                    ((IDisposable)pplusConn).Dispose();
            }
        }

        /// <summary>
        /// Sets a quote's Status to the enum's integer value. For any status other than
        /// Opportunity, it may also add a history row in the same batch.
        /// </summary>
        public override void UpdateQuoteStatus(Guid QuoteID, Quotation.QuoteStatus qs)
        {
            //'Connect to the pricing database
            SqlConnection pplusConn = new SqlConnection();
            try
            {
                pplusConn.ConnectionString = this.sDataBaseLocation;
                pplusConn.Open();

                string sql;
                if (qs == Quotation.QuoteStatus.Opportunity)
                {
                    // Moving a quote back to Opportunity also clears ContractDate and BookDate and
                    // skips the history insert below.
                    sql = "UPDATE Quotes SET Status = " + Convert.ToInt32(qs).ToString() + ", ContractDate = NULL, BookDate = NULL WHERE QuoteID = '" + QuoteID.ToString() + "'";
                }
                else
                {
                    sql = "UPDATE Quotes SET Status = " + Convert.ToInt32(qs).ToString() + " WHERE QuoteID = '" + QuoteID.ToString() + "'";
                }

                if (qs != Quotation.QuoteStatus.Opportunity)
                {
                    // History is written only when both gUserID and QuoteID are set. The batch
                    // then looks up the user's name and inserts only if the lookup finds one, so
                    // an unknown gUserID still updates Status but leaves no history row.
                    if ((gUserID != Guid.Empty) && (QuoteID != Guid.Empty))
                    {
                        sql += " declare @uname varchar(50)";
                        sql = sql + " set @uname = (select username from users where userid = '" + gUserID.ToString() + "')";
                        sql += " if @uname is not null";
                        sql += " begin";
                        sql += " INSERT INTO QuoteHistory (ID, QuoteID, MachineID, EntryDate, HistoryAction, UserName, Sequence, QuoteStatus)";
                        sql = sql + " Values ('" + System.Guid.NewGuid().ToString() + "', '" + QuoteID.ToString() + "', '" + gMachineID.ToString() + "', ";
                        // HistoryAction is the status number plus 6, and QuoteStatus is the status
                        // number itself, so a status whose integer value is 3 is logged with
                        // HistoryAction 9. Sequence is always 1, and EntryDate is the server clock
                        // via getdate().
                        sql = sql + "getdate(), " + (Convert.ToInt32(qs) + 6).ToString() + ", @uname, 1, " + Convert.ToInt32(qs).ToString() + ")";
                        sql += " end";
                    }
                }
                // The UPDATE and the optional history block share one command text and run with a
                // single ExecuteNonQuery.
                using (SqlCommand comm = new SqlCommand(sql, pplusConn))
                {
                    comm.CommandTimeout = CommandTimeOut;
                    comm.ExecuteNonQuery();
                    pplusConn.Close();
                }
            }
            finally
            {
                if (pplusConn != null)
                    ((IDisposable)pplusConn).Dispose();
            }
        }

        /// <summary>
        /// Save the shipping branch to the data cache
        /// </summary>
        /// <param name="sb">ShippingBranch object</param>
        public override void SaveShippingBranch(TormeVex.ShippingBranch sb)
        {
            // Inserts or updates one ShippingBranch row through a DataSet, then passes the branch
            // to SendShippingBranchUpdate when the sync setting is on.
            DataSet data;
            DataRow rowToAddOrModify;

            bool bModify = false;


            //'Connect to the pricing database
            var pplusConn = new SqlConnection();

            try
            {
                pplusConn.ConnectionString = this.sDataBaseLocation;
                pplusConn.Open();

                string sql = "SELECT ShippingBranch.* FROM ShippingBranch where ShippingBranchID = '" + sb.ShippingBranchID.ToString() + "'";
                using (SqlCommand cmd = new SqlCommand(sql, pplusConn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.CommandTimeout = CommandTimeOut;

                    SqlDataAdapter adapter = new SqlDataAdapter(cmd);

                    SqlCommandBuilder commBuilder = new SqlCommandBuilder(adapter);

                    // AddWithKey gives the filled table the primary key from the database schema;
                    // SqlCommandBuilder generates the INSERT and UPDATE commands that
                    // adapter.Update runs below.
                    adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                    data = new DataSet();

                    adapter.Fill(data, "ShippingBranch");


                    //'See if record exists
                    if (data.Tables[0].Rows.Count > 0)
                    {
                        //'Set up for an update
                        rowToAddOrModify = data.Tables[0].Rows[0];
                        bModify = true;
                    }
                    else
                    {
                        //'Add a new one
                        rowToAddOrModify = data.Tables[0].NewRow();
                        bModify = false;
                    }

                    rowToAddOrModify["ShippingBranchID"] = sb.ShippingBranchID;
                    rowToAddOrModify["Name"] = sb.Name;

                    if (sb.ParentBranchID != System.Guid.Empty)
                    {
                        rowToAddOrModify["ParentBranchID"] = sb.ParentBranchID;
                    }
                    else
                    {
                        rowToAddOrModify["ParentBranchID"] = DBNull.Value;
                    }

                    // Each text field is trimmed only to test for blanks: an empty or
                    // whitespace-only value is saved as NULL, and any other value is saved
                    // untrimmed. Trim is called on each field directly, so these fields must not
                    // be null.
                    if (sb.Address1.Trim().Length > 0)
                    {
                        rowToAddOrModify["Address1"] = sb.Address1;
                    }
                    else
                    {
                        rowToAddOrModify["Address1"] = DBNull.Value;
                    }

                    if (sb.Address2.Trim().Length > 0)
                    {
                        rowToAddOrModify["Address2"] = sb.Address2;
                    }
                    else
                    {
                        rowToAddOrModify["Address2"] = DBNull.Value;
                    }

                    if (sb.City.Trim().Length > 0)
                    {
                        rowToAddOrModify["City"] = sb.City;
                    }
                    else
                    {
                        rowToAddOrModify["City"] = DBNull.Value;
                    }

                    if (sb.State.Trim().Length > 0)
                    {
                        rowToAddOrModify["State"] = sb.State;
                    }
                    else
                    {
                        rowToAddOrModify["State"] = DBNull.Value;
                    }

                    if (sb.Zip.Trim().Length > 0)
                    {
                        rowToAddOrModify["Zip"] = sb.Zip;
                    }
                    else
                    {
                        rowToAddOrModify["Zip"] = DBNull.Value;
                    }

                    if (sb.Phone.Trim().Length > 0)
                    {
                        rowToAddOrModify["Phone"] = sb.Phone;
                    }
                    else
                    {
                        rowToAddOrModify["Phone"] = DBNull.Value;
                    }

                    if (sb.Fax.Trim().Length > 0)
                    {
                        rowToAddOrModify["Fax"] = sb.Fax;
                    }
                    else
                    {
                        rowToAddOrModify["Fax"] = DBNull.Value;
                    }

                    if (sb.Email.Trim().Length > 0)
                    {
                        rowToAddOrModify["Email"] = sb.Email;
                    }
                    else
                    {
                        rowToAddOrModify["Email"] = DBNull.Value;
                    }

                    // CountryID is written as given with no empty check, and IsActive is stored as
                    // 1 or 0.
                    rowToAddOrModify["CountryID"] = sb.CountryID;
                    rowToAddOrModify["IsActive"] = Convert.ToInt32(sb.IsActive);

                    //'See if we need to commit the record
                    if (!bModify)
                    {
                        data.Tables[0].Rows.Add(rowToAddOrModify);
                    }

                    //'save it
                    adapter.Update(data, "ShippingBranch");

                    // UpdateUsersLastServerUpdate runs on the same open connection, and only after
                    // the save succeeds, since any exception from Update skips it.
                    this.UpdateUsersLastServerUpdate(pplusConn);

                    pplusConn.Close();
                }
            }
            finally
            {
                if (pplusConn != null)
                    ((IDisposable)pplusConn).Dispose();
            }

            // The ERP sync runs after the connection is disposed, and only when the save did not
            // throw, because an exception leaves the method through the finally block.
            if (this.AppConfig.DataSyncConfiguration.SyncQuoteHeaderFieldDataToERP)
            {
                this.SendShippingBranchUpdate(sb);
            }
        }

        /// <summary>
        /// Return a ShippingBranch object for the given ID
        /// </summary>
        /// <param name="ID">ID of the ShippingBranch</param>
        /// <returns>A ShippingBranch record</returns>
        public override TormeVex.ShippingBranch GetShippingBranch(System.Guid ID)
        {
            // Returns the first branch matching ID, or null when none match.
            TormeVex.ShippingBranch branch = null;
            TormeVex.ShippingBranchList branches = this.GetShippingBranches(false, ID);

            if (branches.Count > 0)
            {
                branch = (TormeVex.ShippingBranch)branches[0];
            }

            return branch;
        }

        /// <summary>
        /// Return a List of ShippingBranchs
        /// </summary>
        /// <returns>ShippingBranchList</returns>
        public override ShippingBranchList GetShippingBranches()
        {
            // With All set to true the Guid argument is not used, and the result holds every
            // branch, sorted by Name.
            return GetShippingBranches(true, Guid.Empty);
        }

        private ShippingBranchList GetShippingBranches(bool All, System.Guid ShippingBranchID, SqlConnection pplusConn)
        {
            // With All false, the query filters on one ID and has no ORDER BY; with All true, it
            // returns every row sorted by Name.
            string sql = "SELECT ShippingBranch.* FROM ShippingBranch";

            if (!All)
            {
                sql = sql + " WHERE ShippingBranch.ShippingBranchID = '" + ShippingBranchID.ToString() + "'";
            }

            if (All)
            {
                sql += " ORDER BY Name";
            }

            var SQLCmd = new SqlCommand(sql, pplusConn);
            SQLCmd.CommandType = CommandType.Text;
            SQLCmd.CommandTimeout = CommandTimeOut;
            // SqlDataAdapter.Fill opens the connection itself if it is closed and otherwise leaves
            // it as it found it, so closing stays with the caller's using block.
            SqlDataAdapter data = new SqlDataAdapter(SQLCmd);

            DataSet dataset = new DataSet();
            data.Fill(dataset, "ShippingBranch");

            //'Fill the collection
            ShippingBranchList collection = new ShippingBranchList();
            // Each DataRow is passed to the ShippingBranch(DataRow) constructor, so the mapping
            // from columns to properties lives there.
            foreach (DataRow row in dataset.Tables[0].Rows)
                collection.Add(new ShippingBranch(row));

            return collection;
        }
        private ShippingBranchList GetShippingBranches(bool All, System.Guid ShippingBranchID)
        {
            // Opens a connection for one lookup and disposes it once the private overload has
            // filled the list.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                return GetShippingBranches(All, ShippingBranchID, pplusConn); 
            }
        }
        //runs the stored procedure that returns the list of shipping branches, if any, set to the product group
        public override List<Guid> GetShippingBranchIdsForProductGroup(string productGroupName)
        {
            // A null group name returns an empty list without calling the stored procedure; an
            // empty string still calls it.
            List<Guid> shippingBranchIds = new List<Guid>();
            if (productGroupName != null)
            {
                using (SqlConnection conn = GetSqlConnection())
                {

                    using (SqlCommand cmd = new SqlCommand("dbo.GetShippingBranchIdsForProductGroup", conn))
                    {
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@ProductGroupName", productGroupName);
                        using (SqlDataReader dataReader = cmd.ExecuteReader())
                        {
                            while (dataReader.Read())
                            {
                                // Each id goes through ToString and the Guid constructor, so the
                                // column can come back as a uniqueidentifier or as text. A null
                                // reads as an empty string, which the constructor rejects with
                                // FormatException.
                                shippingBranchIds.Add(new Guid(dataReader["ShippingBranchId"].ToString()));

                            }
                        }
                    }
                }
            }
            return shippingBranchIds;
        }

        /// <summary>
        /// Returns the product group names the stored procedure lists for one branch, in reader
        /// order, or an empty list when it returns no rows.
        /// </summary>
        public List<string> GetProductGroupsForShippingBranchId(Guid shippingBranchId)
        {
            List<string> productGroups = new List<string>();

            using (SqlConnection conn = GetSqlConnection())
            {

                using (SqlCommand cmd = new SqlCommand("dbo.GetProductGroupsForShippingBranchId", conn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ShippingBranchId", shippingBranchId);
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // DBNull.ToString returns an empty string, so a null name appears in
                            // the list as "" rather than being skipped.
                            productGroups.Add(dataReader["ProductGroupName"].ToString());
                        }
                    }
                }
            }

            return productGroups;
        }

        /// <summary>
        /// Uses its own connection string, m_sFENMEROConnectionNoEnlist, instead of
        /// sDataBaseLocation or GetSqlConnection.
        /// </summary>
        public override string GetShippingZoneName(Guid shippingZoneID)
        {
            string result = string.Empty;
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = m_sFENMEROConnectionNoEnlist;
                pplusConn.Open();

                using (SqlCommand cmd = new SqlCommand("GetShippingZoneName", pplusConn))
                {
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.CommandType = CommandType.StoredProcedure;

                    // Add parameters.
                    cmd.Parameters.AddWithValue("@ID", shippingZoneID);

                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        // Only the first column of the first row is read. With no rows the result
                        // stays string.Empty, and GetString throws if that column is null.
                        if (dataReader.Read())
                        {
                            result = dataReader.GetString(0);
                        }
                        dataReader.Close();
                        pplusConn.Close();
                    }
                }
            }
            return result;
        }
    }
}
