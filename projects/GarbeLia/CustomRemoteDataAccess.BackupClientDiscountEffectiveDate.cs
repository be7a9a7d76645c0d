/*
 * Keeps the SQL Server tables behind the discount editor: discounts, client-discount links, dated
 * discount ranges, editor audit logs and the recalculation queue. Each public method either opens
 * its own connection from the connection string it is given or uses an open SqlConnection from the
 * caller. Reads turn rows into the model types, and writes are parameterised INSERT, UPDATE or
 * DELETE statements or stored procedure calls. When ERP sync is on, saving or deleting a discount
 * also adds a row to ApiMessageQueue. Helpers that take a SqlConnection let several statements
 * share one open connection.
 */
namespace GarbeLia
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Text;
    using System.Collections.ObjectModel;
    using TormeVex;
    using PrineDex;
    using SeparationMode = TormeVex.SeparationMode;
    using Newtonsoft.Json;

    public partial class CustomRemoteDataAccess
    {

        #region Effective Dates

        /// <summary>
        /// Copies one dated discount range into CNR.DeletedDiscountEffectiveDate, together with the
        /// client, discount, company and preset details of its parent client discount. The range's
        /// own Percent goes into the Value column, and the parent's DiscountPercent is stored next
        /// to it. Company and both preset groups are optional: if one is null, all three of its
        /// columns are written as DBNull. mainDiscount, mainDiscount.SelectedDiscount and
        /// discountDate are read without null checks, so all must be set. The method opens and
        /// closes its own connection.
        /// </summary>
        public static void BackupClientDiscountEffectiveDate(ClientDiscountEffectiveDate discountDate, ClientCompanyDiscount mainDiscount, string brabeRenConnectionString)
        {
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (var cmd = new SqlCommand(@"INSERT INTO CNR.DeletedDiscountEffectiveDate(ClientID, DiscountID, StartDate, EndDate, Value, CompanyID, CompanyName, IntegrationID2,
                       DiscountPercent, PresetDiscountID, PresetDiscountName , PresetDiscountPercent, EffDatePresetDiscountID, EffDatePresetDiscountName, EffDatePresetDiscountPercent)
                    VALUES (@ClientID, @DiscountID, @StartDate, @EndDate, @EffDatePercent, @CompanyID, @CompanyName, @IntegrationID2,
                        @DiscountPercent, @PresetDiscountID, @PresetDiscountName, @PresetDiscountPercent, @EffDatePresetDiscountID, @EffDatePresetDiscountName, @EffDatePresetDiscountPercent) ", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@ClientID", mainDiscount.ClientID);
                    cmd.Parameters.AddWithValue("@DiscountID", mainDiscount.SelectedDiscount.DiscountID);
                    cmd.Parameters.AddWithValue("@StartDate", discountDate.StartDate);
                    cmd.Parameters.AddWithValue("@EndDate", discountDate.EndDate);
                    cmd.Parameters.AddWithValue("@EffDatePercent", discountDate.Percent);
                    cmd.Parameters.AddWithValue("@DiscountPercent", mainDiscount.DiscountPercent);
                    // All three company columns come from one object, so a missing company gives
                    // three NULLs rather than a partial row.
                    if (mainDiscount.Company != null)
                    {
                        cmd.Parameters.AddWithValue("@CompanyID", mainDiscount.Company.CompanyID);
                        cmd.Parameters.AddWithValue("@CompanyName", mainDiscount.Company.CompanyName);
                        cmd.Parameters.AddWithValue("@IntegrationID2", mainDiscount.Company.IntegrationID2);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@CompanyID", DBNull.Value);
                        cmd.Parameters.AddWithValue("@CompanyName", DBNull.Value);
                        cmd.Parameters.AddWithValue("@IntegrationID2", DBNull.Value);
                    }
                    // This is the preset chosen on the parent client discount. The EffDatePreset
                    // group below is the preset attached to this single date range, and the two
                    // can differ.
                    if (mainDiscount.SelectedPresetDiscount != null)
                    {
                        cmd.Parameters.AddWithValue("@PresetDiscountID", mainDiscount.SelectedPresetDiscount.PresetDiscountID);
                        cmd.Parameters.AddWithValue("@PresetDiscountName", mainDiscount.SelectedPresetDiscount.PresetDiscountName);
                        cmd.Parameters.AddWithValue("@PresetDiscountPercent", mainDiscount.SelectedPresetDiscount.DiscountPercent);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@PresetDiscountID", DBNull.Value);
                        cmd.Parameters.AddWithValue("@PresetDiscountName", DBNull.Value);
                        cmd.Parameters.AddWithValue("@PresetDiscountPercent", DBNull.Value);
                    }
                    if (discountDate.PresetDiscount != null)
                    {
                        cmd.Parameters.AddWithValue("@EffDatePresetDiscountID", discountDate.PresetDiscount.PresetDiscountID);
                        cmd.Parameters.AddWithValue("@EffDatePresetDiscountName", discountDate.PresetDiscount.PresetDiscountName);
                        cmd.Parameters.AddWithValue("@EffDatePresetDiscountPercent", discountDate.PresetDiscount.DiscountPercent);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@EffDatePresetDiscountID", DBNull.Value);
                        cmd.Parameters.AddWithValue("@EffDatePresetDiscountName", DBNull.Value);
                        cmd.Parameters.AddWithValue("@EffDatePresetDiscountPercent", DBNull.Value);
                    }
                    cmd.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Removes every dated range tied to one client-discount row in CNR.DiscountEffectiveDate.
        /// The caller must pass a connection that is already open. Deleting zero rows is not an
        /// error.
        /// </summary>
        private static void DeleteClientDiscountEffectiveDates(Guid ClientCompanyDiscountID, SqlConnection conn)
        {
            using (var cmd = new SqlCommand(@"DELETE FROM CNR.DiscountEffectiveDate WHERE ClientCompanyDiscountID = @ClientCompanyDiscountID", conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@ClientCompanyDiscountID", ClientCompanyDiscountID);
                cmd.ExecuteNonQuery();
            }
        }
        /// <summary>
        /// Loads the dated ranges of one client discount, either from the live table or from the
        /// deleted-backup table when deleted is true. The flag picks both the table and the key
        /// column, because the backup table is keyed by DeletedClients2DiscountsID and not
        /// ClientCompanyDiscountID. Only the table and column names are put into the SQL text, and
        /// both come from fixed literals. The ID itself is sent as a typed UniqueIdentifier
        /// parameter. If nothing matches, the method returns an empty collection, not null.
        /// </summary>
        public static ObservableCollection<ClientDiscountEffectiveDate> GetClientDiscountEffectiveDates(Guid ClientDiscountID, bool deleted, string brabeRenConnectionString)
        {
            ObservableCollection<ClientDiscountEffectiveDate> dates = new ObservableCollection<ClientDiscountEffectiveDate>();
            string sTable = deleted ? "CNR.DeletedDiscountEffectiveDate" : "CNR.DiscountEffectiveDate";
            string sIdColumn = deleted ? "DeletedClients2DiscountsID" : "ClientCompanyDiscountID";

            // The LEFT JOIN keeps ranges without a preset; for those, PresetName and
            // JoinedPresetDiscountPercent are NULL and are never read because the PresetDiscountID
            // check fails.
            string sQuery = $@"SELECT cded.*, pd.PresetName, pd.DiscountPercent AS JoinedPresetDiscountPercent 
                                        FROM  {sTable} cded LEFT JOIN PresetDiscounts pd on cded.PresetDiscountID = pd.PresetDiscountID WHERE cded.{sIdColumn} = @ClientDiscountID";

            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                using (var cmd = new SqlCommand(sQuery, conn))
                {
                    conn.Open();
                    SqlParameter param1 = new SqlParameter("@ClientDiscountID", SqlDbType.UniqueIdentifier);
                    param1.Value = ClientDiscountID;
                    cmd.Parameters.Add(param1);
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            ClientDiscountEffectiveDate effDate = new ClientDiscountEffectiveDate();
                            object o;
                            // Value holds the range's percent. Convert.ToSingle throws on DBNull,
                            // so this column must not be NULL.
                            effDate.Percent = Convert.ToSingle(dr["Value"]);
                            if (dr["PresetDiscountID"] != DBNull.Value)
                            {
                                // A preset is attached only when the row has a PresetDiscountID.
                                // Its name and percent come from the joined PresetDiscounts row,
                                // not from the range table.
                                PresetDiscount pd = new PresetDiscount((Guid)dr["PresetDiscountID"]);
                                pd.PresetDiscountName = dr["PresetName"].ToString();
                                pd.DiscountPercent = Convert.ToSingle(dr["JoinedPresetDiscountPercent"]);
                                effDate.PresetDiscount = pd;
                            }
                            o = dr["StartDate"];
                            // A NULL start or end date becomes DateTime.MaxValue, which reads as
                            // an open-ended date. Either way .Date drops the time, so 2021-03-04
                            // 15:30 is stored as 2021-03-04 00:00.
                            effDate.StartDate = (o == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(o)).Date;
                            o = dr["EndDate"];
                            effDate.EndDate = (o == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(o)).Date;
                            // LastUpdated is read only for the live table; in the deleted view it
                            // keeps its default value. A NULL in the live table becomes
                            // DateTime.MinValue.
                            if (deleted == false)
                            {
                                o = dr["LastUpdated"];
                                effDate.LastUpdated = (o == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(o)).Date;
                            }

                            dates.Add(effDate);
                        }
                    }
                    return dates;
                }
            }
        }
        #endregion

        #region Client-Discounts
        public static int GetClientDiscountCount(Guid clientID, Guid discountID, Guid companyID, string brabeRenConnectionString)
        {
            int count;
            string sQuery = "SELECT COUNT(1) FROM Discounts2Clients WHERE ClientID=@ClientID AND DiscountID=@DiscountID";
            if (companyID != Guid.Empty)
            {
                sQuery = "SELECT COUNT(1) FROM CNR.Discounts2Clients WHERE ClientID=@ClientID AND DiscountID=@DiscountID AND CompanyID=@CompanyID";
            }
            using (var connection = new SqlConnection(brabeRenConnectionString))
            {
                connection.Open();
                using (var command = new SqlCommand(sQuery, connection))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.AddWithValue("@ClientID", clientID);
                    command.Parameters.AddWithValue("@DiscountID", discountID);
                    if (companyID != Guid.Empty)
                    {
                        command.Parameters.AddWithValue("@CompanyID", companyID);
                    }
                    // COUNT(1) comes back from SQL Server as an int, so the direct cast matches. A
                    // count is never NULL, so the result is 0 when nothing matches.
                    count = (int)command.ExecuteScalar();
                    return count;
                }
            }
        }

        /// <summary>
        /// Turns a filter entry into a SQL LIKE pattern. If the entry starts or ends with '*',
        /// every '*' becomes '%', so "*abc" gives "%abc" and "a*c*" gives "a%c%". Otherwise the
        /// entry is wrapped for a contains match, so "abc" gives "%abc%" and "a*b" gives "%a*b%". A
        /// null value throws at StartsWith.
        /// </summary>
        private static string GetLikeString(string value)
        {
            string likeString = value;
            if (value.StartsWith("*") || value.EndsWith("*")) // Check if search contained wildcards, only need to check
            { // for one side since user entry is only from dynamics filter control.
                likeString = value.Replace('*', '%');
            }
            else // Did not have wildcards then wrap in filter characters
            {
                likeString = "%" + value + "%";
            }
            return likeString;
        }
        /// <summary>
        /// Removes one client-discount link with the dbo.DeleteDiscounts2Clients procedure. It then
        /// deletes the link's dated ranges and stamps LastUpdated on every user tied to the client.
        /// All three steps run in order on the one connection opened here. If an earlier step
        /// throws, the later ones do not run.
        /// </summary>
        public static void DeleteClientDiscount(Guid ClientID, Guid DiscountID, string brabeRenConnectionString)
        {
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (var cmd = new SqlCommand("dbo.DeleteDiscounts2Clients", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ClientID", ClientID);
                    cmd.Parameters.AddWithValue("@DiscountID", DiscountID);
                    cmd.ExecuteNonQuery();
                }
                DeleteClientDiscountEffectiveDates(ClientID, DiscountID, conn);
                UpdateUserLastUpdated(ClientID, conn);
            }
        }
        /// <summary>
        /// Deletes the dated ranges of one client and discount pair from
        /// ClientDiscountEffectiveDates. This is a different table and key from the overload that
        /// takes a ClientCompanyDiscountID. The connection must already be open.
        /// </summary>
        private static void DeleteClientDiscountEffectiveDates(Guid clientID, Guid discountID, SqlConnection conn)
        {
            using (var cmd = new SqlCommand(@"DELETE FROM ClientDiscountEffectiveDates WHERE ClientID = @ClientID and DiscountID = @DiscountID", conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@ClientID", clientID);
                cmd.Parameters.AddWithValue("@DiscountID", discountID);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Sets LastUpdated to the server's current time for each user linked to the client through
        /// UsersToClients. The Guid is formatted into the SQL text inside quotes in its standard
        /// hyphenated form. The method returns true whenever ExecuteNonQuery does not throw, even
        /// if no user row changed. The caller supplies an open connection and keeps ownership of
        /// it.
        /// </summary>
        public static bool UpdateUserLastUpdated(Guid clientID, SqlConnection connection)
        {
            string sSqlStatement = String.Format(
                @"UPDATE Users SET LastUpdated =GETDATE() 
                                                      WHERE userid 
	                                                        IN (SELECT DISTINCT userid FROM UsersToClients where ClientID='{0}') ", clientID);
            using (var command = new SqlCommand(sSqlStatement, connection))
            {
                command.CommandType = CommandType.Text;
                command.ExecuteNonQuery();
            }
            return true;
        }

        /// <summary>
        /// Loads all clients sorted by ClientName into AlveVioClient objects. IntegrationID is
        /// mapped to ClientNumber and ExtraField5 to DeliveryPlant. A NULL column leaves that
        /// property at its default, and the direct casts expect string, Guid and int column types.
        /// An empty table gives an empty list.
        /// </summary>
        public static List<AlveVioClient> GetClients(string brabeRenConnectionString)
        {
            List<AlveVioClient> clientList = new List<AlveVioClient>();
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                string sQuery = "SELECT * FROM Clients order by ClientName";
                SqlCommand cmd = new SqlCommand(sQuery, conn);
                cmd.CommandType = CommandType.Text;

                SqlDataAdapter da = new SqlDataAdapter(cmd);
                DataSet ds = new DataSet();
                da.Fill(ds, "Clients");
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow dr in ds.Tables[0].Rows)
                    {
                        AlveVioClient client = new AlveVioClient();
                        if (dr["ClientName"] != DBNull.Value)
                        {
                            client.ClientName = (string)dr["ClientName"];
                        }
                        if (dr["IntegrationID"] != DBNull.Value)
                        {
                            client.ClientNumber = (string)dr["IntegrationID"];
                        }
                        if (dr["ClientID"] != DBNull.Value)
                        {
                            client.ClientID = (Guid)dr["ClientID"];
                        }
                        if (dr["ExtraField5"] != DBNull.Value)
                        {
                            client.DeliveryPlant = (string)dr["ExtraField5"];
                        }
                        if (dr["Status"] != DBNull.Value)
                        {
                            client.Status = (int)dr["Status"];
                        }
                        clientList.Add(client);
                    }
                }
            }
            return clientList;
        }

        /// <summary>
        /// Same shape as GetClientDiscountEffectiveDates, but keyed by client and discount in
        /// ClientDiscountEffectiveDates. Here the preset percent is read from the joined
        /// DiscountPercent column. ClientID and DiscountID are copied onto each result from the
        /// arguments, not from the row. LastUpdated is always read in this method, and a NULL
        /// becomes DateTime.MinValue.
        /// </summary>
        public static ObservableCollection<ClientDiscountEffectiveDate> GetClientDiscountEffecitveDates(Guid clientID, Guid discountID, string brabeRenConnectionString)
        {
            ObservableCollection<ClientDiscountEffectiveDate> dates = new ObservableCollection<ClientDiscountEffectiveDate>();
            string sQuery = @"SELECT cded.*, pd.PresetName, pd.DiscountPercent 
                                        FROM ClientDiscountEffectiveDates cded
                                        LEFT JOIN PresetDiscounts pd on cded.PresetDiscountID = pd.PresetDiscountID
                                        WHERE cded.ClientID=@ClientID AND cded.DiscountID=@DiscountID";

            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                using (var cmd = new SqlCommand(sQuery, conn))
                {
                    conn.Open();
                    SqlParameter param1 = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                    param1.Value = clientID;
                    cmd.Parameters.Add(param1);
                    SqlParameter param2 = new SqlParameter("@DiscountID", SqlDbType.UniqueIdentifier);
                    param2.Value = discountID;
                    cmd.Parameters.Add(param2);
                    cmd.CommandType = CommandType.Text;
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            ClientDiscountEffectiveDate effDate = new ClientDiscountEffectiveDate();
                            effDate.ClientID = clientID;
                            effDate.DiscountID = discountID;
                            object o;
                            effDate.Percent = Convert.ToSingle(dr["Value"]);
                            if (dr["PresetDiscountID"] != DBNull.Value)
                            {
                                PresetDiscount pd = new PresetDiscount((Guid)dr["PresetDiscountID"]);
                                pd.PresetDiscountName = dr["PresetName"].ToString();
                                pd.DiscountPercent = Convert.ToSingle(dr["DiscountPercent"]);
                                effDate.PresetDiscount = pd;
                            }
                            o = dr["StartDate"];
                            // NULL dates map to DateTime.MaxValue and the time is dropped, the
                            // same as in the other range reader, so both readers return matching
                            // values.
                            effDate.StartDate = (o == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(o)).Date;
                            o = dr["EndDate"];
                            effDate.EndDate = (o == DBNull.Value ? DateTime.MaxValue : Convert.ToDateTime(o)).Date;
                            o = dr["LastUpdated"];
                            effDate.LastUpdated = (o == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(o)).Date;

                            dates.Add(effDate);
                        }
                    }
                    return dates;
                }
            }
        }

        /// <summary>
        /// Lists every discount linked to a client, sorted by discount name, as
        /// ClientDiscountDetail items. Each item gets a Discount with ID and name, and a
        /// PresetDiscount that carries only an ID. A NULL preset becomes Guid.Empty, so
        /// SelectedPresetDiscount is never null but may hold an empty ID. A client with no links
        /// gives an empty list.
        /// </summary>
        public static ClientDiscountDetailList GetClientDiscounts(Guid clientID, string brabeRenConnectionString)
        {
            string query = @"SELECT d2c.ClientID, d2c.DiscountID, d2c.DiscountPercent, d2c.PresetDiscountID, d.DiscountName as DiscountName 
                                FROM Discounts2Clients d2c
                                INNER JOIN Discounts d 
                                ON d.DiscountID = d2c.DiscountID 
                                WHERE d2c.ClientID = @ClientId
                                ORDER BY DiscountName";
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                using (var cmd = new SqlCommand(query, conn))
                {
                    using (SqlDataAdapter da = new SqlDataAdapter(cmd))
                    {
                        conn.Open();
                        cmd.CommandType = CommandType.Text;
                        cmd.Parameters.Add(new SqlParameter("ClientId", clientID));
                        DataSet ds = new DataSet();
                        da.Fill(ds, "Discounts2Clients");
                        ClientDiscountDetailList clientDiscounts = new ClientDiscountDetailList();
                        if (ds.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in ds.Tables[0].Rows)
                            {
                                ClientDiscountDetail clientDiscountDetail = new ClientDiscountDetail();
                                clientDiscountDetail.ClientID = (Guid)dr["ClientID"];
                                // DiscountPercent is turned into text and parsed back, so a NULL
                                // here would throw in float.Parse.
                                clientDiscountDetail.DiscountPercent = float.Parse(dr["DiscountPercent"].ToString());

                                Discount discount = new Discount();
                                discount.DiscountID = (Guid)dr["DiscountID"];
                                discount.DiscountName = dr["DiscountName"].ToString();

                                PresetDiscount presetdiscount = new PresetDiscount();
                                presetdiscount.PresetDiscountID = dr["PresetDiscountID"].Equals(DBNull.Value) ? System.Guid.Empty : (Guid)dr["PresetDiscountID"];
                                // The detail is added to the list before its discount and preset
                                // are set. The list holds the same object, so those later
                                // assignments still show up in the result.
                                clientDiscounts.Add(clientDiscountDetail);
                                clientDiscountDetail.SelectedDiscount = discount;
                                clientDiscountDetail.SelectedPresetDiscount = presetdiscount;
                            }
                        }
                        return clientDiscounts;
                    }
                }
            }
        }

        #endregion

        #region Discount Editor Auditlog
        /// <summary>
        /// Opens a connection and passes it to the overload that takes a SqlConnection. The
        /// connection is closed when the insert finishes.
        /// </summary>
        public static void SaveDiscountEditorAuditLogs(List<DiscountEditorAuditLog> logs, string brabeRenConnectionString)
        {
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                SaveDiscountEditorAuditLogs(logs, conn);
            }
        }

        /// <summary>
        /// Writes audit entries as multi-row INSERT batches on an open connection. Action, UserID,
        /// DiscountID, ClientID and CompanyID are formatted into the SQL text, and CompanyID is
        /// written as NULL when it is Guid.Empty. Description, BeforeValue and AfterValue go in as
        /// numbered parameters, with null turned into an empty string. An empty list runs no
        /// command.
        /// </summary>
        public static void SaveDiscountEditorAuditLogs(List<DiscountEditorAuditLog> logs, SqlConnection conn)
        {
            string sInsertStatement = @"INSERT INTO CNR.DiscountEditorAuditLog (Action,Timestamp,UserID,DiscountID,ClientID,CompanyID,Description,BeforeValue,AfterValue) VALUES ";
            StringBuilder statement = new StringBuilder();
            statement.AppendLine(sInsertStatement);

            using (SqlCommand cmd = new SqlCommand())
            {
                cmd.Connection = conn;
                cmd.CommandType = CommandType.Text;
                for (int i = 0; i < logs.Count; i++)
                {
                    string companyID = "NULL";
                    if (logs[i].CompanyID != Guid.Empty)
                    {
                        companyID = string.Format("'{0}'", logs[i].CompanyID.ToString());
                    }
                    // Each row gets its own parameter suffix. Entry 7, for example, uses
                    // @Description7, @BeforeValue7 and @AfterValue7. Because the index keeps
                    // rising across batches and parameters are cleared after each run, the names
                    // never collide inside one command.
                    statement.AppendLine(string.Format("({0},GETDATE(),'{1}','{2}','{3}',{4},@Description{5},@BeforeValue{5},@AfterValue{5}),", (int)logs[i].Action,
                        logs[i].UserID, logs[i].DiscountID, logs[i].ClientID, companyID, i));
                    cmd.Parameters.AddWithValue("@Description" + i, (object)logs[i].Description ?? string.Empty);
                    cmd.Parameters.AddWithValue("@BeforeValue" + i, (object)logs[i].BeforeValue ?? string.Empty);
                    cmd.Parameters.AddWithValue("@AfterValue" + i, (object)logs[i].AfterValue ?? string.Empty);
                    // Build statement and insert in group of 500.  Insert all if 500 is not reached
                    if ((i > 0 && (i % 500) == 0) || (i == (logs.Count - 1)))
                    {
                        string fixSQL = statement.ToString();
                        // Every row line ends with a comma and the line break AppendLine adds.
                        // Cutting the last three characters removes the comma and a CR LF break
                        // from the final row, which leaves valid SQL.
                        cmd.CommandText = fixSQL.Substring(0, fixSQL.Length - 3);
                        // Execute Insert
                        cmd.ExecuteNonQuery();
                        cmd.Parameters.Clear();
                        // Prepare for more if more
                        statement.Clear();
                        // Insert Statement
                        statement.AppendLine(sInsertStatement);
                    }
                }
            }
        }

        /// <summary>
        /// Returns audit log rows joined to client, discount, user and company names, newest ID
        /// first, as a DataTable. Each filter is used only when its argument is non-empty, and it
        /// is matched by exact equality. The same condition decides whether the filter text and its
        /// parameter are added, so the two checks must stay in sync. Start and end dates arrive as
        /// strings and are passed on as they are, so SQL Server converts them to compare with
        /// Timestamp.
        /// </summary>
        public static DataTable GetAuditLogs(string clientName, string clientNumber, string discountName, string userName, string startDate, string endDate, string brabeRenConnectionString)
        {
            DataSet ds = new DataSet();
            StringBuilder sQuery = new StringBuilder();
            // The CASE turns Action codes 0, 1 and 2 into Add, Update and Delete; any other code
            // gives NULL. The INNER JOINs drop logs whose discount or user row no longer exists,
            // while the LEFT JOINs keep logs with no client or company. NOLOCK reads rows without
            // waiting on locks, so uncommitted rows can appear. WHERE 1=1 lets every optional
            // filter start with AND.
            sQuery.Append(@" SELECT AL.ID,AL.Timestamp,AL.UserID,AL.DiscountID,AL.ClientID,AL.CompanyID,AL.Description,
                                     AL.BeforeValue,AL.AfterValue,C.ClientName,C.IntegrationID,D.DiscountName,U.UserName,TC.CompanyName,
                                     ( Case AL.Action
                                     WHEN 0 THEN 'Add'    
                                     WHEN 1 THEN 'Update' 
                                     WHEN 2 THEN 'Delete'  
                                     END ) AS Action
                              FROM CNR.DiscountEditorAuditLog AL  WITH (NOLOCK) 
                              LEFT JOIN Clients C WITH (NOLOCK) ON AL.ClientID = C.ClientID
                              INNER JOIN Discounts D  WITH (NOLOCK) ON AL.DiscountID = D.DiscountID
                              INNER JOIN Users U  WITH (NOLOCK) ON AL.UserID = U.UserID
                              LEFT JOIN TwoStepCompany TC  WITH (NOLOCK) ON TC.CompanyID = AL.CompanyID
                              WHERE 1=1 ");

            if (!string.IsNullOrEmpty(clientName))
            {
                sQuery.AppendLine(" AND C.ClientName = @ClientName");
            }
            if (!string.IsNullOrEmpty(clientNumber))
            {
                sQuery.AppendLine(" AND C.IntegrationID = @ClientNumber");
            }
            if (!string.IsNullOrEmpty(discountName))
            {
                sQuery.AppendLine(" AND D.DiscountName = @DiscountName");
            }
            if (!string.IsNullOrEmpty(userName))
            {
                sQuery.AppendLine(" AND U.UserName = @UserName");
            }
            if (!string.IsNullOrEmpty(startDate))
            {
                sQuery.AppendLine(" AND AL.Timestamp >= @StartDate");
            }
            if (!string.IsNullOrEmpty(endDate))
            {
                sQuery.AppendLine(" AND AL.Timestamp <= @EndDate");
            }
            sQuery.AppendLine(" ORDER BY AL.ID DESC ");

            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                using (var command = new SqlCommand(sQuery.ToString(), conn))
                {
                    conn.Open();
                    command.CommandType = CommandType.Text;
                    if (!string.IsNullOrEmpty(clientName))
                    {
                        command.Parameters.AddWithValue("@ClientName", clientName);
                    }
                    if (!string.IsNullOrEmpty(clientNumber))
                    {
                        command.Parameters.AddWithValue("@ClientNumber", clientNumber);
                    }
                    if (!string.IsNullOrEmpty(discountName))
                    {
                        command.Parameters.AddWithValue("@DiscountName", discountName);
                    }
                    if (!string.IsNullOrEmpty(userName))
                    {
                        command.Parameters.AddWithValue("@UserName", userName);
                    }
                    if (!string.IsNullOrEmpty(startDate))
                    {
                        command.Parameters.AddWithValue("@StartDate", startDate);
                    }
                    if (!string.IsNullOrEmpty(endDate))
                    {
                        command.Parameters.AddWithValue("@EndDate", endDate);
                    }
                    SqlDataAdapter da = new SqlDataAdapter(command);
                    da.Fill(ds);
                    return ds.Tables[0];
                }
            }
        }

        #endregion

        #region Discounst 
        /// <summary>
        /// Inserts the discount when its ID is Guid.Empty and updates it otherwise. It then creates
        /// or updates its CNR.AdditionalDiscountFields row on the same connection. When
        /// syncDiscountsAndChargesDataToERP is true, a POST message is queued afterwards on a new
        /// connection, once the first one has closed.
        /// </summary>
        public static void SaveDiscount(Discount discount, string brabeRenConnectionString, bool syncDiscountsAndChargesDataToERP)
        {
            string sUpdate = @"UPDATE Discounts
                                SET DiscountName = @DiscountName,Description=@Description
                                WHERE DiscountID=@DiscountID";
            // New Discount
            if (discount.DiscountID == Guid.Empty)
            {
                sUpdate = @" INSERT INTO Discounts(DiscountID, DiscountName, Description)
                                    VALUES(@DiscountID, @DiscountName, @Description)";
                // The new ID is assigned before any SQL runs. That way the insert, the
                // additional-fields row and the queued message all use the same value, and the
                // caller's Discount object carries it afterwards.
                discount.DiscountID = Guid.NewGuid();
            }
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (var command = new SqlCommand(sUpdate, conn))
                {
                    command.Parameters.AddWithValue("@DiscountID", discount.DiscountID);
                    command.Parameters.AddWithValue("@DiscountName", discount.DiscountName);
                    command.Parameters.AddWithValue("@Description", discount.Description);
                    command.ExecuteNonQuery();
                }
                // save additional discount fields
                SaveDiscountAdditionalFields(discount.DiscountID, discount.BackOffice, discount.PriceMethod, conn);
            }
            if (syncDiscountsAndChargesDataToERP)
            {
                SendPostDiscountMessage(discount, brabeRenConnectionString);
            }
        }

        /// <summary>
        /// Creates or updates one row of extra discount fields through a DataAdapter. It selects
        /// the existing row by DiscountID, and SqlCommandBuilder derives the INSERT or UPDATE that
        /// da.Update runs. hasRows is true when no row was found, and in that case a new row is
        /// built and added. If a row already exists, its first row is changed in place. PriceMethod
        /// is stored as its integer value.
        /// </summary>
        private static void SaveDiscountAdditionalFields(Guid DiscountID, string BackOffice, PriceMethods PriceMethod, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT * FROM CNR.AdditionalDiscountFields WHERE DiscountID = @DiscountID ", conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@DiscountID", DiscountID);
                DataSet ds = new DataSet();
                DataRow dr = null;
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                SqlCommandBuilder cmdBuilder = new SqlCommandBuilder(da);
                da.Fill(ds, "Discounts");
                bool hasRows = ds.Tables[0].Rows.Count == 0;
                if (hasRows)
                {
                    dr = ds.Tables[0].NewRow();
                }
                else
                {
                    dr = ds.Tables[0].Rows[0];
                }
                dr["DiscountID"] = DiscountID;
                dr["BackOffice"] = BackOffice;
                dr["PriceMethod"] = (int)PriceMethod;
                if (hasRows)
                {
                    ds.Tables[0].Rows.Add(dr);
                }
                da.Update(ds, "Discounts");
            }
        }

        /// <summary>
        /// Deletes a discount with the DeleteDiscount stored procedure and then removes its
        /// additional fields row. When sync is on, it also queues a DELETE message whose path ends
        /// with the discount ID and whose MethodData is NULL. All of this runs in order on one
        /// connection.
        /// </summary>
        public static void DeleteDiscount(Guid discountID, string brabeRenConnectionString, bool syncDiscountsAndChargesDataToERP)
        {
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (var cmd = new SqlCommand("DeleteDiscount", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@DiscountID", discountID);
                    cmd.ExecuteNonQuery();

                }

                // Delete Additional Discount Fields
                using (var command = new SqlCommand(@"DELETE FROM CNR.AdditionalDiscountFields WHERE DiscountID = @DiscountID", conn))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.AddWithValue("@DiscountID", discountID);
                    command.ExecuteNonQuery();
                }
                if (syncDiscountsAndChargesDataToERP)
                {
                    // Send Delete API Message
                    using (var command = new SqlCommand(@"INSERT INTO ApiMessageQueue (FirstQueuedTime, KeyType, KeyValue, Path, ApiMethod, MethodData, TargetType) VALUES (GETUTCDATE(), @KeyType, @KeyValue, @Path, @ApiMethod, @MethodData, @TargetType)", conn))
                    {
                        command.Parameters.AddWithValue("@KeyType", SeparationMode.ApiMessageKeyType.Discount);
                        command.Parameters.AddWithValue("@KeyValue", discountID.ToString());
                        command.Parameters.AddWithValue("@Path", "fenmero/v1/discount/" + discountID.ToString());
                        command.Parameters.AddWithValue("@ApiMethod", "DELETE");
                        command.Parameters.AddWithValue("@MethodData", DBNull.Value);
                        command.Parameters.AddWithValue("@TargetType", SeparationMode.APIMessageAPITargetPathType.WTSAPI);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Queues a POST message on its own connection. The body is indented JSON with the
        /// discount's DiscountID, Description and DiscountName; the property names are taken from
        /// the anonymous type's members. The discount must already have its final ID, which
        /// SaveDiscount assigns before calling this.
        /// </summary>
        private static void SendPostDiscountMessage(Discount discount, string brabeRenConnectionString)
        {
            string sInsertStatement = @"INSERT INTO ApiMessageQueue (FirstQueuedTime, KeyType, KeyValue, Path, ApiMethod, MethodData, TargetType) VALUES (GETUTCDATE(), @KeyType, @KeyValue, @Path, @ApiMethod, @MethodData, @TargetType)";
            using (var conn = new SqlConnection(brabeRenConnectionString))
            {
                conn.Open();
                using (var command = new SqlCommand(sInsertStatement, conn))
                {
                    command.Parameters.AddWithValue("@KeyType", SeparationMode.ApiMessageKeyType.Discount);
                    command.Parameters.AddWithValue("@KeyValue", discount.DiscountID);
                    command.Parameters.AddWithValue("@Path", "fenmero/v1/discount");
                    command.Parameters.AddWithValue("@ApiMethod", "POST");
                    command.Parameters.AddWithValue("@TargetType", SeparationMode.APIMessageAPITargetPathType.WTSAPI);
                    // Build MethodData on the fly
                    string sMethodData = JsonConvert.SerializeObject(new { discount.DiscountID, discount.Description, discount.DiscountName },
                        new JsonSerializerSettings { Formatting = Formatting.Indented });
                    command.Parameters.AddWithValue("@MethodData", sMethodData);
                    command.ExecuteNonQuery();
                }
            }
        }
        #endregion

        #region Recalculate Queue
        /// <summary>
        /// Adds a recalculation entry with Open status and the server's current time on the
        /// caller's open connection. ServerProcessingLockID is set to int.MaxValue as a literal. ID
        /// must be unique if the table enforces a key on it.
        /// </summary>
        public static void InsertIntoProcessQueue(Guid ID, Guid QuoteID, SqlConnection conn)
        {
            using (var command = new SqlCommand(@"  INSERT INTO ProcessQueue
                                    (ID, Status, recvDate, QuoteID,ServerProcessingLockID)
                                 VALUES (@ID, @Status, GetDate(),  @QuoteID, 2147483647)", conn))
            {
                command.Parameters.AddWithValue("@ID", ID);
                command.Parameters.AddWithValue("@Status", (int)AlveVioFollowerServiceHelper.ProcessStatus.Open);
                command.Parameters.AddWithValue("@QuoteID", QuoteID);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Removes a queue entry by ID on the caller's open connection. If no row matches, nothing
        /// happens.
        /// </summary>
        public static void DeleteProcessQueue(Guid ID, SqlConnection conn)
        {
            using (var command = new SqlCommand(@" DELETE FROM ProcessQueue WHERE ID=@ID", conn))
            {
                command.Parameters.AddWithValue("@ID", ID);
                command.ExecuteNonQuery();
            }
        }
        #endregion

    }
}
