/*
 * Resolves which brand IDs a user or client may see and maintains brand version filter rules,
 * using SQL Server stored procedures and the BrandVersions table. GetBrandsAllowed chooses a
 * lookup from the filter type, user and client, and returns null to mean that no brand restriction
 * applies; GetBrandVersionFilteringRules uses that result to trim the rules per brand. A rule is
 * stored as one rule row plus client and client grouping association rows. Saving or deleting a
 * rule then recomputes the CanPurge flags in BrandVersions through MarkPKBrandVersionsForPurging
 * and marks the affected users as needing an update. GetPKVersionsForPurge later reads those flags
 * back, and the brand lookups that run on a passed-in connection all lock m_oLockObject.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;

using TormeVex;
using TormeVex.Brands;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region private Methods

        /// <summary>
        /// Returns the distinct non-null brand IDs from the first column of one of two procedures:
        /// the client-based one when ClientID has a value, otherwise the user-based one. The caller
        /// owns the connection, which must already be usable.
        /// </summary>
        private List<int> GetClientsToBrands(Guid? ClientID, Guid? userID, bool ActiveBrandsOnly, SqlConnection conn)
        {
            // The DualAssociate query in GetBrandsAllowed takes the same m_oLockObject, so these
            // lookups run one at a time for this instance.
            lock (m_oLockObject)
            {
                SqlCommand oCmd;

                List<int> lstOfBrandIds = new List<int>();

                if (ClientID.HasValue)
                {
                    oCmd = new SqlCommand("GetClientsToBrands", conn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@ClientID", ClientID.Value);
                    // Convert.ToByte sends 1 for true and 0 for false.
                    oCmd.Parameters.AddWithValue("@ActiveBrandsOnly", Convert.ToByte(ActiveBrandsOnly)); 
                }
                else
                {
                    //User Based
                    oCmd = new SqlCommand("GetBrandsForAllClientsForUser", conn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    // userID must have a value when ClientID is null; otherwise Nullable.Value
                    // throws InvalidOperationException before any query runs.
                    oCmd.Parameters.AddWithValue("@UserID", userID.Value);
                    oCmd.Parameters.AddWithValue("@ActiveBrandsOnly", Convert.ToByte(ActiveBrandsOnly));
                }
               
                using (SqlDataReader oData = oCmd.ExecuteReader())
                {
                    while (oData.Read())
                    {
                        if (!oData.IsDBNull(0))
                        {
                            // Duplicates are dropped and first-seen order is kept: rows 5, 3, 5,
                            // NULL give [5, 3].
                            if (!lstOfBrandIds.Contains(oData.GetInt32(0)))
                            {
                                lstOfBrandIds.Add(oData.GetInt32(0));
                            }
                        }
                    }
                }
                // No matching rows give an empty list, not null, which callers treat as no brands
                // allowed.
                return lstOfBrandIds;
            }
        }

        #endregion

        #region Public Methods
       
        /// <summary>
        /// Null here means no brand restriction, as opposed to an empty list, which allows no
        /// brands; for NoFilter the method returns null without opening a connection.
        /// </summary>
        public override List<int> GetBrandsAllowed(BrandFilterType BrandFilter, Guid UserID, Guid? ClientID, bool ActiveBrandsOnly)
        {
            if ((BrandFilter == (BrandFilterType)BrandFilterType.NoFilter))
            {
                return null;
            }

            using (SqlConnection dbConn = GetSqlConnection())
            {
                return GetBrandsAllowed(BrandFilter, UserID, ClientID, ActiveBrandsOnly,dbConn);
            }
        }

        private List<int> GetBrandsAllowed(BrandFilterType BrandFilter, Guid UserID, Guid? ClientID, bool ActiveBrandsOnly, SqlConnection Conn)
        {
            // Repeated because GetBrandVersionFilteringRules calls this overload directly with its
            // own connection.
            if ((BrandFilter == (BrandFilterType)BrandFilterType.NoFilter))
            {
                return null;
            }

            // A user counts as logged in only when UserID is not Guid.Empty, and a client filter
            // applies only when ClientID is neither null nor Guid.Empty.
            bool bAuthorized = (UserID != Guid.Empty);
            bool clientFilter = (ClientID != null && ClientID != Guid.Empty);
            // ClientIDVal is Guid.Empty when no client filter applies, which is the value the
            // DualAssociate procedure receives in that case.
            Guid ClientIDVal = (clientFilter ? ClientID.Value : Guid.Empty);

            // A ClientID of Guid.Empty is not null, so it never enters this branch:
            // ClientAssociate with ClientID = Guid.Empty and any UserID matches none of the
            // branches and ends with null.
            if (clientFilter || (ClientID == null && bAuthorized))
            {
                //Filter Type == Client-Associate || (Filter Type == Client-User, Not Logged In)
                if ((BrandFilter == (BrandFilterType)BrandFilterType.ClientAssociate) || (BrandFilter == (BrandFilterType)BrandFilterType.DualAssociate && (bAuthorized == false)))
                {
                    // Inside this branch a ClientID with a value always passed the client filter,
                    // so ClientIDVal equals it; a null ClientID means the user is logged in and
                    // the user-based lookup across all clients runs instead.
                    if (ClientID.HasValue)
                    {
                        return GetClientsToBrands(ClientIDVal, null, ActiveBrandsOnly, Conn);
                    }
                    else
                    {
                        return GetClientsToBrands(null, UserID, ActiveBrandsOnly, Conn);
                    }
                }
            }
           
            //Filter Type == User-Associate || (Filter Type == Client-User && Logged In))
            if (bAuthorized)                                        //User is logged in
            {
                // DualAssociate reaches the user lookup only without a client filter; with both a
                // user and a client it falls through to the combined query below.
                if ((BrandFilter == (BrandFilterType)BrandFilterType.UserAssociate) || ((BrandFilter == (BrandFilterType)BrandFilterType.DualAssociate) && clientFilter == false))
                {
                    return GetUsersToBrands(UserID, ActiveBrandsOnly, Conn);
                }
            }

            // Cases reaching here include DualAssociate with both user and client, for example
            // UserID U and ClientID C, which sends both to the procedure, and DualAssociate with
            // no user and no client filter, which sends two Guid.Empty values.
            if (BrandFilter == (BrandFilterType)BrandFilterType.DualAssociate)   
            {
                lock (m_oLockObject)
                {
                    List<int> lstOfBrandIds = new List<int>();

                    SqlCommand oCmd = new SqlCommand("GetBrandsAllowed", Conn);
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@UserID", UserID);
                    oCmd.Parameters.AddWithValue("@ClientID", ClientIDVal);

                    using (SqlDataReader oData = oCmd.ExecuteReader())
                    {
                        while (oData.Read())
                        {
                            if (!oData.IsDBNull(0))
                            {
                                // Unlike GetClientsToBrands, duplicate IDs are kept here.
                                lstOfBrandIds.Add(oData.GetInt32(0));
                            }
                        }
                    }
                    return lstOfBrandIds;
                }
            }
            // Any other filter type that matched no branch above, including an unrecognised value,
            // is treated as unrestricted.
            return null;        //No filter on brand information.
        }


        /// <summary>
        /// Lists every rule of the given type for a brand, one object per row; no rows give an
        /// empty list.
        /// </summary>
        public override List<VersionFilterRuleForAdmin> LoadBrandVersionFilterRulesForBrand(int BrandID, VersionType RuleType)
        {
            List<VersionFilterRuleForAdmin> oRules = new List<VersionFilterRuleForAdmin>();

            using (SqlConnection oConn = this.GetSqlConnection())
            {
                using (SqlCommand oCmd = new SqlCommand("LoadBrandVersionFilterRulesForBrand", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@BrandID", BrandID);
                    oCmd.Parameters.AddWithValue("@RuleType", (int)RuleType);
                    SqlDataReader oData = oCmd.ExecuteReader();
                    while (oData.Read())
                    {
                        VersionFilterRuleForAdmin oRule = new VersionFilterRuleForAdmin();
                        // RuleID, BrandVersion, ClientHierarchyID and AllClients are cast
                        // directly, so a NULL in any of them throws InvalidCastException; only the
                        // three columns checked below may be NULL.
                        oRule.RuleID = (int)oData["RuleID"];
                        oRule.BrandVersion = (int)oData["BrandVersion"];
                        oRule.ClientHierarchyID = (int)oData["ClientHierarchyID"];
                        oRule.AllClients = (bool)oData["AllClients"];

                        if (oData["ConditionDescription"] != System.DBNull.Value)
                        {
                            oRule.ConditionDescription = oData["ConditionDescription"].ToString();
                        }
                        if (oData["StartDate"] != System.DBNull.Value)
                        {
                            oRule.StartDate = Convert.ToDateTime(oData["StartDate"]);
                        }
                        if (oData["EndDate"] != System.DBNull.Value)
                        {
                            oRule.EndDate = Convert.ToDateTime(oData["EndDate"]);
                        }
                        
                        oRules.Add(oRule);
                    }
                }
            }
            return oRules;
        }


        /// <summary>
        /// Opens a connection, delegates to the private overload and returns its result, which is
        /// null when the rule does not exist.
        /// </summary>
        public override VersionFilterRule LoadBrandVersionFilterRule(int RuleID, bool AllClients)
        {
            VersionFilterRule oRule = null;

            using (SqlConnection oConn = GetSqlConnection())
            {
                oRule = LoadBrandVersionFilterRule(RuleID, AllClients, oConn);
            }
            return oRule;
        }

        /// <summary>
        /// Builds one rule from its row, then, for rules not covering all clients, fills ClientIds
        /// and ClientGroupingIds from their association procedures on the same connection.
        /// </summary>
        private VersionFilterRule LoadBrandVersionFilterRule(int RuleID, bool AllClients, SqlConnection oConn)
        {
            VersionFilterRule oRule = null;

            using (SqlCommand oCmd = new SqlCommand("LoadBrandVersionFilterRule", oConn))
            {
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.Parameters.AddWithValue("@RuleID", RuleID);
                // The using closes this reader before the association queries run; without
                // multiple active result sets a SqlConnection allows only one open reader.
                using (SqlDataReader oData = oCmd.ExecuteReader())
                {
                    // Only the first row is read; if there is none, oRule stays null and no
                    // association queries run.
                    if (oData.Read())
                    {
                        oRule = new VersionFilterRule();
                        // RuleID comes from the argument, while AllClients comes from the row.
                        oRule.RuleID = RuleID;
                        oRule.AllClients = (bool) oData["AllClients"];
                        oRule.BrandVersion = Convert.ToInt32(oData["BrandVersion"]);
                        if (oData["StartDate"] != System.DBNull.Value)
                        {
                            oRule.StartDate = Convert.ToDateTime(oData["StartDate"]);
                        }
                        if (oData["EndDate"] != System.DBNull.Value)
                        {
                            oRule.EndDate = Convert.ToDateTime(oData["EndDate"]);
                        }
                    }
                }
            }
            //get client/client branches
            if (oRule != null && !oRule.AllClients)
            {
                //get Clients
                using (SqlCommand oCmd = new SqlCommand("GetBrandVersionFilterRuleClients", oConn))
                {
                    // Reached only for rules whose stored AllClients is false; rules for all
                    // clients are returned with no association lookups.
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@RuleID", RuleID);
                    using (SqlDataReader oData = oCmd.ExecuteReader())
                    {
                        while (oData.Read())
                        {
                            // Each row adds one client, so duplicates from the procedure would be
                            // added twice.
                            oRule.ClientIds.Add((Guid) oData["ClientID"]);
                        }
                    }
                }

                //get Client Groupings
                using (SqlCommand oCmd = new SqlCommand("GetBrandVersionFilterRuleClientGroupings", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@RuleID", RuleID);
                    using (SqlDataReader oData = oCmd.ExecuteReader())
                    {
                        while (oData.Read())
                        {
                            oRule.ClientGroupingIds.Add((Guid) oData["ClientGroupingID"]);
                        }
                    }
                }
            }
            // Null when the rule row was not found.
            return oRule;
        }

        /// <summary>
        /// Adds or updates the rule through one procedure, rebuilds its client and grouping
        /// associations, recomputes purge flags and marks affected users. Rule data comes from
        /// oRule, while ConditionDescription, ClientHierarchyID and AllClients come from
        /// oAdminRule.
        /// </summary>
        public override int SaveBrandVersionFilterRule(VersionFilterRule oRule, 
            VersionFilterRuleForAdmin oAdminRule, int BrandID, string UserName)
        {
            int RuleID = -1;

            // Captured before the save overwrites oRule.RuleID: it is true only when the incoming
            // RuleID is -1.
            bool ruleExists = oRule.RuleID == -1;
            
            using (SqlConnection oConn = GetSqlConnection())
            {
                using (SqlCommand oCmd = new SqlCommand("AddEditBrandVersionFilterRules", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                    oCmd.Parameters.AddWithValue("@BrandID", BrandID);
                    oCmd.Parameters.AddWithValue("@BrandVersion", oRule.BrandVersion);
                    oCmd.Parameters.AddWithValue("@RuleType", (int)oRule.RuleType);
                    oCmd.Parameters.AddWithValue("@ConditionDescription", oAdminRule.ConditionDescription);
                    oCmd.Parameters.AddWithValue("@ClientHierarchyID", oAdminRule.ClientHierarchyID);
                    oCmd.Parameters.AddWithValue("@AllClients", oAdminRule.AllClients);
                    oCmd.Parameters.AddWithValue("@StartDate", oRule.StartDate);
                    oCmd.Parameters.AddWithValue("@EndDate", oRule.EndDate);
                    oCmd.Parameters.AddWithValue("@UserName", UserName);
                    // The procedure's scalar result becomes the rule's ID and is also written back
                    // into oRule, so the caller's object carries the saved ID.
                    RuleID = (int) oCmd.ExecuteScalar();
                    oRule.RuleID = RuleID;
                }
                if (oRule.RuleID != -1)
                {
                    //we have saved the rule.  If we are editing it, we need to 
                    //delete all associations between this rule and clients or client groupings
                    if (!ruleExists)
                    {
                        // Reached only when the incoming RuleID was something other than -1, so
                        // the inserts below rebuild the association set from oRule rather than
                        // adding to the old rows.
                        using (SqlCommand oCmd2 = new SqlCommand("DeleteAllBrandVersionFilterRuleAssociations", oConn))
                        {
                            oCmd2.CommandType = CommandType.StoredProcedure;
                            oCmd2.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                            oCmd2.ExecuteNonQuery();
                        }
                    }

                    //now add clients/client groupings, if appropriate
                    if (!oAdminRule.AllClients)
                    {
                        //insert the parent/client associations into the db
                        if (oRule.ClientIds.Count > 0)
                        {
                            using (
                                SqlCommand oCmd2 =
                                    new SqlCommand("AddBrandVersionFilterRuleClient", oConn))
                            {
                                oCmd2.CommandType = CommandType.StoredProcedure;
                                oCmd2.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                                // One command is reused for every client: only the typed @ClientID
                                // value changes between executions, and each execution inserts one
                                // association.
                                oCmd2.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                                foreach (Guid gClientID in oRule.ClientIds)
                                {
                                    oCmd2.Parameters["@ClientID"].Value = gClientID;
                                    oCmd2.ExecuteNonQuery();
                                }
                            }
                        }

                        //insert the parent/clientgroup associations into the db
                        if (oRule.ClientGroupingIds.Count > 0)
                        {
                            using (
                                SqlCommand oCmd2 =
                                    new SqlCommand("AddBrandVersionFilterRuleClientGrouping", oConn))
                            {
                                oCmd2.CommandType = CommandType.StoredProcedure;
                                oCmd2.Parameters.AddWithValue("@RuleID", oRule.RuleID);
                                oCmd2.Parameters.Add("@ClientGroupingID", SqlDbType.UniqueIdentifier);
                                foreach (Guid gClientGroupingID in oRule.ClientGroupingIds)
                                {
                                    oCmd2.Parameters["@ClientGroupingID"].Value = gClientGroupingID;
                                    oCmd2.ExecuteNonQuery();
                                }
                            }
                        }
                    }
                  
                    //since we've made a change to a client/clientgrouping, need to see what PKVersions can be purged
                    MarkPKBrandVersionsForPurging();

                    //Now update user information to mark user updates needed
                    if (oAdminRule.AllClients)
                    {
                        // The branch follows oAdminRule.AllClients, the same flag used to skip the
                        // association inserts above, not oRule.AllClients.
                        UpdateUserLastUpdatedForAllClient(oConn);
                    }
                    else
                    {
                        if (oRule.ClientIds.Count > 0)
                        {
                            // All client IDs go in one call, while groupings below are marked one
                            // call per grouping.
                            UpdateUserLastUpdatedForClients(oRule.ClientIds.ToArray(), oConn);
                        }
                        if (oRule.ClientGroupingIds.Count > 0)
                        {
                            foreach (Guid ClientGroupingId in oRule.ClientGroupingIds)
                            {
                                UpdateUserLastUpdatedForClientGrouping(ClientGroupingId, oConn);

                            }
                        }
                    }
                }
            }
            // -1 when the procedure reported that nothing was saved; in that case no associations,
            // purge flags or user marks were touched.
            return RuleID;
        }

        /// <summary>
        /// Removes a rule, recomputes purge flags and marks the users of the clients the rule
        /// covered.
        /// </summary>
        public override void DeleteBrandVersionFilterRule(int RuleID, string UserName)
        {
            //first, load the rule to confirm it's existence and all clients or not
            using (SqlConnection oConn = GetSqlConnection())
            {
             // The rule is loaded before the delete because its client and grouping lists are
             // needed afterwards to mark users; once deleted they could not be read back. If no
             // row exists, oRule is null and user marking is skipped after the delete has run.
             VersionFilterRule oRule = LoadBrandVersionFilterRule(RuleID, false, oConn);
            
                using (SqlCommand oCmd = new SqlCommand("DeleteBrandVersinFilterRule", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@RuleID", RuleID);
                    oCmd.Parameters.AddWithValue("@UserName", UserName);
                    // The purge recalculation that follows runs whether or not a rule row existed.
                    oCmd.ExecuteNonQuery();
                }

                //since we've made a change to a client/clientgrouping, need to see what PKVersions can be purged
                MarkPKBrandVersionsForPurging();

                // Purge flags have already been recomputed by this point, so only the user marking
                // is skipped.
                if (oRule == null)
                {
                    return;
                }

                //Now update user information to mark user updates needed
                if (oRule.AllClients)
                {
                    // The deciding flag is the AllClients value read from the stored rule.
                    UpdateUserLastUpdatedForAllClient(oConn);
                }
                else
                {
                    if (oRule.ClientIds.Count > 0)
                    {
                        UpdateUserLastUpdatedForClients(oRule.ClientIds.ToArray(), oConn);
                    }
                    if (oRule.ClientGroupingIds.Count > 0)
                    {
                        foreach (Guid ClientGroupingId in oRule.ClientGroupingIds)
                        {
                            UpdateUserLastUpdatedForClientGrouping(ClientGroupingId, oConn);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Recomputes CanPurge for every WebToPrint row in BrandVersions and writes back only the
        /// rows whose flag changed.
        /// </summary>
        public override void MarkPKBrandVersionsForPurging()
        {
            DataSet ds = new DataSet();

                // This method opens its own connection, so when called from save or delete it runs
                // outside their connection.
                using (SqlConnection oConn = GetSqlConnection())
                {
                    using (SqlDataAdapter oData = new SqlDataAdapter(string.Empty, oConn))
                    {

                        // Sorting by BrandPKVersion descending puts the latest version in the
                        // first row.
                        string sql = @"SELECT ConfiguratorType, BrandPKVersion,CanPurge,BrandID, PKVersion FROM BrandVersions 
                                            WHERE ConfiguratorType = @ConfiguratorType ORDER BY BrandPKVersion DESC";
                        using (SqlCommand cmd = CreateCommand(oConn, sql, CommandType.Text))
                        {
                            cmd.Parameters.AddWithValue("@ConfiguratorType", (int)ConfiguratorTypes.WebToPrint);
                            oData.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                            oData.SelectCommand = cmd;
                            oData.Fill(ds, "BrandVersions");
                        }

                        // At least one WebToPrint row must exist; an empty table makes Rows[0]
                        // throw IndexOutOfRangeException.
                        int latestTsrBrandConfigurationPkVersion = (int) ds.Tables[0].Rows[0]["BrandPKVersion"];
                        int[] ProcessPKVersions = new int[]{latestTsrBrandConfigurationPkVersion};
                          // Dependencies are computed for the latest version only, and the result
                          // lists, per PKVersion, the brands that depend on it.
                          PKBrandDependenciesList dependenciesList = 
                            GetUsedPKVersions(GetConfiguratorID(ConfiguratorTypes.WebToPrint), ProcessPKVersions, new List<int>(), GetBrandIDs());

                          foreach (DataRow oBrandVersionRow in ds.Tables[0].Rows)
                                {
                                    bool CanPurge = false;
                                    if (oBrandVersionRow["CanPurge"] != DBNull.Value)
                                    {
                                        CanPurge = (bool) oBrandVersionRow["CanPurge"];
                                    }

                                    // Every row of the latest version is forced to CanPurge false,
                                    // whatever its brand.
                                    if (oBrandVersionRow.Field<int>("BrandPKVersion").Equals(latestTsrBrandConfigurationPkVersion))
                                    {
                                        // TSR latest Brand Configuration CAN NOT be Purged
                                        if (CanPurge) oBrandVersionRow["CanPurge"] = 0;
                                        continue;
                                    }

                                    // Worked example: latest 12, rows 11/brand 1, 11/brand 2,
                                    // 10/brand 3, and one dependency entry for 11 with brands {1}.
                                    // Then 11/brand 1 stays unpurgeable, while 11/brand 2 and
                                    // 10/brand 3 become purgeable.
                                    var dependency =
                                        dependenciesList.Find(
                                            (version) => { return version.PKVersion == Convert.ToInt32(oBrandVersionRow["BrandPKVersion"]); });
                                    // A row is purgeable when its version has no dependency entry
                                    // or its brand is not among that entry's brands.
                                    if (dependency == null || !dependency.Brands.Contains((int)oBrandVersionRow["BrandID"]))
                                    {
                                        // TSR Brand Configuration CAN be Purged
                                        if (!CanPurge) oBrandVersionRow["CanPurge"] = 1;
                                        continue;
                                    }

                                    //Dependency found :- CAN NOT be Purged
                                    if (CanPurge) oBrandVersionRow["CanPurge"] = 0;
                                   
                                }
                        // The update is keyed on PKVersion and BrandID, with ConfiguratorType
                        // fixed to WebToPrint for every row.
                        sql = @"UPDATE BrandVersions SET CanPurge = @CanPurge 
                        WHERE ConfiguratorType = @ConfiguratorType AND PKVersion = @PKVersion AND BrandID = @BrandID";
                        oData.UpdateCommand = CreateCommand(oConn, sql , CommandType.Text);
                        oData.UpdateCommand.Parameters.Add(new SqlParameter("@ConfiguratorType", ConfiguratorTypes.WebToPrint));
                        // SourceColumn makes the adapter take each row's own CanPurge, PKVersion
                        // and BrandID values when it runs the update.
                        SqlParameter oParam = new SqlParameter("@CanPurge", "CanPurge");
                        oParam.SourceColumn = "CanPurge";
                        oData.UpdateCommand.Parameters.Add(oParam);
                        oParam = new SqlParameter("@PKVersion", "PKVersion");
                        oParam.SourceColumn = "PKVersion";
                        oData.UpdateCommand.Parameters.Add(oParam);
                        oParam = new SqlParameter("@BrandID", "BrandID");
                        oParam.SourceColumn = "BrandID";
                        oData.UpdateCommand.Parameters.Add(oParam);
                        // Batched updates need UpdatedRowSource set to None or OutputParameters,
                        // so nothing is read back into the rows.
                        oData.UpdateCommand.UpdatedRowSource = UpdateRowSource.None;

                        oData.UpdateBatchSize = 100;        //process 100 at a time.
                        // Up to 100 changed rows are sent per round trip.
                        oData.Update(ds, "BrandVersions");
                    }
                }
        }

        /// <summary>
        /// Returns the versions from versionsToCheck that can be purged, with the purgeable brands
        /// for each when brandSpecific is true; an empty input returns an empty list without
        /// querying.
        /// </summary>
        public override PKBrandDependenciesList GetPKVersionsForPurge(List<int> versionsToCheck, bool brandSpecific)
        {
            var retval = new PKBrandDependenciesList();
            DataSet ds = new DataSet();

            if (versionsToCheck.Count > 0)
            {
                // Convert list of ints into string of, SQL IN Clause friendly comma seperated, numbers 
                string sPKFilter = versionsToCheck.Select(s1 => s1.ToString()).Aggregate((s1, s2) => s1 + "," + s2);

                // The Count check above keeps Aggregate from throwing on an empty list; [3, 7, 9]
                // becomes "3,7,9" for the IN clause.
                if (!string.IsNullOrEmpty(sPKFilter))
                {
                    using (SqlDataAdapter oData = new SqlDataAdapter())
                    {
                        using (SqlConnection oConn = GetSqlConnection())
                        {
                            using (SqlCommand cmd = new SqlCommand())
                            {
                                cmd.Connection = oConn;
                                cmd.CommandTimeout = CommandTimeOut;
                                // IsNull(CanPurge,0) turns missing flags into false, so
                                // Field<bool> never meets DBNull; BrandID is selected only in
                                // brand-specific mode, where it is read.
                                cmd.CommandText = "SELECT " + (brandSpecific ? "BrandID, " : string.Empty) + 
                                    " BrandPKVersion, IsNull(CanPurge,0) as CanPurge FROM BrandVersions WHERE BrandPKVersion in (" + sPKFilter + ")";
                                oData.SelectCommand = cmd;
                                oData.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                                oData.Fill(ds, "BrandVersions");
                                var brandVersions =
                                    ds.Tables["BrandVersions"].AsEnumerable();

                                foreach (int iVersion in versionsToCheck)
                                {
                                    // Versions are handled in input order, so a version listed
                                    // twice is evaluated twice and can appear twice in the result.
                                    if (brandSpecific)
                                    {
                                        var brandVersion = new PKBrandDependencies(iVersion);
                                        var collection = brandVersions.Where(dr => dr.Field<int>("BrandPKVersion").Equals(iVersion));
                                        foreach (var row in collection)
                                        {
                                            // Example: version 7 with rows (brand 1, true) and
                                            // (brand 2, false) yields an entry for 7 holding brand
                                            // 1 only.
                                            if (row.Field<bool>("CanPurge"))
                                            {
                                                brandVersion.Brands.Add(row.Field<int>("BrandID"));
                                            }
                                        }
                                        // Versions with no purgeable brand are left out of the
                                        // result.
                                        if (brandVersion.Brands.Count > 0)
                                        {
                                            retval.Add(brandVersion);
                                        }
                                    }

                                    else
                                    {
                                        // A version is added only if all its rows are purgeable;
                                        // All returns true for no rows, so a version absent from
                                        // BrandVersions is added too.
                                        if (brandVersions.Where(dr => dr.Field<int>("BrandPKVersion").Equals(iVersion))
                                                .Select(dr => new { CanPurge = dr.Field<bool>("CanPurge") })
                                                .All(obj => obj.CanPurge))
                                        {
                                            retval.Add(new PKBrandDependencies(iVersion));
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // Entries follow the order of versionsToCheck.
            return retval;
        }



        #endregion

        #region Brand Flat Filtering
        /// <summary>
        /// Lists rules for the given search type and ID, including brand details, one object per
        /// row; no rows give an empty list.
        /// </summary>
        public override List<VersionFilterRuleForStoreView> LoadBrandVersionFilterRulesForClient(CatalogVersionFilterRulesSearchType eType, Guid? ID, bool bIncludeInactiveRule)
        {
            List<VersionFilterRuleForStoreView> oRules = new List<VersionFilterRuleForStoreView>();

            using (SqlConnection oConn = this.GetSqlConnection())
            {
                using (SqlCommand oCmd = new SqlCommand("LoadBrandVersionFilterRulesForClient", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    // ID is passed as given, including when it is null.
                    oCmd.Parameters.AddWithValue("@ID", ID);
                    oCmd.Parameters.AddWithValue("@Type", (int)eType);
                    oCmd.Parameters.AddWithValue("@IncludeInactiveRules", bIncludeInactiveRule);

                    SqlDataReader oData = oCmd.ExecuteReader();
                    while (oData.Read())
                    {
                        VersionFilterRuleForStoreView oRule = new VersionFilterRuleForStoreView();
                        oRule.RuleID = (int)oData["RuleID"];
                        oRule.BrandVersion = (int)oData["BrandVersion"];

                        if (oData["RuleType"] != System.DBNull.Value)
                        {
                            // A NULL RuleType leaves the object's default value in place.
                            oRule.RuleType = (VersionType)(Convert.ToInt32(oData["RuleType"]));
                        }
                        if (oData["StartDate"] != System.DBNull.Value)
                        {
                            oRule.StartDate = Convert.ToDateTime(oData["StartDate"]);
                        }
                        if (oData["EndDate"] != System.DBNull.Value)
                        {
                            oRule.EndDate = Convert.ToDateTime(oData["EndDate"]);
                        }
                        // BrandID is cast directly and so must not be NULL; DisplayName fills
                        // BrandName only when present.
                        oRule.BrandID = (int)oData["BrandID"];
                        if (oData["DisplayName"] != System.DBNull.Value)
                        {
                            oRule.BrandName = oData["DisplayName"].ToString();
                        }

                        if (oData["ConditionDescription"] != System.DBNull.Value)
                        {
                            oRule.ConditionDescription = oData["ConditionDescription"].ToString();
                        }

                        oRules.Add(oRule);
                    }
                }
             
            }
            return oRules;
        }

        /// <summary>
        /// Returns the client IDs associated with the rule, in procedure order, or an empty list
        /// when there are none.
        /// </summary>
        public override List<Guid> GetBrandVersionFilterRuleClients(int RuleID)
        {
            List<Guid> ClientIDs = new List<Guid>();

            using (SqlConnection oConn = this.GetSqlConnection())
            {
                using (SqlCommand oCmd = new SqlCommand("GetBrandVersionFilterRuleClients", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@RuleID", RuleID);
                    SqlDataReader oData = oCmd.ExecuteReader();
                    while (oData.Read())
                    {
                        Guid ClientID = (Guid)oData["ClientID"];
                        ClientIDs.Add(ClientID);
                    }
                }
            }
            return ClientIDs;
        }

        /// <summary>
        /// Returns the client grouping IDs associated with the rule, or an empty list when there
        /// are none.
        /// </summary>
        public override List<Guid> GetBrandVersionFilterRuleClientGroupings(int RuleID)
        {
            List<Guid> ClientGroupIDs = new List<Guid>();

            using (SqlConnection oConn = this.GetSqlConnection())
            {
                using (SqlCommand oCmd = new SqlCommand("GetBrandVersionFilterRuleClientGroupings", oConn))
                {
                    oCmd.CommandType = CommandType.StoredProcedure;
                    oCmd.Parameters.AddWithValue("@RuleID", RuleID);
                    SqlDataReader oData = oCmd.ExecuteReader();
                    while (oData.Read())
                    {
                        Guid ClientID = (Guid)oData["ClientGroupingID"];
                        ClientGroupIDs.Add(ClientID);
                    }
                }
            }
            return ClientGroupIDs;
        }

        /// <summary>
        /// Returns at most one rule per brand for the client, keeping only brands the current user
        /// may see when a configuration exists and a user is logged in.
        /// </summary>
        public override VersionFilterRuleList GetBrandVersionFilteringRules(Guid ClientID, VersionType RuleType)
        {
            using (SqlConnection oConn = GetSqlConnection())
            {
                // The dictionary is keyed by brand ID, which is what the allowed-brand list is
                // compared against below.
                Dictionary<int, VersionFilterRuleList> output = GetAvailableVersionRulesByClient(RuleType, ClientID, null, oConn);
                List<int> lBrands = null;
                //if we have an app config and the user is logged in, we need to filter the brands
                if (AppConfig != null && UserID != Guid.Empty)
                {
                    // Runs on this method's connection and includes inactive brands; a null result
                    // leaves every brand in.
                    lBrands = GetBrandsAllowed(AppConfig.BrandFilter, UserID, ClientID, false, oConn);
                }

                VersionFilterRuleList final = new VersionFilterRuleList(output.Count);
                foreach (KeyValuePair<int, VersionFilterRuleList> kvp in output)
                {
                    // Example: output {1: [r1, r2], 2: [], 3: [r5]} with allowed brands [1, 2]
                    // gives [r1]; brand 2 has no rule and brand 3 is not allowed.
                    if (lBrands == null || lBrands.Contains(kvp.Key))
                    {
                        if (kvp.Value.Count > 0)
                        {
                            // Only the first rule per brand is kept, so the procedure's order
                            // decides which one is chosen.
                            final.Add(kvp.Value[0]);
                        }
                    }
                }
                return final;
            }
        }


        /// <summary>
        /// Returns the brand's PKVersion rules for the client whose BrandVersion is strictly below
        /// PKVersion.
        /// </summary>
        public override VersionFilterRuleList GetAvailableBrandVersionsByClient(Guid clientID, int brandID, int PKVersion)
        {
            using (SqlConnection oConn = GetSqlConnection())
            {
                
                VersionFilterRuleList output;     
                // When the brand has no entry, the method falls through to the empty list at the
                // end.
                if (GetAvailableVersionRulesByClient((VersionType)VersionType.PKVersion, clientID, brandID, oConn).TryGetValue(brandID, out output))
                {
                    // Example with PKVersion 10: versions 8, 10 and 12 leave only 8, since equal
                    // versions are removed as well.
                    output.RemoveAll(x => x.BrandVersion >= PKVersion);
                    return output;
                }
            }
            // An empty list, not null, tells callers that no versions are available for that
            // brand.
            return new VersionFilterRuleList(0);
        }

        #endregion
    }
}
