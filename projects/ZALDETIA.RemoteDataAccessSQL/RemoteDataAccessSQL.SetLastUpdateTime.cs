/*
 * Reads and writes a quote's last-server-update stamp, and the dated discount rows kept per
 * client, per client ship address and per discount, against SQL Server. Connections come either
 * from sDataBaseLocation or from GetSqlConnection. Read methods run a SELECT, map each row into
 * entity objects, and turn NULL dates into DateTime.MaxValue or DateTime.MinValue sentinels.
 * GetDiscountsForClient loads a client's discounts, attaches buckets, and passes the list to
 * ModifyDiscountValuesOnEffectiveDate, which overrides percentages first from client effective
 * dates and then from preset effective dates. The two Save methods replace one owner's rows for
 * one discount inside a single transaction: they delete the old rows, then insert the new ones
 * through a data adapter.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
using System.Web;
using System.Runtime.Caching;
using System.Collections.Concurrent;

using TormeVex;
using ZALDETIA.UpdatePKBusinessLogic;
using Microsoft.Win32;
using System.Linq;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region public virtual Methods
        /// <summary>
        /// Sets the last update time for a quote.  Needed to give client ability to update this date in some instances and not in others.
        /// Using the filter date allows the server to only add/return records that have changed since the time the client last downloaded the data
        /// </summary>
        /// <param name="QuoteID"></param>
        /// <param name="LastServerUpdate"></param>
        /// <returns></returns>
        public override bool SetLastUpdateTime(Guid QuoteID, DateTime LastServerUpdate, Boolean Log, string source = "Source not set")
        {
            // if we set to the min time, we want DB to null out the date
            // if we set to max time, we want DB to use the current time
            string sQuery;
            // Each call opens its own connection, and the using block disposes it after both the
            // update and the optional history write.
            using (var pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();
                // Three cases. DateTime.MinValue clears the column to NULL. DateTime.MaxValue
                // stamps the time from GetServerTime rather than the local clock. Any other value
                // is written as given. The "yyyy-MM-dd HH:mm:ss" format drops fractional seconds,
                // so a value carrying 250 ms is stored without them.
                if (LastServerUpdate == DateTime.MinValue)
                    sQuery = "update quotes set lastserverupdate = null where quoteid = '" + (QuoteID.ToString()) + "'";
                else if (LastServerUpdate == DateTime.MaxValue)
                    sQuery = "update quotes set lastserverupdate = '" + (GetServerTime().ToString("yyyy-MM-dd HH:mm:ss")) + "' where quoteid = '" + (QuoteID.ToString()) + "'";
                else
                    sQuery = "update quotes set lastserverupdate = '" + (LastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss")) + "' where quoteid = '" + (QuoteID.ToString()) + "'";

                // The affected-row count is not checked, so a QuoteID that matches no quote still
                // proceeds to logging and returns true.
                using (var cmd = new SqlCommand(sQuery, pplusConn))
                {
                    cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    cmd.ExecuteNonQuery();
                }
                // History is written on the same open connection after the update. It receives the
                // caller's LastServerUpdate, which may still be the MinValue or MaxValue sentinel
                // rather than the time actually stored.
                if (Log)
                {
                    CreateLockQuoteHistory(false, QuoteID, pplusConn, LastServerUpdate, source);
                }

            }
            // Reaching here means no exception was thrown; database failures surface as
            // exceptions, never as a false result.
            return true;
        }

        /// <summary>Gets the last update time.</summary>
        /// <param name="QuoteID">The quote ID.</param>
        /// <returns>System.DateTime.</returns>
        public override DateTime GetLastUpdateTime(Guid QuoteID)
        {
            // Stays DateTime.MinValue when no quote row matches or the column is NULL, which
            // matches how SetLastUpdateTime uses MinValue to mean a cleared date.
            DateTime oReturn = DateTime.MinValue;

            using (var pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                using (var pplusCmd = new SqlCommand("Select LastServerUpdate from Quotes where QuoteID = @QuoteID", pplusConn))
                {
                    SqlParameter param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    param.Value = QuoteID;

                    pplusCmd.Parameters.Add(param);

                    pplusCmd.CommandType = CommandType.Text;
                    pplusCmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                    using (var reader = pplusCmd.ExecuteReader())
                    {
                        // Every returned row is read, so if several rows came back, the last
                        // non-NULL value would be the one returned.
                        while (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                oReturn = reader.GetDateTime(0);
                            }
                        }
                        reader.Close();
                        pplusConn.Close();
                    }
                }
            }
            return oReturn;
        }

        /// <summary>
        /// Gets the discounts for client.
        /// </summary>
        /// <param name="ClientID">The client ID.</param>
        /// <param name="EffectiveDate">The effective date</param>
        /// <param name="pplusConn">The pplus connection.</param>
        /// <returns>DiscountInfoList.</returns>
        private DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate, SqlConnection pplusConn)
        {
            // Runs on the caller's connection, which must already be open. The connection is
            // neither opened nor closed here, so the caller owns its lifetime.
            DiscountInfoList oReturn = new DiscountInfoList();
            Dictionary<Guid, DiscountBucketList> buckets;
            DiscountInfo info;
            // Maps discount ID to preset ID, filled only for rows whose PresetDiscountID is not
            // NULL. ModifyDiscountValuesOnEffectiveDate later adds to, replaces and removes
            // entries in this dictionary.
            Dictionary<Guid, Guid> discountsIdWithPresetId = new Dictionary<Guid, Guid>();
            // Collects the discount IDs in reader order so the effective-date lookup can be
            // limited to this client's discounts.
            List<Guid> discountsIds = new List<Guid>();

            StringBuilder builder = new StringBuilder();
            // NOLOCK hints on all three tables let the read proceed without waiting on locks, at
            // the cost of possibly seeing uncommitted rows.
            builder.Append("SELECT Discounts.DiscountID, Discounts.DiscountName, Discounts2Clients.DiscountPercent, Discounts2Clients.Token, Discounts2Clients.PresetDiscountID ");
            builder.Append("FROM Clients WITH (NOLOCK) ");
            builder.Append("INNER JOIN Discounts2Clients WITH (NOLOCK) ON Clients.ClientID = Discounts2Clients.ClientID  ");
            builder.Append("INNER JOIN Discounts WITH (NOLOCK) ON Discounts.DiscountID = Discounts2Clients.DiscountID ");
            builder.Append("WHERE (((Clients.ClientID)=@ClientID))");

            SqlCommand comm = new SqlCommand(builder.ToString(), pplusConn);
            SqlParameter para = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            para.Value = ClientID;
            comm.Parameters.Add(para);
            comm.CommandTimeout = CommandTimeOut;
            comm.CommandType = CommandType.Text;

            // The reader must be disposed before the bucket and effective-date queries below run
            // on the same connection, because a connection serves one open reader at a time unless
            // multiple active result sets are enabled.
            using (SqlDataReader rdr = comm.ExecuteReader())
            {
                while (rdr.Read())
                {
                    // Fill the DiscountInfo object with values from the datareader.//                    
                    info = new DiscountInfo();
                    info.ID = (Guid)rdr["DiscountID"];
                    info.Name = (string)rdr["DiscountName"];

                    // Dictionary.Add throws ArgumentException if the same DiscountID comes back
                    // twice with a preset, so one Discounts2Clients row per discount is assumed.
                    if (rdr["PresetDiscountID"] != DBNull.Value) //Foreign key can have a null value
                        discountsIdWithPresetId.Add(info.ID, (Guid)rdr["PresetDiscountID"]);

                    // Convert.ToSingle turns the database number into a float. A NULL
                    // DiscountPercent would make the conversion throw InvalidCastException.
                    info.Value = Convert.ToSingle(rdr["DiscountPercent"]);
                    info.Source = DiscountInfo.DiscountSourceEnum.Client;
                    if (rdr["Token"] != System.DBNull.Value)
                        info.Token = (string)rdr["Token"];
                    oReturn.Add(info);
                    discountsIds.Add(info.ID);
                }
            }
            // Discounts with no entry in the bucket dictionary keep whatever Buckets value
            // DiscountInfo starts with.
            buckets = GetDiscountBucketsForClient(ClientID, pplusConn, EffectiveDate);
            foreach (DiscountInfo row in oReturn)
            {
                if (buckets.ContainsKey(row.ID))
                    row.Buckets = buckets[row.ID];
            }

            // Yields at most one effective-date record per discount ID for the given date.
            // Discounts without such a record keep the percentage from Discounts2Clients.
            Dictionary<Guid, ClientDiscountEffectiveDate> effectiveDatesForDiscountIds = GetEffectiveDatesForClientDiscountIds(EffectiveDate, ClientID, discountsIds, pplusConn);

            // Buckets are attached before this call, and percentages are overridden in place on
            // the same DiscountInfo objects, so the returned list reflects both.
            ModifyDiscountValuesOnEffectiveDate(oReturn, effectiveDatesForDiscountIds, discountsIdWithPresetId, EffectiveDate, pplusConn);

            return oReturn;
        }        

        /// <summary>
        /// Will modify the percentage values of the Discounts in the DiscountInfoList collection.
        /// In case that discount's id was found in discountsEffectiveDates, update the discounts percentage.
        /// In case that discount's id was found in discountsWithPresets, update the discounts percentage with percentages of it's preset if preset is found in effectiveDatesForPresetIds.
        /// </summary>
        /// <param name="discounts">List of discounts(or items that are assignable to DiscountInfo) whoose percentage value will be changed</param>
        /// <param name="discountsEffectiveDates">Dictionary<Guid,ClientDiscountEffectiveDate> that contains (Key = DiscountID / Value = ClientDiscountEffectiveDate) pairs to modify discounts</param>
        /// <param name="discountsWithPresets">Dictionary<Guid, Guid> that contains (Key = DiscountID / Value = PresetID) pairs to assign presets to discounts with same id and later use these presets to modify discounts</param>
        /// <param name="effectiveDate">Date at which discounts and it's presets were effective</param>
        /// <param name="pplusConn">Sql pplus connection for querieing presets percentages</param>
        private void ModifyDiscountValuesOnEffectiveDate(DiscountInfoList discounts, Dictionary<Guid, ClientDiscountEffectiveDate> discountsEffectiveDates, Dictionary<Guid, Guid> discountsWithPresets, DateTime effectiveDate, SqlConnection pplusConn)
        {
            // First pass: a client effective-date record replaces the discount's Value and
            // reconciles its preset link. A non-empty preset on the record replaces or adds the
            // map entry. An empty preset removes the entry, so a preset from Discounts2Clients
            // cannot override the dated percentage. Example: base 10% with preset P, and an
            // effective record of 12% with no preset, removes P and leaves 12%.
            foreach (DiscountInfo discount in discounts)
            {
                if (discountsEffectiveDates.TryGetValue(discount.ID, out ClientDiscountEffectiveDate effective))
                {
                    discount.Value = effective.Percent;
                    if (effective.PresetDiscountID != Guid.Empty)
                    {
                        if (discountsWithPresets.ContainsKey(discount.ID))
                            discountsWithPresets[discount.ID] = effective.PresetDiscountID;
                        else
                            discountsWithPresets.Add(discount.ID, effective.PresetDiscountID);
                    }
                    else
                    {
                        if (discountsWithPresets.ContainsKey(discount.ID))
                            discountsWithPresets.Remove(discount.ID);
                    }
                }
            }

            // Second pass, skipped when no discount has a preset left: a preset's effective
            // percentage overrides whatever the first pass set. Example: an effective record of
            // 12% with preset Q, where Q is 15% on the date, gives 15%. If Q has no record on that
            // date, the value stays 12%.
            if (discountsWithPresets.Count > 0)
            {
                // Values may contain the same preset more than once when several discounts share
                // it; the list is passed on as is.
                List<Guid> presetsIds = discountsWithPresets.Values.ToList<Guid>();
                Dictionary<Guid, PresetDiscountEffectiveDate> effectiveDatesForPresetIds = GetEffectiveDatesForPresetDiscountIds(effectiveDate, presetsIds, pplusConn);
                foreach (DiscountInfo discount in discounts)
                {
                    if (discountsWithPresets.ContainsKey(discount.ID))
                    {
                        Guid presetDiscountID = discountsWithPresets[discount.ID];
                        if (effectiveDatesForPresetIds.ContainsKey(presetDiscountID))
                            discount.Value = effectiveDatesForPresetIds[presetDiscountID].Percent;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the list of client discount effective dates.
        /// </summary>
        /// <param name="clientID">
        /// The client id.
        /// </param>
        /// <param name="discountID">
        /// The discount id.
        /// </param>
        /// <returns>
        /// The Client Discount Effective Date list.
        /// </returns>
        public override ClientDiscountEffectiveDateList GetClientDiscountEffectiveDates(Guid clientID, Guid discountID)
        {
            // Wraps the private overload with a connection obtained from GetSqlConnection, which
            // is disposed when the result is returned.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                return GetClientDiscountEffectiveDates(clientID, discountID, pplusConn);
            }
        }

        /// <summary>
        /// Returns the dictionary of list of client discount effective dates for given discount IDs.
        /// </summary>
        /// <returns>
        /// The Client Discount Effective Date dictionary.
        /// </returns>
        public override Dictionary<Guid, ClientDiscountEffectiveDateList> GetClientDiscountEffectiveDates(Guid clientID, List<Guid> discountIDs)
        {
            // Keyed by discount ID, each list holds all of that discount's dated rows for the
            // client. Discounts with no rows get no key at all.
            Dictionary<Guid, ClientDiscountEffectiveDateList> retValue = new Dictionary<Guid, ClientDiscountEffectiveDateList>();
            StringBuilder sbDiscountIDs = new StringBuilder();
            // When discountIDs is null or empty the builder stays empty and no IN filter is added,
            // so every discount of the client is returned.
            if (discountIDs != null && discountIDs.Count > 0)
            {
                bool isFirst = true;
                foreach (Guid discountID in discountIDs)
                {
                    if (!isFirst)
                    {
                        sbDiscountIDs.Append(",");
                    }
                    else
                    {
                        isFirst = false;
                    }
                    // Each GUID is quoted and separated by commas. For example, two IDs become
                    // 'id1','id2' inside the IN clause.
                    sbDiscountIDs.Append("'").Append(discountID.ToString()).Append("'");
                }
            }
            // Guid.Empty as the client returns the empty dictionary without querying the database.
            if (clientID != Guid.Empty)
            {
                string q = @"SELECT cld.*, pd.PresetName, pd.DiscountPercent 
                                FROM ClientDiscountEffectiveDates cld
                                LEFT JOIN PresetDiscounts pd ON cld.PresetDiscountID = pd.PresetDiscountID
                                WHERE cld.ClientID = @ClientID";

                if (sbDiscountIDs.Length > 0)
                {
                    q = q + " AND cld.DiscountID IN (" + sbDiscountIDs.ToString() + ") ";
                }

                using (SqlConnection pplusConn = GetSqlConnection())
                {
                    using (SqlCommand pplusCmd = new SqlCommand(q, pplusConn))
                    {

                        pplusCmd.Parameters.Add(new SqlParameter("@ClientID", clientID));

                        pplusCmd.CommandTimeout = CommandTimeOut;
                        pplusCmd.CommandType = CommandType.Text;

                        using (IDataReader reader = pplusCmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                ClientDiscountEffectiveDate oClientDiscountEffectiveDate = new ClientDiscountEffectiveDate();
                                oClientDiscountEffectiveDate.ClientID = clientID;
                                oClientDiscountEffectiveDate.DiscountID = (Guid)reader["DiscountID"];
                                // The Value column is converted with Convert.ToSingle, which
                                // throws on NULL, so every row is expected to carry a percentage.
                                oClientDiscountEffectiveDate.Percent = Convert.ToSingle(reader["Value"]);

                                // A preset object is built only when the row references one. If
                                // the LEFT JOIN finds no PresetDiscounts row, PresetName becomes
                                // an empty string and converting the NULL DiscountPercent throws.
                                if (reader["PresetDiscountID"] != DBNull.Value)
                                {
                                    PresetDiscount preset = new PresetDiscount((Guid)reader["PresetDiscountID"])
                                    {
                                        PresetDiscountName = reader["PresetName"].ToString(),
                                        DiscountPercent = Convert.ToSingle(reader["DiscountPercent"])
                                    };
                                    oClientDiscountEffectiveDate.PresetDiscount = preset;

                                }
                                var sDate = reader["StartDate"];
                                // NULL StartDate and EndDate both become DateTime.MaxValue, and
                                // .Date strips the time of day, so every stored date is midnight.
                                oClientDiscountEffectiveDate.StartDate = (sDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(sDate)).Date;

                                var eDate = reader["EndDate"];
                                oClientDiscountEffectiveDate.EndDate = (eDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(eDate)).Date;


                                var lastUpdate = reader["LastUpdated"];
                                // LastUpdated is also cut to its date, and NULL becomes
                                // DateTime.MinValue.
                                oClientDiscountEffectiveDate.LastUpdated = (lastUpdate == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(lastUpdate)).Date;

                                // Rows are grouped per discount, with the list created on the
                                // first row seen for each discount ID.
                                if (!retValue.ContainsKey(oClientDiscountEffectiveDate.DiscountID))
                                    retValue.Add(oClientDiscountEffectiveDate.DiscountID, new ClientDiscountEffectiveDateList());

                                retValue[oClientDiscountEffectiveDate.DiscountID].Add(oClientDiscountEffectiveDate);

                            }
                        }
                    }
                }
            }
            return retValue;
        }
        /// <summary>
        /// Returns the list of client discount effective dates.
        /// </summary>
        /// <param name="clientID">
        /// The client id.
        /// </param>
        /// <param name="discountID">
        /// The discount id.
        /// </param>
        /// <param name="pplusConn">
        /// The pplus connection.
        /// </param>
        /// <returns>
        /// The Client Discount Effective Date list.
        /// </returns>
        private ClientDiscountEffectiveDateList GetClientDiscountEffectiveDates(Guid clientID, Guid discountID, SqlConnection pplusConn)
        {
            ClientDiscountEffectiveDateList retValue = new ClientDiscountEffectiveDateList();
            // Guid.Empty as the client yields an empty list without a query. Guid.Empty as the
            // discount drops the discount filter and returns all of the client's discounts.
            if (clientID != Guid.Empty)
            {
                string q = @"SELECT cld.*, pd.PresetName, pd.DiscountPercent 
                                FROM ClientDiscountEffectiveDates cld
                                LEFT JOIN PresetDiscounts pd ON cld.PresetDiscountID = pd.PresetDiscountID
                                WHERE cld.ClientID = @ClientID";

                // The extra clause here and the @DiscountID parameter below are guarded by the
                // same test and must stay in step, or the command fails for a missing or unused
                // parameter.
                if (discountID != Guid.Empty)
                {
                    q += " AND cld.DiscountID = @DiscountID";
                }

                // Uses the caller's connection and leaves it open; only the command and reader are
                // disposed here.
                using (SqlCommand pplusCmd = new SqlCommand(q, pplusConn))
                {

                    pplusCmd.Parameters.Add(new SqlParameter("@ClientID", clientID));
                    if (discountID != Guid.Empty)
                    {
                        pplusCmd.Parameters.Add(new SqlParameter("@DiscountID", discountID));
                    }

                    pplusCmd.CommandTimeout = CommandTimeOut;
                    pplusCmd.CommandType = CommandType.Text;

                    using (IDataReader reader = pplusCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClientDiscountEffectiveDate oClientDiscountEffectiveDate = new ClientDiscountEffectiveDate();
                            oClientDiscountEffectiveDate.ClientID = clientID;
                            oClientDiscountEffectiveDate.DiscountID = (Guid)reader["DiscountID"];
                            oClientDiscountEffectiveDate.Percent = Convert.ToSingle(reader["Value"]);

                            if (reader["PresetDiscountID"] != DBNull.Value)
                            {
                                PresetDiscount preset = new PresetDiscount((Guid)reader["PresetDiscountID"])
                                {
                                    PresetDiscountName = reader["PresetName"].ToString(),
                                    DiscountPercent = Convert.ToSingle(reader["DiscountPercent"])
                                };
                                oClientDiscountEffectiveDate.PresetDiscount = preset;

                            }
                            var sDate = reader["StartDate"];
                            oClientDiscountEffectiveDate.StartDate = (sDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(sDate)).Date;

                            var eDate = reader["EndDate"];
                            oClientDiscountEffectiveDate.EndDate = (eDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(eDate)).Date;


                            var lastUpdate = reader["LastUpdated"];
                            oClientDiscountEffectiveDate.LastUpdated = (lastUpdate == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(lastUpdate)).Date;

                            // Rows are returned in the order the server yields them, ungrouped,
                            // unlike the dictionary overload.
                            retValue.Add(oClientDiscountEffectiveDate);

                        }
                    }
                }
            }
            return retValue;
        }

        /// <summary>
        /// Returns the list of client ship addr discount effective dates.
        /// </summary>
        /// <param name="clientShipAddrID">
        /// The client ship addr id.
        /// </param>
        /// <param name="discountID">
        /// The discount id.
        /// </param>
        /// <returns>
        /// The Client Ship Addr Discount Effective Date list.
        /// </returns>
        public override ClientShipAddrDiscountEffectiveDateList GetClientShipAddrDiscountEffectiveDates(Guid clientShipAddrID, Guid discountID)
        {
            // Opens a connection through GetSqlConnection for the private overload and disposes it
            // when the list is returned.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                return GetClientShipAddrDiscountEffectiveDates(clientShipAddrID, discountID, pplusConn);
            }
        }

        /// <summary>
        /// Returns the list of client ship addr discount effective dates.
        /// </summary>
        /// <param name="clientShipAddrID">
        /// The client ship addr id.
        /// </param>
        /// <param name="discountID">
        /// The discount id.
        /// </param>
        /// <param name="pplusConn">
        /// The pplus connection.
        /// </param>
        /// <returns>
        /// The Client Ship Addr Discount Effective Date list.
        /// </returns>
        private ClientShipAddrDiscountEffectiveDateList GetClientShipAddrDiscountEffectiveDates(Guid clientShipAddrID, Guid discountID, SqlConnection pplusConn)
        {
            ClientShipAddrDiscountEffectiveDateList retValue = new ClientShipAddrDiscountEffectiveDateList();
            // Both IDs are required: if either is Guid.Empty the list is returned empty with no
            // query. The client version, by contrast, treats an empty discount ID as "all
            // discounts".
            if (clientShipAddrID != Guid.Empty && discountID != Guid.Empty)
            {
                using (SqlCommand pplusCmd = new SqlCommand(
                @"SELECT addrED.*, pd.PresetName, pd.DiscountPercent
                                    FROM ClientShipAddrDiscountEffectiveDates addrED
                                    LEFT JOIN PresetDiscounts pd on addrED.PresetDiscountID = pd.PresetDiscountID
                                    WHERE addrED.ClientShipAddrID = @ClientShipAddrID
                                    AND addrED.DiscountID = @DiscountID"
                , pplusConn))
                {
                    // The parameter names omit the "@" prefix; SqlClient still binds them to
                    // @ClientShipAddrID and @DiscountID in the command text.
                    pplusCmd.Parameters.Add(new SqlParameter("ClientShipAddrID", clientShipAddrID));
                    pplusCmd.Parameters.Add(new SqlParameter("DiscountID", discountID));
                    pplusCmd.CommandTimeout = CommandTimeOut;

                    using (IDataReader reader = pplusCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ClientShipAddrDiscountEffectiveDate oClientShipAddrDiscountEffectiveDate = new ClientShipAddrDiscountEffectiveDate();
                            oClientShipAddrDiscountEffectiveDate.ClientShipAddrID = clientShipAddrID;
                            oClientShipAddrDiscountEffectiveDate.DiscountID = (Guid)reader["DiscountID"];
                            oClientShipAddrDiscountEffectiveDate.Percent = Convert.ToSingle(reader["Value"]);


                            if (reader["PresetDiscountID"] != DBNull.Value)
                            {
                                PresetDiscount preset = new PresetDiscount((Guid)reader["PresetDiscountID"])
                                {
                                    PresetDiscountName = reader["PresetName"].ToString(),
                                    DiscountPercent = Convert.ToSingle(reader["DiscountPercent"])
                                };
                                oClientShipAddrDiscountEffectiveDate.PresetDiscount = preset;

                            }
                            var sDate = reader["StartDate"];
                            // Same mapping as the client lists: NULL becomes DateTime.MaxValue,
                            // and time of day is dropped.
                            var sDateResult = (sDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(sDate)).Date;
                            oClientShipAddrDiscountEffectiveDate.StartDate = sDateResult;

                            var eDate = reader["EndDate"];
                            var eDateResult = (eDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(eDate)).Date;
                            oClientShipAddrDiscountEffectiveDate.EndDate = eDateResult;


                            var lastUpdate = reader["LastUpdated"];
                            oClientShipAddrDiscountEffectiveDate.LastUpdated = (lastUpdate == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(lastUpdate)).Date;

                            retValue.Add(oClientShipAddrDiscountEffectiveDate);

                        }
                    }
                }
            }
            return retValue;
        }

        /// <summary>
        /// Returns, per discount, the ship-address effective-date row in force on effectiveDate,
        /// keyed by discount ID. Both ends of the range are inclusive: a row running from day 1 to
        /// day 10 matches effective dates on day 1 through day 10, and a NULL EndDate is
        /// open-ended.
        /// </summary>
        private Dictionary<Guid, ClientDiscountEffectiveDate> GetEffectiveDatesForShippingDiscountIds(DateTime effectiveDate, Guid shippingId, List<Guid> discountIds, SqlConnection conn)
        {

            Dictionary<Guid, ClientDiscountEffectiveDate> effectiveDates = new Dictionary<Guid, ClientDiscountEffectiveDate>();

            // An empty list skips the query and returns an empty dictionary. A null list throws
            // NullReferenceException here.
            if (discountIds.Count > 0)
            {


                // string.Join quotes each GUID, giving 'a','b' for two IDs. A NULL StartDate makes
                // "NOT StartDate > @EffectiveDate" unknown, so such rows are filtered out, which
                // is why StartDate is read below without a NULL check.
                string sql = @"SELECT DiscountID, Value, PresetDiscountID, StartDate, EndDate, LastUpdated 
                                FROM ClientShipAddrDiscountEffectiveDates
                                WHERE ClientShipAddrID=@ShipId
                                AND NOT StartDate > @EffectiveDate
                                AND (EndDate IS NULL OR NOT EndDate < @EffectiveDate)
                                AND DiscountID IN ('" + string.Join("','", discountIds.ToArray()) + @"')";
                using (SqlCommand myCommand = new SqlCommand(sql, conn))
                {
                    myCommand.Parameters.Add(new SqlParameter("ShipId", shippingId));
                    myCommand.Parameters.Add(new SqlParameter("EffectiveDate", effectiveDate));

                    using (SqlDataReader myReader = myCommand.ExecuteReader())
                    {
                        while (myReader.Read())
                        {
                            ClientDiscountEffectiveDate effectiveDate2 = new ClientDiscountEffectiveDate();
                            // Columns are read by position, so the order of the SELECT list must
                            // match the indexes 0 to 5 used here.
                            effectiveDate2.DiscountID = (Guid)myReader[0];
                            // The ship-address ID is stored in the ClientID field, because this
                            // method returns the client effective-date type.
                            effectiveDate2.ClientID = shippingId;


                            // NULL Value, PresetDiscountID, EndDate or LastUpdated leave the
                            // corresponding property at its default.
                            if (myReader[1] != DBNull.Value)
                                effectiveDate2.Percent = Convert.ToSingle(myReader[1]);
                            if (myReader[2] != DBNull.Value)
                                effectiveDate2.PresetDiscountID = (Guid)myReader[2];
                            effectiveDate2.StartDate = Convert.ToDateTime(myReader[3]);
                            if (myReader[4] != DBNull.Value)
                                effectiveDate2.EndDate = Convert.ToDateTime(myReader[4]);
                            if (myReader[5] != DBNull.Value)
                                effectiveDate2.LastUpdated = Convert.ToDateTime(myReader[5]);

                            // Dictionary.Add throws ArgumentException if two rows for the same
                            // discount both cover effectiveDate, so at most one row per discount
                            // may overlap a given date.
                            effectiveDates.Add(effectiveDate2.DiscountID, effectiveDate2);
                        }
                    }
                }
            }
            return effectiveDates;
        }


        /// <summary>
        /// Saves the client ship addr discount effective date list for specdified client ship addr.
        /// </summary>
        /// <param name="clientShipAddrID">
        /// The client ship addr ID.
        /// </param>
        /// <param name="discountID">
        /// The discount ID.
        /// </param>
        /// <param name="oClientShipAddrDiscountEffectiveDates">
        /// The Client Ship Addr Discount Effective Date list.
        /// </param>
        /// <returns>
        /// True when saved.
        /// </returns>
        public override bool SaveClientShipAddrDiscountEffectiveDates(Guid clientShipAddrID, Guid discountID, ClientShipAddrDiscountEffectiveDateList oClientShipAddrDiscountEffectiveDates)
        {

            // The delete and the inserts share one transaction. If anything throws before Commit,
            // disposing the connection rolls the transaction back and the old rows remain.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlTransaction tx = pplusConn.BeginTransaction();
                // Removes every existing row for this ship address and discount, so the list
                // passed in becomes the complete new set.
                using (SqlCommand nonqueryComm = new SqlCommand(@"DELETE FROM ClientShipAddrDiscountEffectiveDates WHERE ClientShipAddrID = @ClientShipAddrID and DiscountID = @DiscountID", pplusConn))
                {
                    nonqueryComm.Transaction = tx;
                    nonqueryComm.CommandType = CommandType.Text;
                    nonqueryComm.Parameters.AddWithValue("@ClientShipAddrID", clientShipAddrID);
                    nonqueryComm.Parameters.AddWithValue("@DiscountID", discountID);
                    nonqueryComm.ExecuteNonQuery();
                }

                // The whole table is filled into the DataSet so the DataTable gets the table's
                // columns. The SqlCommandBuilder derives the INSERT statement from this SELECT.
                using (SqlCommand myCommand = new SqlCommand("select * from ClientShipAddrDiscountEffectiveDates", pplusConn))
                {
                    myCommand.Transaction = tx;
                    myCommand.CommandType = CommandType.Text;

                    SqlDataAdapter myDataAdapter = new SqlDataAdapter(myCommand);
                    SqlCommandBuilder myCommandBuilder = new SqlCommandBuilder(myDataAdapter);
                    DataSet myDataset = new DataSet();

                    myDataAdapter.Fill(myDataset, "ClientShipAddrDiscountEffectiveDates");

                    foreach (ClientShipAddrDiscountEffectiveDate row in oClientShipAddrDiscountEffectiveDates)
                    {

                        DataRow data = myDataset.Tables[0].NewRow();

                        // Every row is stamped with the method's ship-address and discount IDs,
                        // not with any IDs the list items may carry.
                        data["ClientShipAddrID"] = clientShipAddrID;
                        data["DiscountID"] = discountID;
                        data["Value"] = row.Percent;
                        data["StartDate"] = row.StartDate;
                        // DateTime.MinValue or DateTime.MaxValue is stored as a NULL, open-ended
                        // EndDate, which the read methods turn back into DateTime.MaxValue.
                        // StartDate is written as given.
                        if (row.EndDate == DateTime.MinValue || row.EndDate == DateTime.MaxValue)
                            data["EndDate"] = DBNull.Value;
                        else
                            data["EndDate"] = row.EndDate;

                        // Guid.Empty means no preset and is stored as NULL.
                        if (row.PresetDiscountID == Guid.Empty)
                            data["PresetDiscountID"] = DBNull.Value;
                        else
                            data["PresetDiscountID"] = row.PresetDiscountID;

                        // LastUpdated uses the local machine clock, not the server time that
                        // SetLastUpdateTime uses.
                        data["LastUpdated"] = DateTime.Now;

                        myDataset.Tables[0].Rows.Add(data);
                    }
                    // Only the newly added DataRows are in the Added state, so Update issues one
                    // INSERT per list item and leaves the filled rows untouched.
                    myDataAdapter.Update(myDataset, "ClientShipAddrDiscountEffectiveDates");
                    // With an empty list only the delete is committed, which clears all rows for
                    // this ship address and discount.
                    tx.Commit();
                    return true;
                }
            }
        }

        /// <summary>
        /// Saves the client discount effective date list for specdified client.
        /// </summary>
        /// <param name="clientID">
        /// The client ID.
        /// </param>
        /// <param name="discountID">
        /// The discount ID.
        /// </param>
        /// <param name="oClientDiscountEffectiveDates">
        /// The Client Discount Effective Date list.
        /// </param>
        /// <returns>
        /// True when saved.
        /// </returns>
        public override bool SaveClientDiscountEffectiveDates(Guid clientID, Guid discountID, ClientDiscountEffectiveDateList oClientDiscountEffectiveDates)
        {
            // Same replace-in-a-transaction sequence as the ship-address save, applied to
            // ClientDiscountEffectiveDates.
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlTransaction tx = pplusConn.BeginTransaction();
                using (SqlCommand nonqueryComm = new SqlCommand(@"DELETE FROM ClientDiscountEffectiveDates WHERE ClientID = @ClientID and DiscountID = @DiscountID", pplusConn))
                {
                    nonqueryComm.Transaction = tx;
                    nonqueryComm.CommandType = CommandType.Text;
                    nonqueryComm.Parameters.AddWithValue("@ClientID", clientID);
                    nonqueryComm.Parameters.AddWithValue("@DiscountID", discountID);
                    nonqueryComm.ExecuteNonQuery();
                }

                using (SqlCommand myCommand = new SqlCommand("SELECT * FROM ClientDiscountEffectiveDates", pplusConn))
                {
                    myCommand.Transaction = tx;
                    myCommand.CommandType = CommandType.Text;

                    SqlDataAdapter myDataAdapter = new SqlDataAdapter(myCommand);
                    SqlCommandBuilder myCommandBuilder = new SqlCommandBuilder(myDataAdapter);
                    DataSet myDataset = new DataSet();

                    myDataAdapter.Fill(myDataset, "ClientDiscountEffectiveDates");

                    foreach (ClientDiscountEffectiveDate row in oClientDiscountEffectiveDates)
                    {

                        DataRow data = myDataset.Tables[0].NewRow();

                        // All inserted rows take the method's client and discount IDs.
                        data["ClientID"] = clientID;
                        data["DiscountID"] = discountID;
                        data["Value"] = row.Percent;
                        data["StartDate"] = row.StartDate;
                        // EndDate sentinels are stored as NULL, matching the
                        // NULL-to-DateTime.MaxValue mapping used when reading.
                        if (row.EndDate == DateTime.MinValue || row.EndDate == DateTime.MaxValue)
                            data["EndDate"] = DBNull.Value;
                        else
                            data["EndDate"] = row.EndDate;
                        if (row.PresetDiscountID == Guid.Empty)
                            data["PresetDiscountID"] = DBNull.Value;
                        else
                            data["PresetDiscountID"] = row.PresetDiscountID;
                        // Stamped with the local DateTime.Now at insert time.
                        data["LastUpdated"] = DateTime.Now;

                        myDataset.Tables[0].Rows.Add(data);
                    }
                    // Issues one INSERT per added row. The transaction is then committed together
                    // with the earlier delete.
                    myDataAdapter.Update(myDataset, "ClientDiscountEffectiveDates");
                    tx.Commit();
                    return true;
                }
            }
        }

        /// <summary>
        /// Returns the discount effective date list.
        /// </summary>
        /// <returns>
        /// The DiscountEffectiveDateList
        /// </returns>
        public override DiscountEffectiveDateList GetDiscountEffectiveDates(Guid discountID)
        {
            // Guid.Empty as the discount omits the WHERE clause and returns the dated rows of all
            // discounts.
            DiscountEffectiveDateList oReturn = new DiscountEffectiveDateList();

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                StringBuilder builder = new StringBuilder();
                // The NOLOCK hint applies only to DiscountEffectiveDate; the joined
                // PresetDiscounts table is read normally.
                builder.Append("SELECT DiscountEffectiveDate.*, PresetDiscounts.PresetName, PresetDiscounts.DiscountPercent FROM DiscountEffectiveDate WITH(NOLOCK) ");
                builder.Append(" LEFT JOIN PresetDiscounts on DiscountEffectiveDate.PresetDiscountID = PresetDiscounts.PresetDiscountID ");
                if (discountID != Guid.Empty)
                {
                    builder.Append("WHERE DiscountEffectiveDate.DiscountID=@DiscountID");
                }
                using (SqlCommand pplusCmd = new SqlCommand(builder.ToString(), pplusConn))
                {
                    if (discountID != Guid.Empty)
                    {
                        SqlParameter param = new SqlParameter("@DiscountID", SqlDbType.UniqueIdentifier);
                        param.Value = discountID;
                        pplusCmd.Parameters.Add(param);
                    }

                    pplusCmd.CommandTimeout = CommandTimeOut;
                    pplusCmd.CommandType = CommandType.Text;
                    using (SqlDataReader reader = pplusCmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            DiscountEffectiveDate oDiscountEffectiveDate = new DiscountEffectiveDate();
                            // Each row takes its DiscountID from the column value, so rows
                            // returned for Guid.Empty keep their own discount.
                            oDiscountEffectiveDate.DiscountID = (Guid)reader["DiscountID"];
                            oDiscountEffectiveDate.Percent = Convert.ToSingle(reader["Value"]);
                            // Preset details come from the LEFT JOIN. A preset ID with no matching
                            // PresetDiscounts row makes the DiscountPercent conversion throw.
                            if (reader["PresetDiscountID"] != DBNull.Value)
                            {
                                PresetDiscount preset = new PresetDiscount((Guid)reader["PresetDiscountID"])
                                {
                                    PresetDiscountName = reader["PresetName"].ToString(),
                                    DiscountPercent = Convert.ToSingle(reader["DiscountPercent"])
                                };
                                oDiscountEffectiveDate.PresetDiscount = preset;

                            }
                            var sDate = reader["StartDate"];
                            // Unlike the client and ship-address lists, these dates keep their
                            // time of day because .Date is not applied. NULL still becomes
                            // DateTime.MaxValue.
                            DateTime sDateResult = sDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(sDate);
                            oDiscountEffectiveDate.StartDate = sDateResult;

                            var eDate = reader["EndDate"];
                            DateTime eDateResult = eDate == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(eDate);
                            oDiscountEffectiveDate.EndDate = eDateResult;

                            var lastUpdate = reader["LastUpdated"];
                            // NULL LastUpdated becomes DateTime.MinValue, with the time of day
                            // kept.
                            oDiscountEffectiveDate.LastUpdated = lastUpdate == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(lastUpdate);

                            oReturn.Add(oDiscountEffectiveDate);
                        }
                    }
                    // Returning from inside both using blocks still disposes the command and the
                    // connection.
                    return oReturn;
                }
            }
        }
        #endregion
    }

}
