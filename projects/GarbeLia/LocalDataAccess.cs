/*
 * Loads the discounts that apply to one client at one company on a given date, with their names
 * and current percentages. GetDiscountsForClientCompany opens a SQLite file and reads the base
 * rows from CNR.Discounts2Clients. It then fills in names from a second database named in the
 * configuration. Next it applies any client effective-date overrides, and finally replaces values
 * with preset discount percentages fetched through StandardLocalDataAccess. AppConfig is shared
 * state: the SQLite connection setup writes it, and the name lookup reads it, so that setup must
 * run first.
 */
using TormeVex;
using ZALDETIA.LocalDataAccess;
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.IO;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Data.Common;
using System.Data.SQLite;
using ZALDETIA.ApplicationObject;
using PrineDex;
using ZALDETIA.ApplicationConfiguration;
using LorriTro;
using Brands = TormeVex.Brands;
using TerminalServer = TormeVex.TerminalServer;

namespace GarbeLia
{
    public class LocalDataAccess
    {

        #region Properties

        /// <summary>
        /// Used only when a discount ends up linked to a preset, so it must be set before
        /// GetDiscountsForClientCompany runs for such clients.
        /// </summary>
        public clsDataAccess StandardLocalDataAccess { get; set; }

        /// <summary>
        /// Written as a side effect of opening the SQLite connection rather than by the
        /// constructor, and read later by GetDiscountName.
        /// </summary>
        public clsApplicationConfiguration AppConfig { get; set; }

        #endregion

        public LocalDataAccess()
        {
        }

        #region Connections

        /// <summary>
        /// Returns an already opened connection that the caller owns and must dispose; it also
        /// stores appConfig in AppConfig for later steps.
        /// </summary>
        private SQLiteConnection CreateBraberen2ConnectionString(clsApplicationConfiguration appConfig)
        {
            AppConfig = appConfig;

            string temp;
            var customConfig = new LorriTro.LorriTro(appConfig.CustomXML);
            // Both conditions must hold to use the shared terminal server directory; otherwise the
            // file is looked up relative to the process working directory, which need not be the
            // executable's folder.
            if (appConfig.UseSharedAppFolderForTerminalServices && TerminalServer.TerminalServer.IsTerminalSession())
            {
                temp = Path.Combine(appConfig.TerminalServerDatabaseDirectory, customConfig.ParadigmMasterDatabaseName);
            }
            else
            {
                temp = Path.Combine(Environment.CurrentDirectory, customConfig.ParadigmMasterDatabaseName);
            }
            SQLiteConnection formConnection = new SQLiteConnection(Brands.BrandsHelper.GetSQLiteConnectionFromDatabaseLocation(temp, customConfig.ParadigmMasterDatabasePassword), true);
            formConnection.Open();
            return formConnection;
        }

        #endregion

        #region Discounts

        /// <summary>
        /// Result holds one ClientCompanyDiscountInfo per Discounts2Clients row; an empty list
        /// comes back when the client has none, and the follow-up lookups are then skipped.
        /// </summary>
        public DiscountInfoList GetDiscountsForClientCompany(Guid clientID, Guid companyID, DateTime effectiveDate, clsApplicationConfiguration appConfig)
        {
            var discountsForClient = new DiscountInfoList();
            // Maps a discount ID to its preset discount ID; later steps may overwrite, add or
            // remove entries here before preset values are applied.
            var presetDiscountMapping = new Dictionary<Guid, Guid>();
            // Collects the join keys used to find effective-date rows, which are keyed by
            // ClientCompanyDiscountID rather than DiscountID.
            var clientCompanyDiscountIDs = new List<Guid>();

            string sqlFormat = @"SELECT DiscountID, DiscountPercent, PresetDiscountID, ClientCompanyDiscountID FROM CNR.Discounts2Clients WHERE ((ClientID=@ClientID AND CompanyID=@CompanyID))";
             
            using (var localConnection = CreateBraberen2ConnectionString(appConfig))
            {

                using (var cmd = new SQLiteCommand(sqlFormat, localConnection))
                {
                    cmd.CommandType = CommandType.Text;
                    // IDs are bound as their string form, matching how the GUIDs are compared in
                    // the SQLite table.
                    cmd.Parameters.Add(new SQLiteParameter("@ClientID", clientID.ToString()));
                    cmd.Parameters.Add(new SQLiteParameter("@CompanyID", companyID.ToString()));

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Applying any Discounts a client has for a specific company
                            var discount = new PrineDex.ClientCompanyDiscountInfo();
                            discount.ID = new Guid(reader["DiscountID"].ToString());
                            // The percentage is parsed from its text form, so Convert.ToSingle
                            // applies the current culture's number format.
                            discount.Value = Convert.ToSingle(reader["DiscountPercent"].ToString());
                            discount.Source = DiscountInfo.DiscountSourceEnum.Client;

                            // store a mapping
                            if (reader["PresetDiscountID"] != DBNull.Value)
                            {
                                // Dictionary.Add throws if the same DiscountID appears on two rows
                                // that both carry a preset.
                                presetDiscountMapping.Add(discount.ID, new Guid(reader["PresetDiscountID"].ToString()));
                            }

                            // store joins
                            clientCompanyDiscountIDs.Add(new Guid(reader["ClientCompanyDiscountID"].ToString()));

                            discountsForClient.Add(discount);
                        }
                    }
                }

