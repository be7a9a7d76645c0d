/*
 * Part of the SQL Server data access layer. It reads brand version filtering rules, their change
 * history and centralized product filter rules, and turns the rows into TormeVex model objects.
 * Each public method opens its own connection through GetSqlConnection, runs parameterized text or
 * stored-procedure commands, and maps each reader row by column name. The two private helpers run
 * on a connection the caller passes in. LoadCentralizedProductFilterRuleSetForBrand and
 * LoadCentralizedProductFilterRule fill a rule in several passes on one connection: the main row
 * first, then its client and client-grouping lists.
 */
namespace ZALDETIA.RemoteDataAccessSQL
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Collections.Generic;
    using TormeVex;

    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// This function returns Version filtering rules for a given set of inputs.
        /// </summary>
        private Dictionary<int, VersionFilterRuleList> GetAvailableVersionRulesByClient(VersionType ruleType, Guid clientID, int? brandID, SqlConnection conn)
        {
            // Keyed by BrandID. The query orders rows by BrandID and then BrandVersion descending,
            // so each brand's list is filled with its highest version first.
            Dictionary<int, VersionFilterRuleList> versionRuleLists = new Dictionary<int, VersionFilterRuleList>();
            using (SqlCommand cmd = conn.CreateCommand())
            {
                cmd.CommandType = CommandType.Text;

                // Based on whether simple/inert rules are requested, use Versions table or 
                // not to filter the rules.
                string cmdText;

                // The Catalog branch keeps only rules whose BrandVersion joins to a Versions row
                // whose configurator has ConfiguratorType 0, and only rules with RuleType NULL or
                // 0. The other branch reads the rules table alone, takes only RuleType 1, and
                // returns a NULL VersionID column.
                if (ruleType == VersionType.Catalog)
                {
                    cmdText = "SELECT BV.BrandID, BV.BrandVersion, V.VersionID, MAX(BV.StartDate) as StartDate";
                    cmdText += " FROM BrandVersionFilteringRules BV";
                    cmdText += " INNER JOIN Versions V ON BV.BrandVersion = V.PKVersion";
                    cmdText += " INNER JOIN Configurators C ON C.ConfiguratorID = V.ConfiguratorID AND C.ConfiguratorType = 0";
                    // Style 112 turns both sides into yyyymmdd strings, so only the calendar day
                    // is compared. A rule that starts later today is already active, and one that
                    // ends today is still active. A NULL StartDate or EndDate leaves that side
                    // open.
                    cmdText += " WHERE (BV.StartDate is null OR CONVERT(CHAR(8),BV.StartDate, 112) <= CONVERT(CHAR(8),dbo.GetTodaySmallDate(), 112))";
                    cmdText += " AND (BV.EndDate is null OR CONVERT(CHAR(8),BV.EndDate, 112) >= CONVERT(CHAR(8),dbo.GetTodaySmallDate(), 112))";
                    cmdText += " AND (";
                    // A rule applies to the client in three cases: it is marked AllClients, it is
                    // linked to the client directly, or it is linked to a client grouping that
                    // contains the client.
                    cmdText += "  (AllClients = 1)";
                    cmdText += "  OR BV.RuleID IN (SELECT BVC.RuleID FROM BrandVersionFilterRulesToClients BVC WHERE BVC.ClientID = @ClientID) ";
                    cmdText += "  OR BV.RuleID IN (SELECT BVCP.RuleID FROM BrandVersionFilteringRulesToClientGroupings BVCP JOIN ClientsToClientGroupings CCG ON BVCP.ClientGroupingID = CCG.ClientGroupingID WHERE CCG.ClientID = @ClientID) ";
                    cmdText += ") ";
                    cmdText += " AND (BV.RuleType IS NULL OR BV.RuleType = 0)";

                    if (brandID.HasValue)
                    {
                        // The brand filter and its parameter are added together, so the @BrandID
                        // parameter exists only when the SQL refers to it. Without a brandID,
                        // rules for every brand are returned.
                        cmdText += " AND BV.BrandID = @BrandID";
                        cmd.Parameters.AddWithValue("@BrandID", brandID.Value);
                    }

                    // Grouping by brand and version merges several matching rules for the same
                    // brand version into one row. MAX keeps the latest start date. MAX gives NULL
                    // only when every merged rule has a NULL StartDate.
                    cmdText += " GROUP BY BV.BrandID, BV.BrandVersion, V.VersionID";
                    cmdText += " ORDER BY BrandID, BrandVersion desc";
                }
                else
                {
                    // rule type is inert or simple.
                    cmdText = "SELECT BV.BrandID, BV.BrandVersion, NULL as VersionID, MAX(BV.StartDate) as StartDate";
                    cmdText += " FROM BrandVersionFilteringRules BV";
                    cmdText += " WHERE (BV.StartDate is null OR CONVERT(CHAR(8),BV.StartDate, 112) <= CONVERT(CHAR(8),dbo.GetTodaySmallDate(), 112))";
                    cmdText += " AND (BV.EndDate is null OR CONVERT(CHAR(8),BV.EndDate, 112) >= CONVERT(CHAR(8),dbo.GetTodaySmallDate(), 112))";
                    cmdText += " AND (";
                    cmdText += "  (AllClients = 1)";
                    cmdText += "  OR BV.RuleID IN (SELECT BVC.RuleID FROM BrandVersionFilterRulesToClients BVC WHERE BVC.ClientID = @ClientID) ";
                    cmdText += "  OR BV.RuleID IN (SELECT BVCP.RuleID FROM BrandVersionFilteringRulesToClientGroupings BVCP JOIN ClientsToClientGroupings CCG ON BVCP.ClientGroupingID = CCG.ClientGroupingID WHERE CCG.ClientID = @ClientID) ";
                    cmdText += ") ";
                    cmdText += " AND BV.RuleType = 1";

                    if (brandID.HasValue)
                    {
                        cmdText += " AND BV.BrandID = @BrandID";
                        cmd.Parameters.AddWithValue("@BrandID", brandID.Value);
                    }

                    cmdText += " GROUP BY BV.BrandID, BV.BrandVersion";
                    cmdText += " ORDER BY BrandID, BrandVersion desc";

                }

                // The text is set only after both branches have finished building it. Each branch
                // uses @ClientID twice, and the single parameter added below serves both uses.
                cmd.CommandText = cmdText;


                cmd.Parameters.AddWithValue("@ClientID", clientID);

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        VersionFilterRule versionRule = new VersionFilterRule();
                        versionRule.BrandID = (int)reader["BrandID"];
                        versionRule.BrandVersion = (int)reader["BrandVersion"];

                        if (ruleType == VersionType.Catalog)
                        {
                            // VersionID is read only for Catalog. The other branch selects it as
                            // NULL, and unboxing DBNull to Guid would throw.
                            versionRule.VersionID = (Guid)reader["VersionID"];
                        }

                        if (reader["StartDate"] != DBNull.Value)
                        {
                            versionRule.StartDate = (DateTime)reader["StartDate"];
                        }

                        // RuleType comes from the argument, not from the row, so inert or simple
                        // rules read with RuleType 1 carry the caller's value.
                        versionRule.RuleType = ruleType;

                        VersionFilterRuleList versionFilterRules;
                        // A brand's list is created when its first row arrives. A brand with no
                        // matching rules has no key at all, rather than an empty list.
                        if (!versionRuleLists.TryGetValue(versionRule.BrandID, out versionFilterRules))
                        {
                            versionFilterRules = new VersionFilterRuleList();
                            versionRuleLists.Add(versionRule.BrandID, versionFilterRules);
                        }

                        versionFilterRules.Add(versionRule);
                    }
                }
            }

            return versionRuleLists;
        }

        /// <summary>
        /// GetBrandVersionFilteringRulesByClientIntegrationID
        /// </summary>
        public override Dictionary<Guid, List<VersionFilterRule>> GetBrandVersionFilteringRulesByClientIntegrationID(string IntegrationID, VersionType RuleType)
        {
            // Keyed by ClientID. Several clients can share one IntegrationID, so one call can
            // return several entries. An unknown IntegrationID returns an empty dictionary.
            Dictionary<Guid, List<VersionFilterRule>> versionRuleLists = new Dictionary<Guid, List<VersionFilterRule>>();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("SELECT ClientID FROM Clients WHERE IntegrationID = @IntegrationID", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@IntegrationID", IntegrationID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid clientID = reader.GetGuid(0);
                            // The rules for each client come from GetBrandVersionFilteringRules
                            // and are cast to List<VersionFilterRule>. That cast throws if the
                            // method returns another list type. The indexer replaces an existing
                            // key instead of throwing on a repeated ClientID.
                            versionRuleLists[clientID] = (List<VersionFilterRule>)this.GetBrandVersionFilteringRules(clientID, RuleType);
                        }// while

                        reader.Close();
                    }// using( reader )
                }// using( cmd )
            }// using( conn )

            return versionRuleLists;
        }

        /// <summary>
        /// GetClientByClientIntegrationID
        /// </summary>
        public override List<Guid> GetClientByClientIntegrationID(string IntegrationID)
        {
            // Runs the same lookup as GetBrandVersionFilteringRulesByClientIntegrationID but
            // returns only the IDs, in reader order. A repeated ClientID would be listed twice,
            // and no match gives an empty list.
            List<Guid> ClientList = new List<Guid>();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("SELECT ClientID FROM Clients WHERE IntegrationID = @IntegrationID", conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@IntegrationID", IntegrationID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid clientID = reader.GetGuid(0);
                            ClientList.Add(clientID);
                        }// while

                        reader.Close();
                    }// using( reader )
                }// using( cmd )
            }// using( conn )

            return ClientList;
        }


        /// <summary>
        /// Loads all the Brand Version Filter Rule History from DB for a given BrandID
        /// </summary>
        public override List<VersionRuleHistory> LoadBrandVersionRuleHistory(int BrandID, bool IncludeInactiveRules, VersionType RuleType)
        {
            List<VersionRuleHistory> HistoryList = new List<VersionRuleHistory>();
            // Selects the history rows for one brand and rule type. Rows come back in no set order
            // because the statement has no ORDER BY.
            string statement = @"SELECT A.[HistoryID]
                          ,A.[RuleID]
                          ,A.[BrandID]
                          ,A.[BrandVersion]
                          ,A.[RuleType] 
                          ,A.[Action]
                          ,A.[ModifiedDate]
                          ,A.[UserName]
                          ,A.[DetailDescription]
                      FROM [BrandVersionFilteringRuleHistory] A
                      WHERE A.BrandID=@BrandID AND A.RuleType=@RuleType";

            if (!IncludeInactiveRules)
            {
                // Keeps only history whose rule is active today by calendar day: it starts on or
                // before today and ends on or after today. DATEDIFF with a NULL date gives NULL,
                // which fails the >= test, so rules with a missing StartDate or EndDate are left
                // out here. GetAvailableVersionRulesByClient treats those as open instead.
                statement += " AND EXISTS (SELECT * FROM BrandVersionFilteringRules B WHERE A.[RuleID] = B.[RuleID] AND DATEDIFF(DAY, B.StartDate, GETDATE()) >= 0 AND DATEDIFF(DAY, GETDATE(), B.EndDate) >= 0 AND B.RuleType=@RuleType)";
            }

            using (SqlConnection conn = GetSqlConnection())
            {

                using (SqlCommand cmd = new SqlCommand(statement, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@BrandID", BrandID);
                    // The enum is sent as its integer, so the stored RuleType values must match
                    // the VersionType numbering.
                    cmd.Parameters.AddWithValue("@RuleType", (int)RuleType);
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (reader.Read())
                    {
                        VersionRuleHistory VRHistory = new VersionRuleHistory();
                        VRHistory.HistoryID = (int)reader["HistoryID"];
                        VRHistory.RuleID = (int)reader["RuleID"];
                        VRHistory.BrandID = (int)reader["BrandID"];
                        VRHistory.BrandVersion = (int)reader["BrandVersion"];
                        // RuleType is taken from the argument. The filter guarantees each row has
                        // that same type.
                        VRHistory.RuleType = RuleType;
                        // The Action column arrives boxed as a short. It must be unboxed to short
                        // before widening to int, because unboxing a boxed short straight to int
                        // throws InvalidCastException.
                        VRHistory.Action = (CatalogVersionActionType)((int)(short)reader["Action"]);
                        if (reader["ModifiedDate"] != DBNull.Value)
                        {
                            VRHistory.ModifiedDate = Convert.ToDateTime(reader["ModifiedDate"]);
                        }
                        // When ModifiedDate or UserName is NULL, that property keeps its default
                        // value.
                        if (reader["UserName"] != DBNull.Value)
                        {
                            VRHistory.User = reader["UserName"].ToString();
                        }
                        HistoryList.Add(VRHistory);
                    }
                }
            }

            return HistoryList;
        }

        /// <summary>
    /// Loads the History Details for a given HistoryId
    /// </summary>
        public override string LoadBrandVersionRuleDetails(int HistoryID)
        {
            // Stays empty when no row matches. If several rows matched, the last one read would
            // win.
            string details = string.Empty;
            string statement = @"SELECT DetailDescription FROM BrandVersionFilteringRuleHistory WHERE HistoryID=@HistoryID";
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(statement, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@HistoryID", HistoryID);
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (reader.Read())
                    {
                        // DBNull.ToString() returns an empty string, so a NULL description also
                        // yields an empty string.
                        details = reader["DetailDescription"].ToString();
                    }
                    reader.Close();
                }
            }

            return details;
        }

        /// <summary>
        /// Has no WHERE clause, so it stamps every row in Clients with the server's current time.
        /// It runs on the caller's connection, which must already be open.
        /// </summary>
        private void UpdateUserLastUpdatedForAllClient(SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand("update Clients set FENMEROExternalClientSearchUpdate = GetDate()", conn))
            {
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Loads all applicable Product Filter Rules for a Client
        /// </summary>
        public override List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView> LoadCentralizedProductFilterRulesForClient(Nullable<Guid> ID, TormeVex.CentralizedProductFiltering.CentralizedProductFilterRulesSearchType SearchType)
        {
            List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView> FilteringRules = new List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView>();

            // The stored procedure receives @ID and @Type, the search type as its integer value.
            // The shape of the result set is decided by the procedure.
            string cmdText = "GetCentralizedFilteringRulesForHeirarchy";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(cmdText, conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@ID", ID);
                    cmd.Parameters.AddWithValue("@Type", (int)SearchType);
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (reader.Read())
                    {
                        TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView FilteringRule = new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView();
                        FilteringRule.RuleID = (int)reader["RuleID"];
                        // RuleID, AllClients, ClientHierarchyID and BrandID are cast directly, so
                        // a NULL in any of them throws. The text columns are optional and stay at
                        // their defaults when NULL.
                        FilteringRule.AllClients = (bool)reader["AllClients"];
                        FilteringRule.ClientHierarchyID = (int)reader["ClientHierarchyID"];

                        if (reader["TargetActionDescription"] != DBNull.Value)
                        {
                            FilteringRule.TargetActionDescription = reader["TargetActionDescription"].ToString();
                        }

                        if (reader["ConditionDescription"] != DBNull.Value)
                        {
                            FilteringRule.ConditionDescription = reader["ConditionDescription"].ToString();
                        }

                        FilteringRule.BrandID = (int)reader["BrandID"];
                        // DisplayName from the result fills BrandName.
                        if (reader["DisplayName"] != DBNull.Value)
                        {
                            FilteringRule.BrandName = reader["DisplayName"].ToString();
                        }

                        FilteringRules.Add(FilteringRule);
                    }
                }
            }

            return FilteringRules;
        }

        /// <summary>
        /// load Product Filter Rules for Admin view
        /// </summary>
        public override List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin> LoadCentralizedProductFilterRulesForBrand(int BrandID)
        {
            // Same mapping as the store view, plus RuleOrder and the EffectiveDate and EndDate
            // range. Either date is left at its default when NULL.
            List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin> FilteringRules = new List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin>();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("LoadCentralizedProductFilterRulesForBrand", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@BrandID", BrandID);
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (reader.Read())
                    {
                        TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin FilteringRule = new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin();
                        FilteringRule.RuleID = (int)reader["RuleID"];
                        FilteringRule.AllClients = (bool)reader["AllClients"];
                        FilteringRule.ClientHierarchyID = (int)reader["ClientHierarchyID"];
                        FilteringRule.RuleOrder = (int)reader["RuleOrder"];

                        if (reader["TargetActionDescription"] != DBNull.Value)
                        {
                            FilteringRule.TargetActionDescription = reader["TargetActionDescription"].ToString();
                        }

                        if (reader["ConditionDescription"] != DBNull.Value)
                        {
                            FilteringRule.ConditionDescription = reader["ConditionDescription"].ToString();
                        }

                        if (reader["EffectiveDate"] != DBNull.Value)
                        {
                            FilteringRule.EffectiveDate = (DateTime)reader["EffectiveDate"];
                        }

                        if (reader["EndDate"] != DBNull.Value)
                        {
                            FilteringRule.EndDate = (DateTime)reader["EndDate"];
                        }
                        FilteringRules.Add(FilteringRule);
                    }
                }
            }

            return FilteringRules;
        }

        /// <summary>
        /// Loads all the Product Filtering rules in database for a Brand.
        /// </summary>
        public override TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet LoadCentralizedProductFilterRuleSetForBrand(int BrandID)
        {
            // The first pass reads every rule and disposes the reader before any other command
            // runs. A single connection cannot run another command while a reader is still open on
            // it, unless Multiple Active Result Sets is on.
            TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet FilteringRules = new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet();
            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("LoadCentralizedProductFilterRuleSetForBrand", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@BrandID", BrandID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule FilteringRule = new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule();
                            FilteringRule.RuleID = (int)reader["RuleID"];
                            FilteringRule.AllClients = (bool)reader["AllClients"];
                            // The four object ID columns are optional. Each becomes null when
                            // DBNull and otherwise unboxes to the matching nullable type.
                            FilteringRule.ObjectIDGuid1 = reader["ObjectIDGuid1"] != DBNull.Value ? (Guid?)reader["ObjectIDGuid1"] : null;
                            FilteringRule.ObjectIDGuid2 = reader["ObjectIDGuid2"] != DBNull.Value ? (Guid?)reader["ObjectIDGuid2"] : null;
                            FilteringRule.ObjectIDInt1 = reader["ObjectIDInt1"] != DBNull.Value ? (int?)reader["ObjectIDInt1"] : null;
                            FilteringRule.ObjectIDInt2 = reader["ObjectIDInt2"] != DBNull.Value ? (int?)reader["ObjectIDInt2"] : null;

                            FilteringRule.RuleOrder = (int)reader["RuleOrder"];
                            // Convert.ToInt32 accepts whatever integer width the column uses
                            // before the cast to the enum. A direct (int) unbox would need the
                            // column to be exactly int.
                            FilteringRule.TargetType = (TormeVex.ProductGroups.LinkedObjectsForProductGroups)Convert.ToInt32(reader["TargetType"]);
                            FilteringRule.ActionType = (TormeVex.CentralizedProductFiltering.CentralizedProductFilteringActions)Convert.ToInt32(reader["ActionType"]);
                            FilteringRules.Add(FilteringRule);
                        }

                    }
                }

                // Each restricted rule costs two more procedure calls. For example, three rules
                // with one marked AllClients give four extra round trips. Rules marked AllClients
                // keep their client and grouping lists as they were built, with nothing added.
                foreach (TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule rule in FilteringRules)
                {
                    // AllClients is read from the rule-set result and decides whether to load
                    // client and grouping lists.
                    if (!rule.AllClients)
                    {
                        using (SqlCommand cmd = new SqlCommand("GetCentralizedProductFilterRuleClients", conn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@RuleID", rule.RuleID);
                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    rule.ClientIds.Add((Guid)reader["ClientID"]);
                                }
                            }
                        }

                        using (SqlCommand cmd = new SqlCommand("GetCentralizedProductFilterRuleClientGroupings", conn))
                        {
                            cmd.CommandType = CommandType.StoredProcedure;
                            cmd.Parameters.AddWithValue("@RuleID", rule.RuleID);
                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    rule.ClientGroupingIds.Add((Guid)reader["ClientGroupingID"]);
                                }
                            }
                        }
                    }
                }
            }

            return FilteringRules;
        }

        /// <summary>
        /// load just the rule for view/edit
        /// </summary>
        public override TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule LoadCentralizedProductFilterRule(int RuleID, bool AllClients)
        {
            // Stays null when the actions procedure returns no row, and the caller then gets null.
            // Only the first row is read.
            TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule FilteringRule = null;

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand("LoadCentralizedProductFilterRuleActions", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.AddWithValue("@RuleID", RuleID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            FilteringRule = new TormeVex.CentralizedProductFiltering.CentralizedProductFilterRule();
                            // RuleID and AllClients are copied from the arguments, not read from
                            // the database. AllClients therefore decides later whether client
                            // lists are loaded.
                            FilteringRule.RuleID = RuleID;
                            FilteringRule.AllClients = AllClients;
                            FilteringRule.TargetType = (TormeVex.ProductGroups.LinkedObjectsForProductGroups)Convert.ToInt32(reader["TargetType"]);
                            FilteringRule.ActionType = (TormeVex.CentralizedProductFiltering.CentralizedProductFilteringActions)Convert.ToInt32(reader["ActionType"]);
                            if (reader["ObjectIDGuid1"] != DBNull.Value)
                            {
                                FilteringRule.ObjectIDGuid1 = new Nullable<Guid>((Guid)reader["ObjectIDGuid1"]);
                            }
                            if (reader["ObjectIDGuid2"] != DBNull.Value)
                            {
                                FilteringRule.ObjectIDGuid2 = new Nullable<Guid>((Guid)reader["ObjectIDGuid2"]);
                            }
                            if (reader["ObjectIDInt1"] != DBNull.Value)
                            {
                                FilteringRule.ObjectIDInt1 = new Nullable<int>((int)reader["ObjectIDInt1"]);
                            }
                            if (reader["ObjectIDInt2"] != DBNull.Value)
                            {
                                FilteringRule.ObjectIDInt2 = new Nullable<int>((int)reader["ObjectIDInt2"]);
                            }
                        }
                    }
                }

                if (FilteringRule != null)
                {
                    // Defaults are today and the upper bound from MaxValueForSmallDateTime. They
                    // remain when the rule has no row in CentralizedProductFilterRules or when a
                    // column is NULL.
                    FilteringRule.EffectiveDate = System.DateTime.Today;
                    FilteringRule.EndDate = FilteringRule.EffectiveDate.MaxValueForSmallDateTime();

                    // Left as a text command because CommandType defaults to Text. The dates go
                    // through ToString and DateTime.Parse, so both steps use the current culture.
                    using (SqlCommand cmd = new SqlCommand("Select CPFR.EffectiveDate,CPFR.EndDate, CPFR.RuleOrder from CentralizedProductFilterRules CPFR WHERE CPFR.RuleID=@RuleID", conn))
                    {
                        cmd.Parameters.AddWithValue("@RuleID", RuleID);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            // If several rows matched, the values of the last row would win.
                            while (reader.Read())
                            {
                                if (reader["EffectiveDate"] != DBNull.Value)
                                {
                                    FilteringRule.EffectiveDate = DateTime.Parse(reader["EffectiveDate"].ToString());
                                }
                                if (reader["EndDate"] != DBNull.Value)
                                {
                                    FilteringRule.EndDate = DateTime.Parse(reader["EndDate"].ToString());
                                }
                                if (reader["RuleOrder"] != DBNull.Value)
                                {
                                    FilteringRule.RuleOrder = Convert.ToInt32(reader["RuleOrder"]);
                                }
                            }
                        }
                    }
                }

                // The client ID list and the client-grouping ID list are loaded only when the
                // caller's AllClients argument is false.
                if (FilteringRule != null && FilteringRule.AllClients != true)
                {
                    using (SqlCommand cmd = new SqlCommand("GetCentralizedProductFilterRuleClients", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@RuleID", RuleID);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                FilteringRule.ClientIds.Add((Guid)reader["ClientID"]);
                            }
                        }
                    }

                    using (SqlCommand cmd = new SqlCommand("GetCentralizedProductFilterRuleClientGroupings", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@RuleID", RuleID);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                FilteringRule.ClientGroupingIds.Add((Guid)reader["ClientGroupingID"]);
                            }
                        }
                    }
                }
            }

            return FilteringRule;
        }

        /// <summary>
        /// Maps each brand linked to the user through UsersToBrands to the highest VersionNumber
        /// recorded for it. For example, a brand 7 with versions 1, 2 and 5 maps 7 to 5. Brands
        /// with no version rows do not appear.
        /// </summary>
        public override Dictionary<int, int> GetCentralizedProductFilterRuleVersions(Guid UserID)
        {
            Dictionary<int, int> Versions = new Dictionary<int, int>();

            string cmdText = " SELECT CPFRV.BrandID AS BrandID, MAX(CPFRV.VersionNumber) AS MaxVersion " +
                             " FROM CentralizedProductFilterRuleVersions CPFRV " +
                             " INNER JOIN UsersToBrands UTB ON CPFRV.BrandID = UTB.BrandID" +
                             " WHERE UTB.UserID = @UserID" +
                             "  GROUP BY CPFRV.BrandID ORDER BY CPFRV.BrandID";

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(cmdText, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.AddWithValue("@UserID", UserID);
                    SqlDataReader reader = cmd.ExecuteReader();
                    while (reader.Read())
                    {
                        // A NULL BrandID or MaxVersion falls back to 0. Add throws
                        // ArgumentException if a key repeats.
                        int BrandID = 0;
                        int MaxVersion = 0;

                        if (reader["BrandID"] != DBNull.Value)
                        {
                            BrandID = Convert.ToInt32(reader["BrandID"]);
                        }

                        if (reader["MaxVersion"] != DBNull.Value)
                        {
                            MaxVersion = Convert.ToInt32(reader["MaxVersion"]);
                        }

                        Versions.Add(BrandID, MaxVersion);
                    }
                }
            }

            return Versions;
        }
    }
}
