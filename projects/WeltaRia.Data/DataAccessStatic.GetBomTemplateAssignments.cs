/*
 * Builds data-access results for a configurator from database rows, most of them behind a shared
 * cache. Template bill-of-materials links are read by five queries on one command and grouped by
 * assembly, and then by part within an assembly. Client grouping IDs are gathered from direct
 * client links and from grouping links, and callers test membership against that cached set. Other
 * helpers resolve the path and connection for a local SQLToAccess database, set a filter type on
 * each question and answer from product-group and centralized rule data, prune tree branches that
 * hold no window nodes, and fill grille app and pattern objects from reader rows, reading newer
 * columns only on newer schema versions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using TormeVex.TerminalServer;
using ZALDETIA.LocalDataAccess;
using WeltaRia.BillOfMaterials;
using WeltaRia.Data.Cache;
using SharedDatabasesForTerminalServices = TormeVex.SharedDatabasesForTerminalServices;
using ZALDETIA.SecurityLibrary;
using ZALDETIA.TraceTool;
using FENMERO.ParadigmSqlRetry;
using System.Text;
using System.IO;
using System.Collections;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Returns top-level assemblies plus lookups keyed by assembly ID (child assemblies,
        /// instructions, parts, routing codes) and a two-level lookup keyed by assembly then part
        /// for part instructions. The database work sits in the delegate handed to RunCachedLookup
        /// under the BomTemplates cache type.
        /// </summary>
        public static BomTemplateAssignments GetBomTemplateAssignments(
            IInternalDataAccess dataAccess,
            OnDemandConnection conn,
            List<int> bomTemplateIDs)
        {
            // A null or empty ID list returns an object with six nulls, with no cache or
            // connection use, so callers must handle null members on this path.
            if (bomTemplateIDs == null || bomTemplateIDs.Count == 0)
            {
                return new BomTemplateAssignments(null, null, null, null, null, null);
            }

            // One joined string serves as both the cache key suffix and the SQL IN list, so the
            // key always names exactly the queried set. Order and duplicates are kept: [3,1] and
            // [1,3] give different keys even though they query the same rows.
            String joinedTemplateIds = String.Join(",", bomTemplateIDs);
            String key = $"BomTemplateStructure{KeySeparator}{joinedTemplateIds}";

            return RunCachedLookup(
                dataAccess.Cache,
                dataAccess.CacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.BomTemplates,
                key,
                delegate ()
                {
                    // structure holds only assemblies with no parent; each dictionary collects
                    // items under the assembly ID that owns them.
                    List<BomTemplateAssignment> structure = new List<BomTemplateAssignment>();
                    Dictionary<int, List<BomTemplateAssignment>> assembliesOnAssembly = new Dictionary<int, List<BomTemplateAssignment>>();
                    Dictionary<int, List<BomTemplateAssignment>> instructionsOnAssembly = new Dictionary<int, List<BomTemplateAssignment>>();
                    Dictionary<int, List<BomTemplateAssignment>> partsOnAssembly = new Dictionary<int, List<BomTemplateAssignment>>();
                    Dictionary<int, List<BomTemplateAssignment>> routingCodesOnAssembly = new Dictionary<int, List<BomTemplateAssignment>>();
                    // Outer key is the assembly ID, inner key the part ID, so instructions for the
                    // same part under two assemblies stay apart.
                    Dictionary<int, Dictionary<int, List<BomTemplateAssignment>>> instructionsOnPartOnAssembly = new Dictionary<int, Dictionary<int, List<BomTemplateAssignment>>>();

                    // One command is reused for all five queries. Each reader is disposed before
                    // CommandText changes and the next query runs, so only one reader is open on
                    // the connection at a time.
                    using (var command = conn.Connection.CreateCommand())
                    {
                        // Assemblies
                        command.CommandText = $@"SELECT l.sd2asm_ShortDescID, l.sd2asm_AssemblyID, l.sd2asm_ParentAssemblyID FROM BOM_ShortDescToAssembly l INNER JOIN BOM_Assemblies i ON i.asm_ID = l.sd2asm_AssemblyID WHERE l.sd2asm_ShortDescID IN ({joinedTemplateIds}) ORDER BY i.asm_AssemblyOrder ASC";
                        // Rows arrive in asm_AssemblyOrder, and since items are only appended,
                        // every list below keeps that order.
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Column 0 is the template ID and column 1 the linked object's ID;
                                // every query below uses the same two leading columns.
                                var item = new BomTemplateAssignment(reader.GetInt32(0), reader.GetInt32(1));
                                // A null parent marks a top-level assembly; any other value files
                                // the assembly as a child of that parent.
                                int? parentAssemblyId = ReadNullableInt(reader, 2);
                                if (!parentAssemblyId.HasValue)
                                {
                                    structure.Add(item);
                                }
                                else
                                {
                                    AddGroupedItem(assembliesOnAssembly, parentAssemblyId.Value, item);
                                }
                            }
                        }

                        // Instructions
                        command.CommandText = $@"SELECT l.sd2ai_ShortDescID, l.sd2ai_InstructionID, l.sd2ai_AssemblyID FROM BOM_ShortDescToAssemblyInstruction l INNER JOIN BOM_Instructions i ON i.inst_ID = l.sd2ai_InstructionID WHERE l.sd2ai_ShortDescID IN ({joinedTemplateIds}) ORDER BY i.inst_InstructionOrder ASC";
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var item = new BomTemplateAssignment(reader.GetInt32(0), reader.GetInt32(1));
                                // The owning assembly column is read with GetInt32 and no null
                                // check, so each row here must carry an assembly ID.
                                var keyAssemblyId = reader.GetInt32(2);
                                AddGroupedItem(instructionsOnAssembly, keyAssemblyId, item);
                            }
                        }

                        // Parts
                        command.CommandText = $@"SELECT l.sd2ap_ShortDescID, l.sd2ap_PartID, l.sd2ap_AssemblyID FROM BOM_ShortDescToAssemblyPart l INNER JOIN BOM_Parts i ON i.prt_ID = l.sd2ap_PartID WHERE l.sd2ap_ShortDescID IN ({joinedTemplateIds}) ORDER BY i.prt_PartOrder ASC";
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var item = new BomTemplateAssignment(reader.GetInt32(0), reader.GetInt32(1));
                                var keyAssemblyId = reader.GetInt32(2);
                                // Parts keep prt_PartOrder within each assembly's list.
                                AddGroupedItem(partsOnAssembly, keyAssemblyId, item);
                            }
                        }

                        // Routing Codes
                        command.CommandText = $@"SELECT l.sd2rc_ShortDescID, l.sd2rc_RoutingCodeID, l.sd2rc_AssemblyID FROM BOM_AssemblyToRoutingCode l INNER JOIN BOM_RoutingCodes i ON i.rc_ID = l.sd2rc_RoutingCodeID WHERE l.sd2rc_ShortDescID IN ({joinedTemplateIds}) ORDER BY i.rc_Order ASC";
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var item = new BomTemplateAssignment(reader.GetInt32(0), reader.GetInt32(1));
                                var keyAssemblyId = reader.GetInt32(2);
                                // Routing codes are grouped per assembly in rc_Order.
                                AddGroupedItem(routingCodesOnAssembly, keyAssemblyId, item);
                            }
                        }

                        // Part Instructions
                        command.CommandText = $@"SELECT l.sd2pi_ShortDescID, l.sd2pi_InstructionID, l.sd2pi_AssemblyID, l.sd2pi_PartID FROM BOM_ShortDescToPartInstruction l INNER JOIN BOM_Instructions i ON i.inst_ID = l.sd2pi_InstructionID WHERE l.sd2pi_ShortDescID IN ({joinedTemplateIds}) ORDER BY i.inst_InstructionOrder ASC";
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                var item = new BomTemplateAssignment(reader.GetInt32(0), reader.GetInt32(1));
                                var keyAssemblyId = reader.GetInt32(2);
                                var keyPartId = reader.GetInt32(3);

                                Dictionary<int, List<BomTemplateAssignment>> instructionsOnPart;
                                // The inner per-part dictionary is made on the first row for an
                                // assembly. Rows (assembly 5, part 9) and (assembly 5, part 12)
                                // give one entry for 5 with part keys 9 and 12.
                                if (!instructionsOnPartOnAssembly.TryGetValue(keyAssemblyId, out instructionsOnPart))
                                {
                                    instructionsOnPart = new Dictionary<int, List<BomTemplateAssignment>>();
                                    instructionsOnPartOnAssembly.Add(keyAssemblyId, instructionsOnPart);
                                }

                                AddGroupedItem(instructionsOnPart, keyPartId, item);
                            }
                        }
                    }

                    // Unlike the early return, this path always supplies non-null containers,
                    // which are empty when a query finds no rows.
                    return new BomTemplateAssignments(
                        structure,
                        assembliesOnAssembly,
                        instructionsOnAssembly,
                        partsOnAssembly,
                        routingCodesOnAssembly,
                        instructionsOnPartOnAssembly);
                });
        }

        /// <summary>
        /// Appends value to the list under groupKey and creates that list on first use. Values are
        /// never de-duplicated, and the list keeps arrival order.
        /// </summary>
        private static void AddGroupedItem<TGroupKey, TValue>(Dictionary<TGroupKey, List<TValue>> groups, TGroupKey groupKey, TValue value)
        {
            List<TValue> items;
            if (!groups.TryGetValue(groupKey, out items))
            {
                items = new List<TValue>();
                groups.Add(groupKey, items);
            }

            items.Add(value);
        }

        /// <summary>
        /// A DBNull field gives null; otherwise Convert.ToInt32 coerces the boxed value, so a
        /// decimal or numeric string column is accepted too.
        /// </summary>
        private static int? ReadNullableInt(IDataReader reader, int fieldIndex)
        {
            return reader.IsDBNull(fieldIndex) ? default(int?) : Convert.ToInt32(reader[fieldIndex]);
        }

        /// <summary>
        /// Same DBNull-to-null rule, with Convert.ToBoolean, so a numeric 0 or 1 also converts.
        /// </summary>
        private static bool? ReadNullableBoolean(IDataReader reader, int fieldIndex)
        {
            return reader.IsDBNull(fieldIndex) ? default(bool?) : Convert.ToBoolean(reader[fieldIndex]);
        }

        /// <summary>
        /// Returns null rather than an empty string for DBNull, so callers can tell a missing value
        /// from an empty one.
        /// </summary>
        private static string ReadNullableString(IDataReader reader, int fieldIndex)
        {
            return reader.IsDBNull(fieldIndex) ? null : Convert.ToString(reader[fieldIndex]);
        }

        #region Product Group Data Access

        /// <summary>
        /// Membership test against the cached set from GetClientGroupingIds, so repeated checks for
        /// the same client do not query again.
        /// </summary>
        internal static bool IsClientInPKClientGrouping(
            IDbConnection connection,
            DataProviderType? providerType,
            int groupID,
            ClientInfo client,
            DBSchemaVersions schemaVersion,
            Cache.FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings)
        {
             return GetClientGroupingIds(connection, providerType, client, schemaVersion, cache, cacheSettings).Contains(groupID);
        }

        /// <summary>
        /// A null client gives a new empty set that is never cached.
        /// </summary>
        internal static HashSet<int> GetClientGroupingIds(
            IDbConnection connection,
            DataProviderType? providerType,
            ClientInfo client,
            DBSchemaVersions schemaVersion,
            Cache.FENMEROObjectCache cache,
            DataAccessCacheTimeToLiveSettings cacheSettings)
        {
            if (client == null) { return new HashSet<int>(); }

            // string.Join treats null elements as empty strings, so an IntegrationID2 of null and
            // one of "" share a cache entry. The schema version and provider type are not part of
            // the key.
            return RunCachedLookup(
                cache,
                cacheSettings,
                DataAccessCacheTimeToLiveSettings.CacheTypes.PKClientGroupingIds,
                string.Join(KeySeparator, "PKClientGroupingIds", client.ClientID.ToString(), client.IntegrationID, client.IntegrationID2),
                delegate ()
                {
                    return GetClientGroupingIdsImplementation(connection, providerType, client, schemaVersion);
                });
        }

        /// <summary>
        /// Collects grouping IDs from two sources: rows linking the client itself, and rows linking
        /// any grouping the client belongs to. Duplicates from both merge in the HashSet.
        /// </summary>
        private static HashSet<int> GetClientGroupingIdsImplementation(
            IDbConnection connection,
            DataProviderType? providerType,
            ClientInfo client,
            DBSchemaVersions schemaVersion)
        {
            HashSet<int> groupIDs = new HashSet<int>();

            if (client != null)
            {
                // The NOLOCK table hint is added only when no provider type is given; any explicit
                // provider gets plain SQL.
                string sqlTableHintWithNoLock = providerType == null ? " with (NOLOCK)" : string.Empty;

                using (IDbCommand command = connection.CreateCommand())
                {
                    // A row matches on ClientID alone, or on IntegrationID plus IntegrationID2. A
                    // null @IntegrationID2 also matches stored rows whose IntegrationID2 is null
                    // or empty.
                    command.CommandText = "select PKClientGroupingID from PKClientGroupingsToClients" + sqlTableHintWithNoLock +
                        " where (ClientID = @ClientID or (IntegrationID = @IntegrationID and (IntegrationID2 = @IntegrationID2 or ((IntegrationID2 is null or IntegrationID2 = '') and @IntegrationID2 is null))))";
                    DBFactory.AddParameterGuid(command, "@ClientID", client.ClientID, providerType);
                    // From schema 102 the integration IDs are bound as Unicode strings, and before
                    // that as ANSI; both are capped at 50 characters.
                    if (schemaVersion >= DBSchemaVersions.Version102)
                    {
                        DBFactory.AddParameterUnicodeString(command, "@IntegrationID", client.IntegrationID, 50);
                        DBFactory.AddParameterUnicodeString(command, "@IntegrationID2", client.IntegrationID2, 50, true);
                    }
                    else
                    {
                        DBFactory.AddParameterAnsiString(command, "@IntegrationID", client.IntegrationID, 50);
                        DBFactory.AddParameterAnsiString(command, "@IntegrationID2", client.IntegrationID2, 50, true);
                    }

                    using (IDataReader dr = command.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            groupIDs.Add(dr.GetInt32(0));
                        }
                    }

                    // The second query runs only when the client lists groupings. It reads every
                    // grouping link row unfiltered and matches each one in memory through
                    // Groupings.Contains.
                    if (client.Groupings != null && client.Groupings.Count > 0)
                    {
                        command.CommandText = "select ClientGroupingID, IntegrationID, IntegrationID2, PKClientGroupingID from PKClientGroupingsToClientGroupings" + sqlTableHintWithNoLock;
                        // The second statement has no placeholders, so the client parameters are
                        // cleared before reusing the command.
                        command.Parameters.Clear();

                        using (IDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                Guid ID = DBFactory.GetGUID(providerType, dr["ClientGroupingID"]);
                                // Null integration columns become null strings before matching, so
                                // Contains compares against null instead of getting DBNull.
                                string integrationID = dr.IsDBNull(1) ? null : dr.GetString(1);
                                string integrationID2 = dr.IsDBNull(2) ? null : dr.GetString(2);
                                if (client.Groupings.Contains(ID, integrationID, integrationID2))
                                {
                                    groupIDs.Add(dr.GetInt32(3));
                                }
                            }
                        }
                    }
                }
            }

            return groupIDs;
        }
        #endregion

        #region Product Filtering Data Access

        /// <summary>
        /// The rule hash table is built only while it is empty, so later calls reuse it. A null key
        /// is replaced with a new ProductGroupKey, and ref lets the caller see it.
        /// </summary>
        internal static void BuildProductFilterRulesHash(CentralizedProductFilterRuleSet cpfRuleSets, ref ProductGroupKey oProductGroupKey)
        {
            if (cpfRuleSets.FilterRulesHash.Count == 0)
            {
                cpfRuleSets.BuildFilterRulesHashTable();
            }
            if (oProductGroupKey == null)
            {
                oProductGroupKey = new ProductGroupKey();
            }
        }
        #endregion

        #region QuickRef Data Access
        internal static string GetLocalSqlToAccessDBFullPath(string sqlToAccessDbRelativePath, ParadigmPlusAppConfig appConfig, string rootlocalDbPath)
        {
            // The caller's root is the default base folder.
            string sqlToAccessRootFolder = rootlocalDbPath;
            // The shared terminal-services base folder is used only when the app is configured for
            // it, SQLToAccess is among the shared databases, and the process runs in a terminal
            // session.
            if (appConfig.UseSharedAppFolderForTerminalServices &&
                appConfig.SharedDatabasesForTerminalServices.HasFlag(SharedDatabasesForTerminalServices.SQLToAccess) &&
                TerminalServer.IsTerminalSession())
            {
                sqlToAccessRootFolder = TerminalServer.GetTrueBaseDirectory();
            }
            // The helper may rewrite the file name and extension relative to the chosen root, so
            // later checks look at its result and not at the input.
            sqlToAccessDbRelativePath = SQLToAccessHelper.UpdateFileNameAndExtensionForSqlToAccessRelativePath(sqlToAccessDbRelativePath, sqlToAccessRootFolder);
            // The terminal-services root is applied only when the rewritten path ends in ".db3";
            // otherwise the caller's rootlocalDbPath is combined even if a shared root was chosen.
            if (sqlToAccessDbRelativePath.EndsWith(".db3"))
            {
                rootlocalDbPath = sqlToAccessRootFolder;
            }
            return Path.Combine(rootlocalDbPath, sqlToAccessDbRelativePath.Trim().TrimStart('\\'));
        }

        internal static IDbConnection GetLocalSQLToAccessDBConnection(string sqlToAccessDbRelativePath, string sqlToAccessPasswordAccessKey, ParadigmPlusAppConfig appConfig, string rootlocalDbPath)
        {
            string sqlToAccessDbFullPath = GetLocalSqlToAccessDBFullPath(sqlToAccessDbRelativePath, appConfig, rootlocalDbPath);

            int startIndexOfRelativePath = sqlToAccessDbFullPath.LastIndexOf(sqlToAccessDbRelativePath);
            string absolutePath = sqlToAccessDbFullPath.Substring(0, startIndexOfRelativePath);
            string uiDBrelativePath = sqlToAccessDbFullPath.Remove(0, startIndexOfRelativePath);

            return SQLToAccessHelper.GetSQLToAccessDBConnection(uiDBrelativePath, rootlocalDbPath, absolutePath, sqlToAccessPasswordAccessKey);
        }
        #endregion

        #region Setup Selection
        /// <summary>
        /// Sets FilterType and clears ActiveProductGroup on every question and answer. Filter
        /// lookups run in a fixed order, and later steps can override earlier ones. IsGrilleApp
        /// picks between grille and plain question and option key types.
        /// </summary>
        static private void LoadGrilleQuestionProductGroups(QuestionList questions, int WID, int WSID, int GID, bool IsGrilleApp,
                                        bool bUseProductGroups, ProductGroupKey oProductGroupKey, IInternalDataAccess DataAccess, FilteringTypes GrilleFilterType)
        {
            LinkedObjectsForProductGroupsFlags QuestionFilterTypeFlag;
            LinkedObjectsForProductGroupsFlags OptionFilterTypeFlagLoose;
            LinkedObjectsForProductGroupsFlags OptionRuleFilterTypeFlag;
            LinkedObjectsForProductGroupsFlags OptionFilterTypeFlagStrict;
            LinkedObjectsForProductGroups GridOptionFilterType;
            LinkedObjectsForProductGroups GridOptionFilterTypeAllCP;
            LinkedObjectsForProductGroups GridQuestionFilterType;
            LinkedObjectsForProductGroups GridQuestionFilterTypeAllCP;

            if (IsGrilleApp)   // For grille applications, find out which grille objects should be used.  Otherwise the questions and options should be shown.
            {
                QuestionFilterTypeFlag = LinkedObjectsForProductGroupsFlags.GrilleQuestion;
                OptionRuleFilterTypeFlag = LinkedObjectsForProductGroupsFlags.GrilleQuestionCentralizedFilterRule;
                OptionFilterTypeFlagLoose = LinkedObjectsForProductGroupsFlags.GrilleOption;
                OptionFilterTypeFlagStrict = LinkedObjectsForProductGroupsFlags.GrilleOptionStrict;
                GridOptionFilterType = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndGrilleOption;
                GridOptionFilterTypeAllCP = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndGrilleOptionAllCPOnly;
                GridQuestionFilterType = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndGrilleQuestion;
                GridQuestionFilterTypeAllCP = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndGrilleQuestionAllCPOnly;
            }
            else
            {
                QuestionFilterTypeFlag = LinkedObjectsForProductGroupsFlags.Question;
                OptionRuleFilterTypeFlag = LinkedObjectsForProductGroupsFlags.QuestionCentralizedFilterRule;
                OptionFilterTypeFlagLoose = LinkedObjectsForProductGroupsFlags.Option;
                OptionFilterTypeFlagStrict = LinkedObjectsForProductGroupsFlags.OptionStrict;
                GridOptionFilterType = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndOption;
                GridOptionFilterTypeAllCP = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndOptionAllCPOnly;
                GridQuestionFilterType = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndQuestion;
                GridQuestionFilterTypeAllCP = LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndQuestionAllCPOnly;
            }

            // Each lookup kind is enabled only when product groups are on and that flag is among
            // the filter types in use.
            bool bUseQuestionProductGroups = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(QuestionFilterTypeFlag, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bUseOptionProductGroupsLoose = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(OptionFilterTypeFlagLoose, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bUseOptionProductGroupsStrict = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(OptionFilterTypeFlagStrict, DataAccess.UsedProductGroupObjectFilterTypes);
            bool bUseOptionProductGroupsRule = bUseProductGroups && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(OptionRuleFilterTypeFlag, DataAccess.UsedProductGroupObjectFilterTypes);

            CentralizedProductFilterRuleSet oCPFRuleSets = DataAccess.CPFRs;
            // The centralized-rule paths need a non-empty rule set whose used types include the
            // grille question or grille option rule flag.
            bool bUseQuestionProductGroupsAllCP = (oCPFRuleSets != null && oCPFRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleQuestionCentralizedFilterRule, oCPFRuleSets.UsedFilterTypes));
            bool bUseOptionProductGroupsRuleAllCP = (oCPFRuleSets != null && oCPFRuleSets.Count > 0 && LinkedObjectsForProductGroupStatic.LinkedObjectFilterTypeIsUsed(LinkedObjectsForProductGroupsFlags.GrilleOptionCentralizedFilterRule, oCPFRuleSets.UsedFilterTypes));

            // The rule hash must exist before DetermineObjectRuleFilterType runs below. A key
            // created here replaces only this method's local copy.
            if (bUseQuestionProductGroupsAllCP || bUseOptionProductGroupsRuleAllCP)
            {
                BuildProductFilterRulesHash(oCPFRuleSets, ref oProductGroupKey);
            }

            FilteringTypes ft;
            foreach (Question q in questions)
            {
                // Reset per question so neither a result nor an active product group carries over
                // from the previous one.
                ft = 0;
                q.ActiveProductGroup = null;
                if (bUseQuestionProductGroups)
                {
                    // The path-specific key (window set, window, group, question) is tried first.
                    oProductGroupKey.SetData(GridQuestionFilterType, WSID, WID, GID, q.QuestionID);
                    ft = GetObjectFilterType(DataAccess, oProductGroupKey, q);
                }
                // The question-only key is tried only if the path lookup returned 0. This fallback
                // is gated by the option rule flag.
                if (bUseOptionProductGroupsRule && ft == 0)
                {
                    oProductGroupKey.SetData(GridQuestionFilterTypeAllCP, q.QuestionID);
                    ft = GetObjectFilterType(DataAccess, oProductGroupKey, q);
                }
                // For grille apps whose grille filter is None or Blocked, the rule set result
                // overwrites whatever the product-group lookups found.
                if (IsGrilleApp && (GrilleFilterType == FilteringTypes.None || GrilleFilterType == FilteringTypes.Blocked) && bUseQuestionProductGroupsAllCP)
                {
                    oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectGroupedByPathAndGrilleQuestionAllCPOnly, q.QuestionID, null, null, null);
                    ft = oCPFRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                }
                // Assigned before the answer loop because each answer's rule step reads the
                // question's final FilterType.
                q.FilterType = ft;
                foreach (Answer a in q.Answers)
                {
                    ft = 0;
                    a.ActiveProductGroup = null;
                    if (bUseOptionProductGroupsLoose)
                    {
                        // Answers follow the same cascade: a path-specific key with question and
                        // answer IDs, then an answer-only key when that gives 0.
                        oProductGroupKey.SetData(GridOptionFilterType, WSID, WID, GID, q.QuestionID, a.ID);
                        ft = GetObjectFilterType(DataAccess, oProductGroupKey, a);
                    }
                    if (bUseOptionProductGroupsStrict && ft == 0)
                    {
                        oProductGroupKey.SetData(GridOptionFilterTypeAllCP, a.ID);
                        ft = GetObjectFilterType(DataAccess, oProductGroupKey, a);
                    }
                    // The answer rule step runs only when its question ended as None or Blocked,
                    // and it overrides the earlier answer result.
                    if (IsGrilleApp && (q.FilterType == FilteringTypes.None || q.FilterType == FilteringTypes.Blocked) && bUseOptionProductGroupsRuleAllCP)
                    {
                        oProductGroupKey.SetData(LinkedObjectsForProductGroups.LinkedObjectGroupedByGrilleQuestionAndOptionAllCPOnly, q.QuestionID, a.ID, null, null);
                        ft = oCPFRuleSets.DetermineObjectRuleFilterType(oProductGroupKey);
                    }
                    a.FilterType = ft;
                }
            }
        }

        /// <summary>
        /// Resolves a filter type through the product-group helper, scoped by the data access's
        /// product groups, client ID and business segment code.
        /// </summary>
        static internal FilteringTypes GetObjectFilterType(IInternalDataAccess dataAccess, ProductGroupKey productGroupKey, ProductGroupInterface filterObject)
        {
            return dataAccess.ProductGroupHelper.GetObjectFilterType(dataAccess.ProductGroups, productGroupKey, dataAccess.ClientID, dataAccess.BusinessSegmentCode, filterObject);
        }
        /// <summary>
        /// Removes every non-window node that ends up with no children, recursing first. If A's
        /// only child B has no children, B is removed, then A is emptied and removed too. Window
        /// nodes are always kept, and any other node must be a NormalTreeNode.
        /// </summary>
        static internal void TrimTreeNodesWithoutWindowSetNodes(System.Collections.IList Tree)
        {
            TreeNode node;
            // Walking backward keeps RemoveAt from shifting entries that have not been visited
            // yet.
            for (int i = Tree.Count - 1; i >= 0; i--)
            {
                node = (TreeNode)Tree[i];
                if (node.NodeType != TreeNodeType.Window)  // The trim should apply only to normal (non-window) tree nodes
                {
                    NormalTreeNode nNode = (NormalTreeNode)node;
                    if (nNode.Children != null)
                    {
                        TrimTreeNodesWithoutWindowSetNodes(nNode.Children);
                    }
                    if (nNode.Children == null || nNode.Children.Count == 0)
                    {
                        Tree.RemoveAt(i);
                    }
                }
            }
        }
        /// <summary>
        /// The concrete grille app type comes from the Moniker column. Numeric columns go through
        /// decimal to float, so each must be non-null, because Convert.ToDecimal throws on DBNull.
        /// </summary>
        private static AGrilleApp CreateGrilleAppFromDataReader(int GAI, IDataReader DataReader, bool UseGenericGrilleAppObject, IInternalDataAccess DataAccess, bool readHoverText)
        {
            AGrilleApp NewGrilleApp;
            string sObjectTypeName = DataReader["Moniker"].ToString();
            object objValue;

            NewGrilleApp = GetGrilleAppClass(GAI, sObjectTypeName, UseGenericGrilleAppObject, DataAccess);
            NewGrilleApp.BarThickness = (float)Convert.ToDecimal(DataReader["BarThickness"]);
            NewGrilleApp.ExteriorOffset = (float)Convert.ToDecimal(DataReader["ExteriorOffset"]);
            NewGrilleApp.InteriorOffset = (float)Convert.ToDecimal(DataReader["InteriorOffset"]);
            NewGrilleApp.InternalOffset = (float)Convert.ToDecimal(DataReader["InternalOffset"]);
            NewGrilleApp.LightSpeedOffsetHead = (float)Convert.ToDecimal(DataReader["LightSpeedOffsetHead"]);
            NewGrilleApp.LightSpeedOffsetSide = (float)Convert.ToDecimal(DataReader["LightSpeedOffsetSide"]);
            NewGrilleApp.MinDistance = (float)Convert.ToDecimal(DataReader["MinDistance"]);
            NewGrilleApp.TDL = Convert.ToBoolean(DataReader["TDL"]);
            NewGrilleApp.Order = Convert.ToInt32(DataReader["GrilleAppOrder"]);
            // Display text is translated by table, grille app ID and field name.
            NewGrilleApp.DisplayName = Translate(DataReader["DisplayName"].ToString(), TranslationTables.Grille_Grille_Apps, NewGrilleApp.GAI.ToString(),
                                                 "DisplayName", DataAccess.EnableTranslator, DataAccess.Translator);
            // Help columns exist from schema 10; a null value leaves the property at its default.
            if (DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Version10)
            {
                objValue = DataReader["HelpImage"];
                if (objValue != System.DBNull.Value) NewGrilleApp.HelpImage = objValue.ToString().Trim();
                objValue = DataReader["HelpDescription"];
                if (objValue != System.DBNull.Value) NewGrilleApp.HelpDescription = Translate(objValue.ToString(),
                                                                                            TranslationTables.Grille_Grille_Apps, GAI.ToString(),
                                                                                            "HelpDescription", DataAccess.EnableTranslator,
                                                                                            DataAccess.Translator).Trim();
            }
            // Hover text is read only when the caller asks and the schema is 88 or later. A null
            // becomes an empty string through DBNull.ToString before translation.
            if (readHoverText && DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Version88)
            {
                NewGrilleApp.HoverText = Translate(DataReader["HoverText"].ToString(),
                                                   TranslationTables.Grille_Grille_Apps_Hover_Text,
                                                   GAI.ToString(), "Text", DataAccess.EnableTranslator,
                                                   DataAccess.Translator).Trim();
            }
            return NewGrilleApp;
        }
        /// <summary>
        /// Builds a grille pattern the same way: the type comes from Moniker, then display name and
        /// order are set, then version-gated optional columns.
        /// </summary>
        private static AGrillePattern CreateGrillePatternFromDataReader(int GPI, IDataReader DataReader, bool UseGenericGrillePatternObject, IInternalDataAccess DataAccess)
        {
            AGrillePattern NewGrillePattern;
            string sObjectTypeName = DataReader["Moniker"].ToString();
            object objValue;
            NewGrillePattern = GetGrillePatternClass(GPI, sObjectTypeName, UseGenericGrillePatternObject, DataAccess);
            NewGrillePattern.DisplayName = Translate(DataReader["DisplayName"].ToString(), TranslationTables.Grille_Grille_Patterns, NewGrillePattern.GPI.ToString(), "DisplayName",
                                                    DataAccess.EnableTranslator, DataAccess.Translator);
            NewGrillePattern.Order = Convert.ToInt32(DataReader["GrillePatternOrder"]);
            // Backend name, standard flag and parent pattern columns exist from schema 63, and a
            // null leaves each property untouched.
            if (DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Version63)
            {
                objValue = DataReader["BackendName"];
                if (objValue != System.DBNull.Value) NewGrillePattern.BackendName = objValue.ToString().Trim();
                objValue = DataReader["IsStandardPattern"];
                if (objValue != System.DBNull.Value) NewGrillePattern.IsStandardGrillePattern = Convert.ToBoolean(objValue);
                objValue = DataReader["ParentGrillePatternID"];
                if (objValue != System.DBNull.Value) NewGrillePattern.ParentGrillePatternID = Convert.ToInt32(objValue);
            }
            // Help image and description follow the same schema 10 rule as for grille apps.
            if (DataAccess.CurrentSchemaVersion >= DBSchemaVersions.Version10)
            {
                objValue = DataReader["HelpImage"];
                if (objValue != System.DBNull.Value) NewGrillePattern.HelpImage = objValue.ToString().Trim();
                objValue = DataReader["HelpDescription"];
                if (objValue != System.DBNull.Value) NewGrillePattern.HelpDescription = Translate(objValue.ToString(), TranslationTables.Grille_Grille_Patterns,
                                                                                              GPI.ToString(), "HelpDescription",
                                                                                              DataAccess.EnableTranslator, DataAccess.Translator).Trim();
            }
            return NewGrillePattern;
        }
        #endregion
    }
}