                // The later steps build IN lists from these IDs, so they run only when at least
                // one row was read.
                if (discountsForClient.Count > 0)
                {
                    // Find name for the discount(s)
                    GetDiscountName(discountsForClient);

                    // Get updates
                    var effectiveDates = GetEffectiveDatesForClientDiscountIds(effectiveDate, clientID, clientCompanyDiscountIDs,
                        localConnection);
                    // Runs while localConnection is still open, because the effective-date query
                    // reuses it.
                    ModifyDiscountValuesOnEffectiveDate(discountsForClient, effectiveDates, presetDiscountMapping, effectiveDate,
                        localConnection);
                }
            }
            return discountsForClient;
        }

        /// <summary>
        /// Caller must pass a non-empty list: the trailing-comma trim below calls Substring with
        /// length minus one, which throws on an empty builder.
        /// </summary>
        private void GetDiscountName(DiscountInfoList discountsForClient)
        {
            var delimDiscountIds = new StringBuilder();
            foreach (DiscountInfo discount in discountsForClient)
            {
                // Builds a quoted, comma-separated list, e.g. 'a1…','b2…', that is spliced into
                // the IN clause as text.
                delimDiscountIds.Append("'" + discount.ID.ToString() + "'");
                delimDiscountIds.Append(",");
            }

            string findDiscountNamesSqlFormat = @"SELECT DiscountName, DiscountID from Discounts WHERE DiscountID IN (@DiscountIds) ";
            findDiscountNamesSqlFormat = findDiscountNamesSqlFormat.Replace("@DiscountIds",
                delimDiscountIds.ToString().Substring(0,
                    delimDiscountIds.ToString().Length - ",".Length));

            // Names come from the database named by AppConfig.LocalBrabeRenDatabase, not from
            // the SQLite file opened for Discounts2Clients. AppConfig is set when that connection
            // is created, so this must run after CreateBraberen2ConnectionString.
            var providerType = DBFactory.GetDataProviderType(AppConfig.LocalBrabeRenDatabase);

            using (var localConnection = DBFactory.GetConnection(providerType,
                DBFactory.GetConnectionString(providerType, AppConfig.LocalBrabeRenDatabase,
                    DBFactory.GetPassword(providerType, AppConfig.LocalBrabeRenDatabase))))
            {
                localConnection.Open();

                using (var cmd = DBFactory.GetCommand(providerType, findDiscountNamesSqlFormat, localConnection))
                {
                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var discountID = new Guid(reader["DiscountID"].ToString());

                            // Each returned row is matched against every discount, so a DiscountID
                            // listed more than once in the input gets the same name on each entry;
                            // discounts with no matching row keep their existing Name.
                            foreach (DiscountInfo discount in discountsForClient)
                            {
                                if (discount.ID == discountID)
                                {
                                    discount.Name = reader["DiscountName"].ToString();
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Query the client to get value of discount based on discounts effective dates
        /// </summary>
        private Dictionary<Guid, ClientDiscountEffectiveDate> GetEffectiveDatesForClientDiscountIds(DateTime effectiveDate, Guid clientId,
            List<Guid> clientCompanyDiscountIDs, SQLiteConnection localConnection)
        {
            // Keyed by DiscountID, not by the ClientCompanyDiscountID used to filter, so lookups
            // later match discount.ID.
            var effectiveDates = new Dictionary<Guid, ClientDiscountEffectiveDate>();

            // With no join keys, an empty dictionary is returned without querying, which also
            // keeps the IN list from being empty.
            if (clientCompanyDiscountIDs.Count > 0)
            {

                // The date test is inclusive on both ends: a row with StartDate 2024-01-01 and
                // EndDate 2024-01-31 matches an effective date of 2024-01-31. A NULL EndDate is
                // open-ended, so such rows match any effective date on or after StartDate.
                var sqlFormat = @"SELECT DiscountID, Value, CNR.DiscountEffectiveDate.PresetDiscountID, StartDate, EndDate
                                FROM CNR.DiscountEffectiveDate
                                INNER JOIN CNR.Discounts2Clients ON CNR.DiscountEffectiveDate.ClientCompanyDiscountID = CNR.Discounts2Clients.ClientCompanyDiscountID
                                WHERE NOT StartDate > @EffectiveDate
                                AND (EndDate IS NULL OR NOT EndDate < @EffectiveDate)
                                AND CNR.DiscountEffectiveDate.ClientCompanyDiscountID IN (@DiscountIds)";

                var delimDiscountIds = new StringBuilder();
                foreach (var discountId in clientCompanyDiscountIDs)
                {
                    delimDiscountIds.Append("'" + discountId.ToString() + "'");
                    delimDiscountIds.Append(",");
                }
                // Same quoted-list splice as in GetDiscountName, trimming the final comma.
                sqlFormat = sqlFormat.Replace("@DiscountIds",
                delimDiscountIds.ToString().Substring(0, delimDiscountIds.ToString().Length - ",".Length));

                using (var command = new SQLiteCommand(sqlFormat, localConnection))
                {
                    var paramClintId = new SQLiteParameter("ClientId", clientId);
                    var paramDate = new SQLiteParameter("EffectiveDate", effectiveDate);
                    command.Parameters.Add(paramClintId);
                    command.Parameters.Add(paramDate);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var clientDiscountEffectiveDate = new ClientDiscountEffectiveDate();

                            clientDiscountEffectiveDate.DiscountID = new Guid(reader[0].ToString());
                            clientDiscountEffectiveDate.ClientID = clientId;
                            // Value is converted from the column directly, unlike the base
                            // percentage, which is parsed from text.
                            clientDiscountEffectiveDate.Percent = Convert.ToSingle(reader[1]);
                            // A NULL preset leaves PresetDiscountID at its default, which
                            // ModifyDiscountValuesOnEffectiveDate reads as no preset.
                            if (reader[2] != DBNull.Value)
                            {
                                clientDiscountEffectiveDate.PresetDiscountID = new Guid(reader[2].ToString());
                            }
                            clientDiscountEffectiveDate.StartDate = Convert.ToDateTime(reader[3]);
                            if (reader[4] != DBNull.Value)
                            {
                                clientDiscountEffectiveDate.EndDate = Convert.ToDateTime(reader[4]);
                            }

                            // If two matching effective-date rows share a DiscountID, for example
                            // overlapping date ranges, Add throws ArgumentException.
                            effectiveDates.Add(clientDiscountEffectiveDate.DiscountID, clientDiscountEffectiveDate);
                        }
                    }
                }
            }

            return effectiveDates;
        }

        /// <summary>
        /// Applies overrides in two passes: effective-date percentages first, then preset
        /// percentages on top. For example, a base value of 10 with an effective row of 12 becomes
        /// 12; if that row names preset P and P resolves to 15, the final value is 15.
        /// </summary>
        private void ModifyDiscountValuesOnEffectiveDate(DiscountInfoList discounts,
           Dictionary<Guid, ClientDiscountEffectiveDate> discountsEffectiveDates, Dictionary<Guid, Guid> discountsWithPresets,
            DateTime effectiveDate, SQLiteConnection localConnection)
        {
            // The cast requires every element to be a ClientCompanyDiscountInfo;
            // GetDiscountsForClientCompany only adds that type.
            foreach (ClientCompanyDiscountInfo discount in discounts)
            {
                ClientDiscountEffectiveDate val;
                if (discountsEffectiveDates.TryGetValue(discount.ID, out val))
                {
                    // The effective-date percentage replaces the base value from Discounts2Clients
                    // even if a preset is applied afterwards.
                    discount.Value = val.Percent;
                    discount.HasEffectiveDate = true;

                    // replace the presetId
                    if (val.PresetDiscountID != Guid.Empty)
                    {
                        if (discountsWithPresets.ContainsKey(discount.ID))
                        {
                            discountsWithPresets[discount.ID] = val.PresetDiscountID;
                        }
                        else
                        {
                            discountsWithPresets.Add(discount.ID, val.PresetDiscountID);
                        }
                    }
                    else if (discountsWithPresets.ContainsKey(discount.ID))
                    {
                        discountsWithPresets.Remove(discount.ID);
                    }
                }
            }

            // preset discount?
            if (discountsWithPresets.Count > 0)
            {
                // Several discounts can share one preset, so this list may contain repeated IDs.
                var presetDiscountIds = discountsWithPresets.Values.ToList();
                // Preset effective dates come from the StandardLocalDataAccess connection, not the
                // SQLite connection passed in, which is unused by this step.
                var effectiveDatesPresetDiscounts =
                    StandardLocalDataAccess.GetEffectiveDatesForPresetDiscountIds(effectiveDate,
                        presetDiscountIds, StandardLocalDataAccess.GetDBConnection());

                // Now adjust them
                foreach (DiscountInfo discount in discounts)
                {
                    if (discountsWithPresets.ContainsKey(discount.ID))
                    {
                        var presetId = discountsWithPresets[discount.ID];
                        // A preset with no record for the effective date leaves the discount at
                        // its value from the first pass.
                        if (effectiveDatesPresetDiscounts.ContainsKey(presetId))
                        {
                            discount.Value = effectiveDatesPresetDiscounts[presetId].Percent;
                        }
                    }
                }
            }
        }
        #endregion

    }
}
