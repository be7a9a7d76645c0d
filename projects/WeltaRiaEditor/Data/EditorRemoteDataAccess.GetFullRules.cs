/*
 * Loads rule definitions from a SQL Server database and assembles them, per rule list, into
 * ordered rule trees, together with the supporting records the rules refer to. The GetFullRules
 * overloads resolve a rule list ID or a rule type and then call GetFullRulesForRuleOrRuleList.
 * That method reads the rule list headers, makes sure a RuleSupportRecords cache fits their type
 * and price book, and reads all matching rules flat. It then stamps list attributes onto each
 * rule, loads actions, conditions and questions onto the same rule objects, and finally builds one
 * tree per non-empty list. The support-record, price-mod, custom-calculation and lookup-table
 * helpers follow a common pattern: a public method opens its own connection and hands it to a
 * private static overload. That overload runs the queries and maps reader columns to objects.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Collections.Generic;
using WeltaRiaEditor.Common;
using WeltaRiaEditor.CommonRules;
using WeltaRiaEditor.Data.Helpers;
using PKTools;
using PKTools.Business;
using PKTools.Utilities;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// Implementation of the data-access layer of the Rules Engine.
    /// Accesses the actual database directly.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Rule Globals

		/// <summary>
		/// Passes -1 for both price book and parametric ID and no cached support records, so the
		/// shared loader always fetches fresh support records for whatever list is found.
		/// </summary>
		public RuleDefinitionList GetFullRules(SimpleRuleTypes type)
        {
            return GetFullRules(type, -1, -1, null);
        }

        public RuleDefinitionList GetFullRules(SimpleRuleTypes type, int priceBookID, int parametricID, RuleSupportRecords supportingRecords)
        {
            int ruleListID = 0;
            // This connection only resolves the list ID and is disposed before rule loading
            // starts, because the loader below opens its own connection.
            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                ruleListID = PKToolsDataAccess.PKToolsDataAccess.GetRuleListID(sqlConn, type, priceBookID, parametricID, -1, -1, -1, -1, -1, true);
            }
            return GetFullRules(ruleListID, supportingRecords);
        }

        /// <summary>
        /// Loads one list by ID. The loader returns at most one entry here and drops lists with no
        /// rules, so a missing or empty list yields a new empty RuleDefinitionList rather than
        /// null.
        /// </summary>
        public RuleDefinitionList GetFullRules(int ruleListID, RuleSupportRecords supportingRecords)
        {
            return GetFullRulesForRuleOrRuleList(new RuleLoadParameters(RuleLoadCases.RuleList, ruleListID), supportingRecords).FirstOrDefault()
                ?? new RuleDefinitionList();
        }

        /// <summary>
        /// Loads every rule list of a type, sharing one support-record set across all of them. The
        /// support records are fetched with price book -1; if IsCorrectCache rejects them for the
        /// first loaded list's type and price book, the loader reloads them. Returns an empty list
        /// when the type has no rule lists.
        /// </summary>
        public List<RuleDefinitionList> GetFullRules(SimpleRuleTypes type, BOMSupportRecords bomSupportRecords)
        {
            System.Collections.Generic.List<int> ruleListIDs = null;
            List<RuleDefinitionList> ruleListsForType = new List<RuleDefinitionList>();
            RuleSupportRecords supportingRecords = null;

            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                // The IDs only serve as an existence check; the loader re-selects the lists by
                // type itself.
                ruleListIDs = GetAllRuleListIDsForType(sqlConn, type);
                if (ruleListIDs != null && ruleListIDs.Count > 0)
                {
                    supportingRecords = GetRuleSupportRecords(sqlConn, type, -1, bomSupportRecords);                
                }
            }
            if (ruleListIDs != null && ruleListIDs.Count > 0)
            {
                ruleListsForType = GetFullRulesForRuleOrRuleList(new RuleLoadParameters(RuleLoadCases.RuleListsByType, type), supportingRecords);
                // The loader already skips lists without rules. A built tree can still end up with
                // zero items after RemoveEmptyGroups, and those are dropped here.
                ruleListsForType.RemoveAll(x => x.Count == 0);
            }
            return ruleListsForType;
        }

        /// <summary>
        /// Returns the RuleListID of every row whose RuleType equals the enum's integer value, in
        /// reader order; the list is empty, never null, when nothing matches.
        /// </summary>
        private static List<int> GetAllRuleListIDsForType(SqlConnection pplusConn, SimpleRuleTypes ruleType)
        {
            List<int> allRLIDs = new List<int>();
            using (SqlCommand allRuleListsForBOM = new SqlCommand("SELECT RuleListID FROM RuleList WHERE RuleType = @rt ", pplusConn))
            {
                allRuleListsForBOM.Parameters.AddWithValue("rt", (int)ruleType);
                using (SqlDataReader rd = allRuleListsForBOM.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        int currentRuleListID = (int)rd["RuleListID"];
                        allRLIDs.Add(currentRuleListID);
                    }
                }
            }
            return allRLIDs;
        }

        /// <summary>
        /// Does the full load for any RuleLoadCases value. The steps are: list headers, consistency
        /// check, support cache, flat rules, per-list grouping and stamping, then actions,
        /// conditions and questions. The trees are built after the connection is closed. Throws
        /// InvalidOperationException when lists of different types or price books come back
        /// together, and ApplicationException when a rule targets a question that is not in the
        /// database.
        /// </summary>
        private List<RuleDefinitionList> GetFullRulesForRuleOrRuleList(RuleLoadParameters rlp, RuleSupportRecords supportingRecords)
        {
            // Despite its name, this map is keyed by each rule's own RuleID. It is handed to
            // action loading and tree building to find rules by ID.
            var rulesByListID = new Dictionary<int, RuleDefinition>();
            List<Tuple<RuleListDetails, List<RuleDefinition>>> ruleTreesPerList;
            var emptyRuleLists = new List<RuleDefinitionList>();

            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                var ruleLists = LoadFromRuleList(sqlConn, rlp);

                // No matching rule list: return an empty result without loading support records or
                // rules.
                if (ruleLists.Count == 0)
                {
                    return emptyRuleLists;
                }

                // One support-record set and one RuleListType serve the whole load, so every list
                // must share the first list's type and price book.
                if (ruleLists.Any(x => x.RuleType != ruleLists[0].RuleType ||
                    x.PriceBookID != ruleLists[0].PriceBookID))
                {
                    throw new InvalidOperationException("Cannot simultaneously load multiple rule lists " +
                        "of different types or different price books.");
                }
                // A single-rule request may arrive without a list ID; it is taken from the loaded
                // header so that later queries, which filter by RuleListID for this case, have it.
                if (rlp.Case == RuleLoadCases.SingleRule)
                {
                    rlp.RuleListID = ruleLists[0].RuleListID;
                }
                // Later steps depend on this being set: the by-type rule query and the limitation
                // check read RuleListType.Value.
                rlp.RuleListType = ruleLists[0].RuleType;

                // A caller's cache is reused only when it matches the first list's type and price
                // book; otherwise it is rebuilt with null BOM records, so BOM rule types reload
                // their BOM records here.
                if (supportingRecords == null || 
                    !supportingRecords.IsCorrectCache(ruleLists[0].RuleType, ruleLists[0].PriceBookID))
                {
                    supportingRecords = GetRuleSupportRecords(sqlConn, 
                        ruleLists[0].RuleType, ruleLists[0].PriceBookID, null);
                }

                RuleDefinitionList rulesFlattened = GetRulesFromRuleOrRuleList(sqlConn, rlp);

                // Dictionary.Add throws ArgumentException if two loaded rows share a RuleID.
                rulesByListID = new Dictionary<int, RuleDefinition>(rulesFlattened.Count);
                foreach (RuleDefinition rule in rulesFlattened)
                {
                    rulesByListID.Add(rule.RuleID, rule);
                }

                ruleTreesPerList = new List<Tuple<RuleListDetails, List<RuleDefinition>>>(
                    ruleLists.Count);

                foreach (RuleListDetails ruleList in ruleLists)
                {
                    // Rules are grouped by list and sorted ascending by the decimal RuleOrder; for
                    // example, orders 3, 1 and 2.5 in one list come out as 1, 2.5, 3.
                    var hierarchicalRulesForList = rulesFlattened
                        .Where(x => x.RuleListID == ruleList.RuleListID)
                        .OrderBy(x => x.RuleOrder)
                        .ToList();

                    ruleTreesPerList.Add(new Tuple<RuleListDetails, List<RuleDefinition>>(ruleList, 
                        hierarchicalRulesForList));

                    // These are the same objects as in rulesFlattened and rulesByListID, so the
                    // stamped type, parametric and price book values are visible through every
                    // collection.
                    foreach (RuleDefinition rule in hierarchicalRulesForList)
                    {
                        rule.RuleType = ruleList.RuleType;
                        rule.ParametricID = ruleList.ParametericID;
                        rule.PriceBookID = ruleList.PriceBookID;
                    }
                }

                // The action, condition and question queries run only when at least one rule was
                // read.
                if (rulesFlattened.Count != 0)
                {
                    this.LoadFromRuleActions(sqlConn, rlp, rulesByListID, supportingRecords);
                    this.LoadFromRuleConditions(sqlConn, rlp, rulesFlattened, supportingRecords);
                    // Questions are fetched as a dictionary keyed by question ID. Rules loaded
                    // with placeholder question objects are pointed at these instances below.
                    var ruleQuestions = GetSimpleRuleQuestions(sqlConn, 0, rlp, RuleLookupUseTypes.DrawingParametrics, 0);

                    // fill in missing question details from questions loaded in support records                    
                    foreach (RuleDefinition rule in rulesFlattened)
                    {
                        if (rule.ActionInformation.TargetQuestion != null)
                        {
                            SimpleRuleQuestion realTarget;
                            // An unknown target question aborts the whole load with a message
                            // naming both the rule and the question ID.
                            if (!ruleQuestions.TryGetValue(rule.ActionInformation.TargetQuestion.ID, out realTarget))
                            {
                                realTarget = null;
                                throw new ApplicationException("Rule ID # " + rule.RuleID + " references a simple " +
                                    "rule question with ID # " + rule.ActionInformation.TargetQuestion.ID + " that was " +
                                    "missing from the database.  This should be corrected by deleting that rule and " +
                                    "recreating it.");
                            }
                            else
                            {
                                rule.ActionInformation.TargetQuestion = realTarget;
                            }
                        }
                        if (rule.ConditionInformation != null)
                        {
                            // Each condition's Source question is swapped for the loaded instance.
                            // The dictionary indexer throws KeyNotFoundException when the source
                            // ID is absent.
                            foreach (SimpleRule condition in rule.AllConditionsAsFlatList)
                            {
                                if (condition.Source != null)
                                {
                                    var realSource = ruleQuestions[condition.Source.ID];
                                    condition.Source = realSource;
                                }
                            }
                        }
                    }

                    // Runs after question resolution, using the same connection and load
                    // parameters.
                    LoadFromSimpleRuleConditions(sqlConn, rlp, rulesFlattened);
                    if (rulesFlattened.Count > 0)
                    {
                        // Limitation translations are loaded only for limitation rule types;
                        // RuleListType was set above, so Value is safe to read here.
                        if (LimitationRuleHelper.IsLimitationRule(rlp.RuleListType.Value))
                        {
                            LoadFromRuleActionsLimitationsTranslations(sqlConn, rlp, rulesFlattened);
                        }
                    }
                }
            }

            // The output is assembled after the connection is disposed, only from rules already in
            // memory.
            var outputList = new List<RuleDefinitionList>();

            foreach (var ruleTreePairing in ruleTreesPerList)
            {
                // Lists without rules produce no entry, so the output can have fewer entries than
                // there were rule list headers.
                if (ruleTreePairing.Item2.Count == 0)
                {
                    // skip it if it has no rules
                    continue;
                }

                RuleDefinitionList treedRule;
                // A single rule is returned flat as loaded. Every other case builds a hierarchy
                // with BuildRuleTree over the RuleID map and the ordered rules of this list, then
                // removes empty groups.
                if (rlp.Case == RuleLoadCases.SingleRule)
                {
                    treedRule = new RuleDefinitionList();
                    treedRule.AddRange(ruleTreePairing.Item2);
                }
                else
                {
                    treedRule = this.BuildRuleTree(rulesByListID, ruleTreePairing.Item2);
                    treedRule.RemoveEmptyGroups();
                }
                // Each result list carries the BOM target and drawing parametric details of its
                // rule list header.
                treedRule.BOMTargetID = ruleTreePairing.Item1.BomTargetID;
                treedRule.BOMTargetName = ruleTreePairing.Item1.BomTargetName;
                treedRule.DrawingParametricID = ruleTreePairing.Item1.ParametericID;
                treedRule.DrawingParametricName = ruleTreePairing.Item1.ParametericBackendName;
                outputList.Add(treedRule);
            }

            return outputList;
        }
        

        #endregion


        #region Rule Loading

        /// <summary>
        /// A ruleID of 0 means "load the whole list"; any other value loads that one rule, and
        /// ruleListID narrows it to its list.
        /// </summary>
        public RuleDefinitionList GetRulesFromRuleOrRuleList(int ruleID, int ruleListID)
        {
            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                RuleLoadParameters rlp;
                if (ruleID == 0)
                {
                    rlp = new RuleLoadParameters(RuleLoadCases.RuleList, ruleListID);
                }
                else
                {
                    rlp = new RuleLoadParameters(RuleLoadCases.SingleRule, ruleID)
                        {
                            RuleListID = ruleListID
                        };
                }
                return GetRulesFromRuleOrRuleList(sqlConn, rlp);
            }
        }

        /// <summary>
        /// Builds one SELECT on Rules whose WHERE clause depends on rlp.Case and maps each row to a
        /// RuleDefinition, in reader order. The rules are not ordered or linked here.
        /// </summary>
        private static RuleDefinitionList GetRulesFromRuleOrRuleList(SqlConnection connection, RuleLoadParameters rlp)
        {
            RuleDefinitionList ret = new RuleDefinitionList();
            using (var cmd = connection.CreateCommand())
            {
                // The reader below reads by ordinal, so this column order must stay in step with
                // it: 0 Description, 1 IsGroup, 2 ParentID, 3 RuleID, 4 RuleOrder, 5 Disabled, 6
                // GroupName, 7 PriceModType, 8 ValidateFullPartNumber, 9 SplitPoint, 10
                // RuleListID.
                string query = "SELECT Description, IsGroup, ParentID, RuleID, RuleOrder, Disabled, GroupName, " +
                    "PriceModType, ValidateFullPartNumber, SplitPoint, RuleListID";
                query += " FROM Rules WITH (NOLOCK)";
                switch (rlp.Case)
                {
                    case RuleLoadCases.SingleRule:
                        query += " WHERE RuleListID = @RuleListID AND RuleID = @RuleID";
                        // RuleListID and RuleID are nullable; Value throws
                        // InvalidOperationException if the caller left either unset.
                        cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                        cmd.Parameters.Add("@RuleID", SqlDbType.Int).Value = rlp.RuleID.Value;
                        break;
                    case RuleLoadCases.RuleList:
                        query += " WHERE RuleListID = @RuleListID";
                        cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                        break;
                    case RuleLoadCases.RuleListsByType:
                        // The by-type case reads the rules of every list of that type in one
                        // query; RuleListType must be set.
                        query += " WHERE RuleListID IN (SELECT RL.RuleListID FROM RuleList RL WHERE RL.RuleType = @RuleListType)";
                        cmd.Parameters.Add("@RuleListType", SqlDbType.Int).Value = (int)rlp.RuleListType.Value;
                        break;
                    default:
                        // Any other load case is rejected.
                        throw new NotImplementedException();
                }
                cmd.CommandText = query;
                // 900 seconds, that is 15 minutes, well above SqlCommand's 30-second default.
                cmd.CommandTimeout = 900;
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        RuleDefinition rule = new RuleDefinition();
                        // A NULL description is stored as an empty string.
                        if (!rd.IsDBNull(0))
                        {
                            rule.Description = rd.GetString(0);
                        }
                        else
                        {
                            rule.Description = "";
                        }
                        rule.IsGroup = rd.GetBoolean(1);
                        // IsGroup, ParentID, RuleID, RuleOrder and RuleListID are read without
                        // null checks, so a NULL there throws SqlNullValueException.
                        rule.ParentID = rd.GetInt32(2);
                        rule.RuleID = rd.GetInt32(3);
                        rule.RuleOrder = rd.GetDecimal(4);
                        if (!rd.IsDBNull(5))
                        {
                            rule.Disabled = rd.GetBoolean(5);
                        }
                        else
                        {
                            rule.Disabled = false;
                        }
                        if (!rd.IsDBNull(6))
                        {
                            rule.GroupName = rd.GetString(6);
                        }
                        if (!rd.IsDBNull(7))
                        {
                            // PriceModType is read with GetByte, so the column must be a tinyint;
                            // the byte is cast straight to the enum.
                            rule.PriceModType = (PriceModTypes)rd.GetByte(7);
                        }
                        if (!rd.IsDBNull(8))
                        {
                            // The bit column becomes 1 for true and 0 for false.
                            rule.ValidateFullPartNumber = Convert.ToInt32(rd.GetBoolean(8));
                        }
                        if (!rd.IsDBNull(9))
                        {
                            rule.SplitPoint = rd.GetInt32(9);
                        }

                        rule.RuleListID = rd.GetInt32(10);

                        ret.Add(rule);

                    }
                }
            }
            return ret;
        }
        #endregion

        #region Rule Supporting Records
        /// <summary>
        /// Opens a connection and delegates; recordsForBOM may be null, in which case BOM rule
        /// types load their own BOM records.
        /// </summary>
        public RuleSupportRecords GetRuleSupportRecords(SimpleRuleTypes ruleType, int priceBookID, 
            BOMSupportRecords recordsForBOM)
        {
            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                return GetRuleSupportRecords(sqlConn, ruleType, priceBookID, recordsForBOM);
            }
        }

        /// <summary>
        /// Builds the records a rule type needs, branching on type: custom functions, custom
        /// calculations, step sets, price mods, lookup tables, detail drawings, drawing parametrics
        /// and entry door groups. Only the kinds relevant to ruleType are queried.
        /// </summary>
        private static RuleSupportRecords GetRuleSupportRecords(SqlConnection pplusConn, 
            SimpleRuleTypes ruleType, int priceBookID, BOMSupportRecords recordsForBOM)
        {
            // The collections below start empty, so types that load nothing still get non-null
            // lists. DetailDrawings, DrawingParametrics and EntryDoorGroups are not set here and
            // are filled only for their rule types.
            var loadedData = new RuleSupportRecords();
            loadedData.RuleType = ruleType;
            loadedData.PriceBookID = priceBookID;
            loadedData.CustomConditions = new CustomFunctionList();
            loadedData.CustomActions = new CustomFunctionList();
            loadedData.CustomValues = new CustomFunctionList();
            loadedData.CustomCalculations = new CustomCalculationList();
            loadedData.RuleLookupTables = new RuleLookupList();
            loadedData.StepSets = new StepSetList();
            loadedData.PriceMods = new PriceModList();
            loadedData.BOMSupportRecords = recordsForBOM;

            bool ruleTypeIsBOM = BOMHelperFunctions.IsBOMSimpleRuleType(ruleType);

            if (ruleTypeIsBOM &&  recordsForBOM == null)
            {
                loadedData.BOMSupportRecords = GetBOMSupportRecords(pplusConn);
            }

            // BOM rules take their conditions and values from the BOM records. CustomActions stays
            // the empty list assigned above.
            if (ruleTypeIsBOM)
            {
                loadedData.CustomConditions = loadedData.BOMSupportRecords.CustomConditions;
                loadedData.CustomValues = loadedData.BOMSupportRecords.CustomValues;
                // note Custom Actions are not supported on BOM rules
            }
            else
            {
                // Only pricing rules filter custom functions by price book; every other type
                // queries with 0.
                int pb = RuleDefinition.IsPricingRule(ruleType) ? priceBookID : 0;

                CustomFunctionTypes actions;
                CustomFunctionTypes conditions;
                CustomFunctionTypes values;
                CustomFunction.GetCustomFunctionTypesForRuleType(ruleType, out actions, out conditions, out values);

                // Unknown means the type has no function of that kind, and the matching list stays
                // empty.
                if (actions != CustomFunctionTypes.Unknown)
                {
                    loadedData.CustomActions = GetCustomFunctions(pplusConn, 
                        new List<CustomFunctionTypes>() { actions }, pb, detailedMetaNeeded: false,
                        excludeLoadingFromResource: false);
                }
                if (conditions != CustomFunctionTypes.Unknown)
                {
                    loadedData.CustomConditions = GetCustomFunctions(pplusConn,
                        new List<CustomFunctionTypes>() { conditions }, pb, detailedMetaNeeded: false,
                        excludeLoadingFromResource: false);
                }
                if (values != CustomFunctionTypes.Unknown)
                {
                    loadedData.CustomValues = GetCustomFunctions(pplusConn,
                        new List<CustomFunctionTypes>() { values }, pb, detailedMetaNeeded: false,
                        excludeLoadingFromResource: false);
                }
            }

            // Custom calculations use priceBookID as passed, not the pb value chosen above.
            if (RuleDefinition.RuleTypeSupportsCustomCalculationConditions(ruleType) ||
                RuleDefinition.RuleTypeSupportsCustomCalculationLookupTables(ruleType))
            {
                loadedData.CustomCalculations = GetCustomCalculationsForType(pplusConn, ruleType, priceBookID);
            }

            if (ruleType == SimpleRuleTypes.StepSets)
            {
                // needed to edit rules list
                loadedData.StepSets = GetStepSets(pplusConn);
            }

            // For pricing, the price mods of the book are loaded first so that each pricing lookup
            // table can be linked to its mod by ID.
            if (RuleDefinition.IsPricingRule(ruleType))
            {
                // needed to edit rules list
                loadedData.PriceMods = GetAllPriceMods(pplusConn, priceBookID);

                loadedData.RuleLookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.Pricing, 0, priceBookID);
                foreach (RuleLookup table in loadedData.RuleLookupTables)
                {
                    // A PriceModID of 0 or less is treated as "no mod" and the table's PriceMod is
                    // left as is.
                    if (table.PriceModID > 0)
                    {
                        table.PriceMod = loadedData.PriceMods.FindByID(table.PriceModID);
                    }
                }
            }
            else if (LimitationRuleHelper.IsLimitationRule(ruleType))
            {
                loadedData.RuleLookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.Limitations, 0, 0);
            }
            else if (DisplayPropertyOverrideRuleHelper.IsDisplayPropertyOverrideRule(ruleType))
            {
                loadedData.RuleLookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.DisplayPropertyOverride, 0, 0);
            }
            else
            {
                switch (ruleType)
                {
                    case SimpleRuleTypes.LineItemAttributes:
                    case SimpleRuleTypes.ValidateQuote:
                    case SimpleRuleTypes.ImportOptions:
                        // These three types see one combined list: LineItemAttributes tables
                        // followed by NodeAttributes tables.
                        loadedData.RuleLookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.LineItemAttributes, 0, 0);
                        RuleLookupList listB = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.NodeAttributes, 0, 0);
                        loadedData.RuleLookupTables.AddRange(listB);
                        break;

                    case SimpleRuleTypes.DrawingAttributes:
                        loadedData.RuleLookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.Profiles, 0, 0);
                        break;

                    case SimpleRuleTypes.SummaryDrawingAttributes:
                    case SimpleRuleTypes.BOM:
                    case SimpleRuleTypes.BOMWorksheets:
                    case SimpleRuleTypes.BOMFutureUse:
                        loadedData.RuleLookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.Node, 0, 0);
                        break;

                    // Other types keep the empty lookup list.
                    default:
                        break;
                }
            }

            // DrawingAttributes also receives drawing parametrics below, so it gets both detail
            // drawings and parametrics.
            if (ruleType == SimpleRuleTypes.DetailInUse ||
                    ruleType == SimpleRuleTypes.DrawingAttributes || ruleType == SimpleRuleTypes.DetailDrawing)
            {
                loadedData.DetailDrawings = GetAllDetailDrawings(pplusConn);
            }

            // DrawingType passes false and the three types below pass true; no type matches both
            // checks, so neither call overwrites the other.
            if (ruleType == SimpleRuleTypes.DrawingType)
            {
                loadedData.DrawingParametrics = GetAllDrawingParametrics(pplusConn, false);
            }
            if (ruleType == SimpleRuleTypes.DrawingAttributes || ruleType == SimpleRuleTypes.SwitchDrawingParametric ||
                ruleType == SimpleRuleTypes.SetDrawingParameterValue)
            {
                loadedData.DrawingParametrics = GetAllDrawingParametrics(pplusConn, true);
            }

            if (ruleType == SimpleRuleTypes.EntryDoorGroup)
            {
                loadedData.EntryDoorGroups = GetAllEntryDoorGroups(pplusConn);
            }

            return loadedData;
        }

        public BOMSupportRecords GetBOMSupportRecords()
        {
            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                return GetBOMSupportRecords(sqlConn);
            }
        }

        /// <summary>
        /// Loads each BOM collection with its own query on the shared connection; the BOM custom
        /// conditions and values are fetched with price book 0.
        /// </summary>
        private static BOMSupportRecords GetBOMSupportRecords(SqlConnection pplusConn)
        {
            var records = new BOMSupportRecords();
            records.Assemblies = GetBOMAssemblies(pplusConn);
            records.BaseUnits = GetBOMBaseUnits(pplusConn);
            records.Instructions = GetBOMInstructions(pplusConn);
            records.Parts = GetBOMParts(pplusConn);
            records.RCodes = GetBOMRoutingCodes(pplusConn);
            records.VirutalFunctions = GetBOMVirtualFunctions(pplusConn);
            records.CustomConditions = GetCustomFunctions(pplusConn,
                new List<CustomFunctionTypes>() { CustomFunctionTypes.CustomConditionBOM }, 0, false, false);
            records.CustomValues = GetCustomFunctions(pplusConn,
               new List<CustomFunctionTypes>() { CustomFunctionTypes.CustomValueBOM }, 0, false, false);
            records.LookupTables = GetRuleLookupTablesByType(pplusConn, RuleLookupUseTypes.BOM, 0, 0);

            return records;
        }

        public PriceModList GetAllPriceMods(int? priceBookID)
        {
            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                return GetAllPriceMods(sqlConn, priceBookID);
            }
        }

        /// <summary>
        /// Reads price mods ordered by ID. A null priceBookID returns the mods of every book;
        /// otherwise only that book's.
        /// </summary>
        private static PriceModList GetAllPriceMods(SqlConnection pplusConn, int? priceBookID)
        {
            PriceModList priceMods = new PriceModList();
            string query = "SELECT * FROM PriceModsIdentityID";
            if (priceBookID != null)
            {
                query += " WHERE PricebookID = @priceBookID";
            }
            query += " ORDER BY ID";
            using (SqlCommand cmd = new SqlCommand(query, pplusConn))
            {
                if (priceBookID != null)
                {
                    cmd.Parameters.AddWithValue("@priceBookID", priceBookID.Value);
                }
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    // SELECT * may or may not include this column. Reading a missing column by
                    // name throws IndexOutOfRangeException, so its presence is checked once from
                    // the reader's schema.
                    bool hasCategoryField = false;
                    for (int i = 0; i < rd.FieldCount; i++)
                    {
                        if (rd.GetName(i) == "ProfileCategoryBackendName")
                        {
                            hasCategoryField = true;
                            break;
                        }
                    }
                    while (rd.Read())
                    {
                        PriceMod priceMod = new PriceMod();
                        priceMod.ID = (int)rd["ID"];
                        priceMod.Name = (string)rd["Name"];
                        // Convert.ToInt32 accepts any numeric column type before the enum cast.
                        priceMod.Type = (PriceModTypes)Convert.ToInt32(rd["PriceModType"]);
                        var boolTest = rd["Temporary"];
                        if (boolTest != DBNull.Value)
                        {
                            priceMod.Temporary = Convert.ToBoolean(boolTest);
                        }

                        var dblTest = rd["MinValue"];
                        if (dblTest != DBNull.Value)
                        {
                            // The direct cast unboxes, so MinValue and MaxValue must be float
                            // (double) columns; any other type throws InvalidCastException.
                            priceMod.MinValue = (double)dblTest;
                        }

                        dblTest = rd["MaxValue"];
                        if (dblTest != DBNull.Value)
                        {
                            priceMod.MaxValue = (double)dblTest;
                        }

                        dblTest = rd["DefaultQuantity"];
                        if (dblTest != DBNull.Value)
                        {
                            // The value is formatted with the current culture and parsed back as a
                            // float, so both steps use the same culture.
                            priceMod.DefaultQuantity = float.Parse(dblTest.ToString());
                        }

                        if (hasCategoryField)
                        {
                            var strTest = rd["ProfileCategoryBackendName"];
                            if (strTest != DBNull.Value)
                            {
                                priceMod.ProfileCategoryBackendName = (string)strTest;
                            }
                        }
                        
                        // Category and Grouper are read by name without a presence check, unlike
                        // ProfileCategoryBackendName.
                        if (rd["Category"] != DBNull.Value)
                        {
                            priceMod.Category = (PriceModCategory)Convert.ToInt32(rd["Category"]);
                        }

                        if (rd["Grouper"] != DBNull.Value)
                        {
                            priceMod.Grouper = rd["Grouper"].ToString();
                        }
                        priceMods.Add(priceMod);
                    }
                }
            }
            return priceMods;
        }


        /// <summary>
        /// Reads every step set into a list keyed by ID; a NULL display name becomes an empty
        /// string.
        /// </summary>
        private static StepSetList GetStepSets(SqlConnection pplusConn)
        {
            StepSetList ret = new StepSetList();
            using (SqlCommand cmd = new SqlCommand("SELECT ID,DisplayName FROM StepSets", pplusConn))
            {
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        int id = Convert.ToInt32(rd[0]);
                        var displayName = rd[1];
                        var tr = displayName == DBNull.Value ? string.Empty : displayName.ToString();
                        ret.Add(id, new StepSet(id, tr));
                    }
                }
            }
            return ret;
        }

        public CustomCalculationList GetCustomCalculationsForType(SimpleRuleTypes useType, int priceBookID)
        {
            using (SqlConnection sqlConn = new SqlConnection(this.m_sPPlusConnectionString))
            {
                sqlConn.Open();
                return GetCustomCalculationsForType(sqlConn, useType, priceBookID);
            }
        }

        /// <summary>
        /// For Pricing, reads pricing variables of one price book, aliasing Variable as Calculation
        /// so the shared mapping code below works. Every other type reads all
        /// RuleCustomCalculations rows and ignores priceBookID.
        /// </summary>
        private static CustomCalculationList GetCustomCalculationsForType(SqlConnection pplusConn, 
            SimpleRuleTypes useType, int priceBookID)
        {
            var v = new CustomCalculationList();

            using (var cmd = pplusConn.CreateCommand())
            {
                if (useType == SimpleRuleTypes.Pricing)
                {
                    cmd.CommandText = "SELECT ID, Name, Variable AS Calculation, UsedDimension, PreRoundingPrecision, " +
                        "PreRoundingDirection, PreRoundingPrecision, PostRoundingPrecision, PostRoundingDirection, " +
                        "BackendName FROM PricingVariablesIdentityID WHERE PricebookID = @priceBookId";
                    cmd.Parameters.AddWithValue("@priceBookId", priceBookID);
                }
                else
                {
                    cmd.CommandText = "SELECT ID, Name, Calculation, UsedDimension, PreRoundingPrecision, " +
                        "PreRoundingDirection, PreRoundingPrecision, PostRoundingPrecision, PostRoundingDirection, " +
                        "BackendName FROM RuleCustomCalculations";
                }
                using (var rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        CustomCalculation f = new CustomCalculation();
                        f.ID = (int)rd["ID"];
                        f.Name = (string)rd["Name"];
                        // Calculation and UsedDimension are required and are converted through
                        // Int32 before the enum casts.
                        f.Variable = (CustomCalculationVariables)Convert.ToInt32(rd["Calculation"]);
                        f.Dimension = (CustomCalculationDimensions)Convert.ToInt32(rd["UsedDimension"]);
                        object test = rd["PreRoundingPrecision"];
                        if (DBNull.Value != test)
                        {
                            // The precision columns are unboxed straight to double, so they must
                            // be float columns; NULLs leave the defaults of CustomCalculation.
                            f.PreRoundingPrecision = (double)test;
                        }
                        test = rd["PreRoundingDirection"];
                        if (DBNull.Value != test)
                        {
                            f.PreRoundingDirection = (RoundingDirectionsApplication)Convert.ToInt32(test);
                        }
                        test = rd["PostRoundingPrecision"];
                        if (DBNull.Value != test)
                        {
                            f.PostRoundingPrecision = (double)test;
                        }
                        test = rd["PostRoundingDirection"];
                        if (DBNull.Value != test)
                        {
                            f.PostRoundingDirection = (RoundingDirectionsApplication)Convert.ToInt32(test);
                        }
                        test = rd["BackendName"];
                        if (DBNull.Value != test)
                        {
                            f.BackendName = test.ToString();
                        }
                        v.Add(f);
                    }
                }
            }

            return v;
        }



        #endregion

        #region Rule Lookup Tables

        /// <summary>
        /// Returns the dimension records of one lookup table, with the table header in
        /// ParentLookup. The header is fetched by table ID, and its name, price book and group
        /// drive the record query. orderedQuery adds ORDER BY Width; without it the rows come back
        /// in whatever order the server returns them.
        /// </summary>
        public RuleLookupDimRecordList GetRuleLookupDimensionRecordList(int tableID, RuleLookupUseTypes useType, bool orderedQuery)
        {
            var ret = new RuleLookupDimRecordList();

            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                ret.ParentLookup = GetRuleLookupTablesByType(conn, useType, tableID, 0).FirstOrDefault();

                // When no header exists, a placeholder carrying only UseType is used, and the
                // record query then runs with that placeholder's Name, PriceBookID and GroupID.
                if (ret.ParentLookup == null)
                {
                    // case happens for certain macros upgrades - no records is a valid case
                    ret.ParentLookup = new RuleLookup() { UseType = useType };
                }
                else
                {
                    ret.ParentLookup.TableNotes = GetNotesForLookupTable(useType, tableID);
                }

                using (var cmd = new SqlCommand())
                {
                    cmd.Connection = conn;
                    // Pricing tables live in DimPricing, filtered by price code, book and group,
                    // with Price and PRICECODE aliased to the names the mapping expects. Other
                    // tables come from DimAttrPricing, filtered by group only.
                    if (useType == RuleLookupUseTypes.Pricing)
                    {
                        cmd.CommandText = "SELECT fldDesc, ID, Height, Price AS AttrValue, PRICECODE AS Code, " +
                            "TotalWidthAndHeight, Width FROM DimPricing WHERE PriceCode = @lookupName AND PriceBook = @priceBookId " +
                            "AND GroupID = @GroupID";
                        if (orderedQuery)
                        {
                            cmd.CommandText += " ORDER BY Width";
                        }
                        cmd.Parameters.AddWithValue("@lookupName", ret.ParentLookup.Name);
                        cmd.Parameters.AddWithValue("@priceBookId", ret.ParentLookup.PriceBookID);

                        // prpkey is no longer needed here because it is encoded into the table's GUID
                    }
                    else
                    {
                        cmd.CommandText = "SELECT fldDesc, ID, Height, AttrValue, Code, TotalWidthAndHeight, Width " +
                            "FROM DimAttrPricing WHERE GroupID = @GroupID";
                        if (orderedQuery)
                        {
                            cmd.CommandText += " ORDER BY Width";
                        }
                    }
                    // note: ordering turned off for performance reasons, but most code treats this collection as already ordered
                    cmd.Parameters.AddWithValue("@GroupID", ret.ParentLookup.GroupID);
                    using (SqlDataReader rd = cmd.ExecuteReader())
                    {
                        while (rd.Read())
                        {
                            RuleLookupDimRecord record = new RuleLookupDimRecord();
                            if (rd["fldDesc"] != DBNull.Value)
                            {
                                record.Description = rd["fldDesc"].ToString();
                            }
                            // GroupID and PriceBookID come from the header, not from the row.
                            record.GroupID = ret.ParentLookup.GroupID;
                            record.GUID = (Guid)rd["ID"];
                            record.Height = Convert.ToDouble(rd["Height"]);

                            if (useType == RuleLookupUseTypes.Pricing)
                            {
                                // floats need to be rounded in a certain way before representing as a string
                                record.AttrValue = ((float)Convert.ToDouble(rd["AttrValue"]))
                                    .ToString("R", System.Globalization.CultureInfo.InvariantCulture);
                            }
                            else
                            {
                                record.AttrValue = rd["AttrValue"].ToString();
                            }

                            record.PriceCode = rd["Code"].ToString();
                            record.TotalWidthAndHeight = Convert.ToDouble(rd["TotalWidthAndHeight"]);
                            record.Width = Convert.ToDouble(rd["Width"]);
                            record.PriceBookID = ret.ParentLookup.PriceBookID;
                            ret.Add(record);
                        }
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns the first lookup table found for this use type and ID, or null when there is
        /// none.
        /// </summary>
        public RuleLookup GetRuleLookupTable(RuleLookupUseTypes useType, int lookupTableId)
        {
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                RuleLookupList raw = GetRuleLookupTablesByType(conn, useType, lookupTableId, 0);
                return raw.FirstOrDefault();
            }
        }

        /// <summary>
        /// Passes 0 as table ID together with the given price book, and returns the whole list.
        /// </summary>
        public RuleLookupList GetRuleLookupTablesByType(RuleLookupUseTypes useType, int priceBookId)
        {
            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                return GetRuleLookupTablesByType(conn, useType, 0, priceBookId);
            }
        }

        #endregion
    }
}
