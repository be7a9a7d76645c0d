/*
 * Static SQL Server helpers for discount data. The import methods take an open connection from the
 * caller and leave it open. They delete effective-date rows and record one audit entry per deleted
 * row. They also look up effective-date rows and client/discount links for a list of
 * client/discount pairs: the list is split into batches of 500, each batch runs as one
 * parameterized query, and every batch appends its rows to one shared result list. The remaining
 * readers open and close their own connection from a connection string and return discounts,
 * preset discounts or a client's companies.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace GarbeLia
{
    public partial class CustomRemoteDataAccess
    {
        #region Delete Discount Efftive Date for Import


        /// <summary>
        /// Deletes in one statement every row whose ClientID, DiscountID and exact StartDate match
        /// any item, then saves the matching audit entries on the same connection. An empty list
        /// sends no command and saves no audit entries.
        /// </summary>
        public static void DeleteClientDiscountEffectiveDatesForImport(Guid userID, List<PrineDex.ImportDiscount> datesToDelete, SqlConnection conn)
        {
            if (datesToDelete.Count > 0)
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                // The always-false 1=0 base lets each item be added as the same " OR (...)" term,
                // with no special case for the first one.
                string whereClase = "DELETE FROM ClientDiscountEffectiveDates WHERE 1=0 ";
                sb.AppendLine(whereClase);
                using (SqlCommand cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    cmd.CommandType = System.Data.CommandType.Text;
                    List<PrineDex.DiscountEditorAuditLog> daeList = new List<PrineDex.DiscountEditorAuditLog>();
                    for (int i = 0; i < datesToDelete.Count; i++)
                    {
                        PrineDex.ImportDiscount disc = datesToDelete[i];
                        // StartDate is written with the invariant culture down to milliseconds, so
                        // the literal does not depend on the thread culture and matches the stored
                        // value to the millisecond.
                        sb.AppendLine(string.Format(" OR ( ClientID ='{0}' AND DiscountID = '{1}' AND StartDate='{2}')", disc.ClientID, disc.DiscountID, disc.StartDate.ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture)));

                        // The description holds the value rounded to four places away from zero,
                        // the start date as M/dd/yyyy, and the end date or an empty string when
                        // EndDate is DateTime.MaxValue. For example, a Value of 0.12345 is shown
                        // as 0.1235.
                        PrineDex.DiscountEditorAuditLog dae = new PrineDex.DiscountEditorAuditLog()
                        { Action = PrineDex.AuditLogStatus.Delete, UserID = userID, ClientID = disc.ClientID, DiscountID = disc.DiscountID, Description = string.Format("Record Deleted, {0}: {1} - {2}", Math.Round(disc.Value, 4, MidpointRounding.AwayFromZero).ToString(), disc.StartDate.ToString("M/dd/yyyy"), (disc.EndDate == DateTime.MaxValue ? "" : disc.EndDate.ToString("M/dd/yyyy"))) };
                        daeList.Add(dae);
                    }

                    cmd.CommandText = sb.ToString();
                    // The delete runs before the audit save, so if it throws, no audit entries are
                    // written.
                    cmd.ExecuteNonQuery();
                    SaveDiscountEditorAuditLogs(daeList, conn);
                }
            }
        }
        #endregion

        #region Get Imported discount from DiscountEffectiveDates


        /// <summary>
        /// Gathers pairs into batches of 500 and sends each batch to the private overload, which
        /// appends to Container. count is the 1-based position of the current pair, so the last
        /// pair flushes whatever batch is left. For example, 1203 pairs give queries of 500, 500
        /// and 203. An empty input runs no query and returns an empty list.
        /// </summary>
        public static List<PrineDex.ImportDiscount> GetImportDiscounts(List<PrineDex.ClientIDAndDiscountIDPair> ClinetIDsAndDiscountIDs, SqlConnection conn)
        {
            List<PrineDex.ImportDiscount> Container = new List<PrineDex.ImportDiscount>();

            List<PrineDex.ClientIDAndDiscountIDPair> tempList = new List<PrineDex.ClientIDAndDiscountIDPair>();
            int count = 1;
            foreach (PrineDex.ClientIDAndDiscountIDPair pair in ClinetIDsAndDiscountIDs)
            {
                tempList.Add(pair);
                // When the total is an exact multiple of 500, both tests are true on the last pair
                // and the batch is flushed once, so no empty batch is sent.
                if ((tempList.Count == 500) || (count == ClinetIDsAndDiscountIDs.Count))
                {
                    GetImportDiscounts(Container, tempList, conn);
                    tempList.Clear();
                }

                count++;
            }

            return Container;

        }

        /// <summary>
        /// Builds one SELECT with an OR term per pair, each using its own numbered parameters. The
        /// second loop binds the values in the same index order so the names line up. A batch of
        /// 500 pairs uses 1000 parameters. Rows are appended without removing duplicates.
        /// </summary>
        private static void GetImportDiscounts(List<PrineDex.ImportDiscount> Container, List<PrineDex.ClientIDAndDiscountIDPair> ClinetIDsAndDiscountIDs, SqlConnection conn)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // NOLOCK reads without taking shared locks, so the results may include uncommitted
            // changes.
            string whereClause = @" SELECT ClientID, DiscountID, StartDate, EndDate,Value
                                   FROM ClientDiscountEffectiveDates WITH (NOLOCK)
                                   WHERE 1 = 0 ";
            sb.AppendLine(whereClause);
            int index = 0;
            foreach (PrineDex.ClientIDAndDiscountIDPair pair in ClinetIDsAndDiscountIDs)
            {
                sb.AppendLine(string.Format(" OR ( ClientID = @ClientID{0} AND DiscountID = @DiscountID{0})", index));
                index++;
            }

            using (SqlCommand cmd = new SqlCommand(sb.ToString(), conn))
            {
                // Reset so that the bound parameter names match the ones written into the command
                // text.
                index = 0;
                foreach (PrineDex.ClientIDAndDiscountIDPair pair in ClinetIDsAndDiscountIDs)
                {
                    cmd.Parameters.Add("@ClientID" + index, System.Data.SqlDbType.UniqueIdentifier).Value = pair.ClientID;
                    cmd.Parameters.Add("@DiscountID" + index, System.Data.SqlDbType.UniqueIdentifier).Value = pair.DiscountID;
                    index++;
                }

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        PrineDex.ImportDiscount tempDiscount = new PrineDex.ImportDiscount();
                        tempDiscount.ClientID = Guid.Parse(reader["ClientID"].ToString());
                        tempDiscount.DiscountID = Guid.Parse(reader["DiscountID"].ToString());
                        tempDiscount.StartDate = Convert.ToDateTime(reader["StartDate"]);
                        // A NULL EndDate leaves EndDate at whatever the new ImportDiscount already
                        // holds.
                        if (reader["EndDate"] != DBNull.Value) { tempDiscount.EndDate = Convert.ToDateTime(reader["EndDate"]); }
                        // Both NULL and an empty string value become 0.
                        if ((reader["Value"] != DBNull.Value) && (!string.IsNullOrEmpty(reader["Value"].ToString())))
                        {
                            // This uses Math.Round's default midpoint rule (to even), unlike the
                            // away-from-zero rounding in the delete description. For example,
                            // 1.23445 becomes 1.2344 here.
                            tempDiscount.Value = Math.Round(Convert.ToDecimal(reader["Value"]), 4);
                        }
                        else
                        {
                            tempDiscount.Value = 0;
                        }

                        Container.Add(tempDiscount);
                    }
                }
            }
        }

        #endregion

        #region Get Discounts2Clients


        /// <summary>
        /// Uses the same 500-pair batching as GetImportDiscounts. It returns only the input pairs
        /// that have a row in Discounts2Clients, so a caller can tell which links exist.
        /// </summary>
        public static List<PrineDex.ClientIDAndDiscountIDPair> GetDiscounts2Clients(List<PrineDex.ClientIDAndDiscountIDPair> ClinetIDsAndDiscountIDs, SqlConnection conn)
        {
            List<PrineDex.ClientIDAndDiscountIDPair> Container = new List<PrineDex.ClientIDAndDiscountIDPair>();

            List<PrineDex.ClientIDAndDiscountIDPair> tempList = new List<PrineDex.ClientIDAndDiscountIDPair>();
            int count = 1;
            foreach (PrineDex.ClientIDAndDiscountIDPair pair in ClinetIDsAndDiscountIDs)
            {
                tempList.Add(pair);
                if ((tempList.Count == 500) || (count == ClinetIDsAndDiscountIDs.Count))
                {
                    GetDiscounts2Clients(Container, tempList, conn);
                    tempList.Clear();
                }

                count++;
            }

            return Container;
        }

        /// <summary>
        /// One query per batch, with an OR term and a numbered parameter pair for each input pair.
        /// Every returned row becomes a new pair in Container.
        /// </summary>
        private static void GetDiscounts2Clients(List<PrineDex.ClientIDAndDiscountIDPair> Container, List<PrineDex.ClientIDAndDiscountIDPair> ClinetIDsAndDiscountIDs, SqlConnection conn)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            string whereClause = " SELECT ClientID,DiscountID FROM Discounts2Clients WITH (NOLOCK) WHERE 1 = 0 ";

            sb.AppendLine(whereClause);
            int index = 0;
            foreach (PrineDex.ClientIDAndDiscountIDPair pair in ClinetIDsAndDiscountIDs)
            {
                sb.AppendLine(string.Format(" OR ( ClientID = @ClientID{0} AND DiscountID = @DiscountID{0})", index));
                index++;
            }

            using (SqlCommand cmd = new SqlCommand(sb.ToString(), conn))
            {
                index = 0;
                foreach (PrineDex.ClientIDAndDiscountIDPair pair in ClinetIDsAndDiscountIDs)
                {
                    cmd.Parameters.Add("@ClientID" + index, System.Data.SqlDbType.UniqueIdentifier).Value = pair.ClientID;
                    cmd.Parameters.Add("@DiscountID" + index, System.Data.SqlDbType.UniqueIdentifier).Value = pair.DiscountID;
                    index++;
                }

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        Container.Add(new PrineDex.ClientIDAndDiscountIDPair(Guid.Parse(reader["ClientID"].ToString()), Guid.Parse(reader["DiscountID"].ToString())));
                    }
                }
            }

        }
        #endregion

        /// <summary>
        /// Runs the given text as-is on the caller's open connection. The affected-row count is
        /// discarded.
        /// </summary>
        public static void RunSQLInsertAndUpdateCommand(string command, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand(command, conn))
            {
                cmd.ExecuteNonQuery();
            }
        }

        #region CPUpdate_Prep
        /// <summary>
        /// Gets a List of the Discounts within the Center Point Database.
        /// </summary>
        public static PrineDex.DiscountList GetAllDiscounts(string connectionString) {

            PrineDex.DiscountList discounts = new PrineDex.DiscountList();

            // This method owns its connection. The finally block closes the reader and the
            // connection even if reading throws.
            SqlConnection conn = new SqlConnection(connectionString);
            conn.Open();
            SqlDataReader reader = null;
            try {
                // The LEFT JOIN keeps discounts that have no AdditionalDiscountFields row. For
                // those, BackOffice and PriceMethod come back NULL and are handled below. Results
                // are sorted by DiscountName.
                SqlCommand cmd = new SqlCommand("SELECT D.DiscountID, D.DiscountName, D.Description,AD.BackOffice, AD.PriceMethod FROM Discounts D\r\n                                LEFT JOIN CNR.AdditionalDiscountFields AD ON D.DiscountID = AD.DiscountID\r\n                                ORDER BY DiscountName", conn);


                reader = cmd.ExecuteReader();

                while (reader.Read()) {
                    PrineDex.Discount temp = new PrineDex.Discount();

                    temp.DiscountID = reader.GetGuid(0);
                    temp.DiscountName = reader.GetString(1);
                    if (reader.IsDBNull(2)) {
                        temp.Description = string.Empty;
                    } else {
                        temp.Description = reader.GetString(2);
                    }
                    if (reader.IsDBNull(3)) {
                        temp.BackOffice = string.Empty;
                    } else {
                        temp.BackOffice = reader.GetString(3);
                    }

                    if (reader.IsDBNull(4)) {
                        // A NULL, including the case of no joined row, maps to PriceMethods.None.
                        temp.PriceMethod = PrineDex.PriceMethods.None;
                    } else {
                        // The stored integer is cast straight to the enum, so numbers without a
                        // named member pass through unchanged.
                        temp.PriceMethod = (PrineDex.PriceMethods)reader.GetInt32(4);
                    }

                    //this adds Discount object to the discount list
                    discounts.Add(temp);
                }
            } finally {
                if (reader != null) {
                    reader.Close();
                }

                conn.Close();
            }

            return discounts;
        }

        /// <summary>
        /// Gets a List of the Preset Discounts within the Center Point Database.
        /// </summary>
        public static TormeVex.PresetDiscountList GetAllPresetDiscounts(string connectionString) {

            TormeVex.PresetDiscountList discounts = new TormeVex.PresetDiscountList();

            string queryString = @"SELECT * FROM PresetDiscounts ORDER BY PresetName";

            using (SqlConnection conn = new SqlConnection(connectionString)) {

                using (SqlCommand cmd = new SqlCommand(queryString, conn)) {
                    conn.Open();
                    cmd.CommandType = System.Data.CommandType.Text;
                    // The adapter fills a fresh DataSet with a single table named PresetDiscounts,
                    // which is why Tables[0] is used below.
                    SqlDataAdapter sda = new SqlDataAdapter(cmd);
                    System.Data.DataSet ds = new System.Data.DataSet();
                    sda.Fill(ds, "PresetDiscounts");
                    if (ds.Tables[0].Rows.Count > 0) {
                        foreach (System.Data.DataRow dr in ds.Tables[0].Rows) {
                            TormeVex.PresetDiscount tempPresetDiscount = new TormeVex.PresetDiscount();
                            //Build the Preset Discount
                            if (dr["PresetDiscountID"] != DBNull.Value) { tempPresetDiscount.PresetDiscountID = (Guid)dr["PresetDiscountID"]; }
                            if (dr["PresetName"] != DBNull.Value) { tempPresetDiscount.PresetDiscountName = (string)dr["PresetName"]; }
                            // The value goes through its string form and float.Parse, which uses
                            // the current culture.
                            if (dr["DiscountPercent"] != DBNull.Value) { tempPresetDiscount.DiscountPercent = float.Parse(dr["DiscountPercent"].ToString()); }

                            //this adds TormeVex.PresetDiscount object to the discount list
                            discounts.Add(tempPresetDiscount);
                        }
                    }
                    // Returning inside the using blocks still disposes the command and the
                    // connection.
                    return discounts;
                }
            }
        }

        /// <summary>
        /// Gets a List of the Companys of a client within the Center Point Database.
        /// </summary>
        public static List<PrineDex.Company> GetCompanyList(Guid ClientID, string brabeRenConnectionString) {

            List<PrineDex.Company> Companies = new List<PrineDex.Company>();

            // An empty ClientID skips the query and returns an empty list.
            if (ClientID != Guid.Empty) {
                using (SqlConnection conn = new SqlConnection(brabeRenConnectionString)) {
                    conn.Open();

                    using (SqlCommand command = new SqlCommand(@"SELECT CompanyID, CompanyName, IntegrationID2 FROM TwoStepCompany WHERE ClientID = @ClientID ORDER BY CompanyName", conn)) {
                        SqlParameter p = new SqlParameter("@ClientID", System.Data.SqlDbType.UniqueIdentifier);
                        p.Value = ClientID;
                        command.Parameters.Add(p);

                        command.CommandType = System.Data.CommandType.Text;

                        using (SqlDataReader reader = command.ExecuteReader()) {
                            while (reader.Read()) {
                                PrineDex.Company tempCompany = new PrineDex.Company();
                                tempCompany.CompanyID = (Guid)reader["CompanyID"];
                                tempCompany.CompanyName = (string)reader["CompanyName"];
                                // A NULL IntegrationID2 becomes an empty string. CompanyID and
                                // CompanyName are cast directly.
                                tempCompany.IntegrationID2 = (reader["IntegrationID2"] == DBNull.Value) ? "" : (string)reader["IntegrationID2"];
                                Companies.Add(tempCompany);
                            }
                        }
                    }
                }
            }

            return Companies;
        }
        #endregion

        
    }
}
