/*
 * Loads rule definitions for one of three cases (a single rule, one rule list, or every list of a
 * rule type) by reading the RuleList, RuleActions and RuleConditions tables on an open connection
 * the caller supplies. RuleLoadFilter builds the WHERE clause the action and condition queries
 * share, and it adds that clause's parameter to the command it is given. Each action row is joined
 * with an action table chosen by rule type, read by the reader for that type, and then read by
 * ReadActionInformation for the common columns; rules left without a row get a blank action.
 * Condition rows are grouped per rule in saved order and folded back into a tree by
 * BuildConditionTree.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WeltaRiaEditor.Tests")]

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess
    {
        /// <summary>
        /// The RuleList rows of the load case: the list holding the single rule, the one list, or
        /// every list of the type (the columns as GetRuleListID writes them).
        /// </summary>
        private static List<RuleListDetails> LoadFromRuleList(SqlConnection connection, RuleLoadParameters rlp)
        {
            List<RuleListDetails> ret = new List<RuleListDetails>();
            using (var cmd = connection.CreateCommand())
            {
                // WITH (NOLOCK) reads without taking shared locks, so rows another session is
                // still writing may be seen uncommitted.
                string query = "SELECT RuleListID, RuleType, PriceBookID, ParametricID, AssemblyID FROM RuleList WITH (NOLOCK)";
                switch (rlp.Case)
                {
                    // SingleRule finds the one list that contains the rule. RuleID must have a
                    // value, because Nullable.Value throws InvalidOperationException otherwise;
                    // the same holds for RuleListID and RuleListType in the cases below.
                    case RuleLoadCases.SingleRule:
                        query += " WHERE RuleListID IN (SELECT RuleListID FROM Rules WHERE RuleID = @RuleID)";
                        cmd.Parameters.Add("@RuleID", SqlDbType.Int).Value = rlp.RuleID.Value;
                        break;
                    case RuleLoadCases.RuleList:
                        query += " WHERE RuleListID = @RuleListID";
                        cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                        break;
                    case RuleLoadCases.RuleListsByType:
                        query += " WHERE RuleType = @RuleListType";
                        cmd.Parameters.Add("@RuleListType", SqlDbType.Int).Value = (int)rlp.RuleListType.Value;
                        break;
                    // Any other case throws before a query is run.
                    default:
                        throw new NotImplementedException();
                }
                cmd.CommandText = query;
                using (SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        ret.Add(new RuleListDetails
                        {
                            RuleListID = Convert.ToInt32(rd["RuleListID"]),
                            RuleType = (SimpleRuleTypes)Convert.ToInt32(rd["RuleType"]),
                            PriceBookID = Convert.ToInt32(rd["PriceBookID"]),
                            ParametericID = Convert.ToInt32(rd["ParametricID"]),
                            BomTargetID = rd["AssemblyID"] == DBNull.Value ? -1 : Convert.ToInt32(rd["AssemblyID"])
                        });
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// The WHERE clause of a rule-action or rule-condition query for the load case, over the
        /// table's own RuleID and RuleListID columns (the columns SaveRule writes).
        /// </summary>
        private static string RuleLoadFilter(SqlCommand cmd, RuleLoadParameters rlp, string table)
        {
            // The parameter is added to cmd and only the clause text is returned, so the caller
            // must append that text to the same command's CommandText. For table "RuleActions" in
            // the RuleList case, the result is " WHERE RuleActions.RuleListID = @RuleListID"; the
            // leading space lets it follow a FROM or JOIN directly.
            switch (rlp.Case)
            {
                case RuleLoadCases.SingleRule:
                    cmd.Parameters.Add("@RuleID", SqlDbType.Int).Value = rlp.RuleID.Value;
                    return " WHERE " + table + ".RuleID = @RuleID";
                case RuleLoadCases.RuleList:
                    cmd.Parameters.Add("@RuleListID", SqlDbType.Int).Value = rlp.RuleListID.Value;
                    return " WHERE " + table + ".RuleListID = @RuleListID";
                case RuleLoadCases.RuleListsByType:
                    cmd.Parameters.Add("@RuleListType", SqlDbType.Int).Value = (int)rlp.RuleListType.Value;
                    // In the by-type case, rows are matched through a subquery that selects that
                    // type's list IDs from RuleList.
                    return " WHERE " + table + ".RuleListID IN (SELECT RL.RuleListID FROM RuleList RL WHERE RL.RuleType = @RuleListType)";
                default:
                    // Unknown cases throw NotSupportedException here, whereas LoadFromRuleList
                    // throws NotImplementedException.
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Reads the RuleActions rows of the load case, each joined with the row of the action
        /// table its rule type saves to (SaveRule's Save*RuleActionInformation), and hands each row
        /// to the reader of that action type. A rule with no action row (a group) gets the blank
        /// action of its type, as a new rule does.
        /// </summary>
        private void LoadFromRuleActions(SqlConnection connection, RuleLoadParameters rlp, Dictionary<int, RuleDefinition> rulesByID, RuleSupportRecords supportingRecords)
        {
            // One rule type, taken from the load parameters, decides the join and the reader for
            // every row. RuleListType must therefore be set in all three cases, including
            // SingleRule and RuleList, and all loaded rules are handled as that type.
            SimpleRuleTypes ruleType = rlp.RuleListType.Value;
            string columns = "SELECT RuleActions.RuleActionID, RuleActions.RuleID, RuleActions.Action, RuleActions.TargetQuestionID, " +
                "RuleActions.TargetProductTypeID, RuleActions.TargetShapeID, RuleActions.CustomActionFunctionID, RuleActions.RuleLookupTableID, " +
                "RuleActions.TargetSeriesID, RuleActions.TargetBaseProductTypeID, RuleActions.TargetProductConfigurationID, " +
                "RuleActions.TargetPropertyName, RuleActions.TargetPropertyValue, RuleActions.StepSetID";
            string join = "";
            // The type tests run in the same order here and in the read loop below, so the
            // selected columns and the chosen reader come from the same branch. A type that
            // matches none of them selects only RuleActions columns.
            if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType))
            {
                columns += ", A.ID AS BOMRuleActionID, A.TargetAssemblyID, A.TargetAssmInstrID, A.TargetPartID, A.TargetPartInstrID, " +
                    "A.TargetRoutingCodeID, A.CustomValueFunctionID, A.Value, A.VirtualFunctionID, A.VirtualFunctionArgs, " +
                    "A.RoundingDirection, A.RoundingPrecision, A.LookupTableID";
                // The LEFT JOIN keeps a RuleActions row even when the type table has no row for
                // the rule; the A columns then read as DBNull.
                join = " LEFT JOIN RuleActions_BOM A WITH (NOLOCK) ON A.RuleID = RuleActions.RuleID";
            }
            else if (RuleDefinition.IsPricingRule(ruleType))
            {
                columns += ", A.ID AS PricingRuleActionID, A.TargetPriceModID, A.TargetPriceModProperty, A.TargetPriceBookID, " +
                    "A.ValuePriceModID, A.ValuePriceModProperty, A.ValueStandardPricingVariable, A.ValuePricingVariableID, " +
                    "A.ValuePricingLookupID, A.CustomValueFunctionID, A.Multiplier, A.Adder, A.RoundingDirection, A.RoundingPrecision, " +
                    "A.DiscountName, A.DiscountDefaultValue, A.PromotionName, A.PromotionDefaultValue, A.PromotionMultipleDiscountOption";
                join = " LEFT JOIN RuleActions_Pricing A WITH (NOLOCK) ON A.RuleID = RuleActions.RuleID";
            }
            else if (LimitationRuleHelper.IsLimitationRule(ruleType))
            {
                // SaveLimitationRuleActionInformation writes IncludeInPredictions; the reader
                // reads it as IncludeInLimitationPredictions.
                columns += ", A.ID AS LimitationRuleActionID, A.LimitationLevel, A.DisplayMessage, A.IncludeInPredictions AS IncludeInLimitationPredictions";
                join = " LEFT JOIN RuleActions_Limitations A WITH (NOLOCK) ON A.RuleID = RuleActions.RuleID";
            }
            else if (RuleDefinition.IsDrawingRule(ruleType))
            {
                columns += ", A.ID AS DrawingRuleID, A.CustomValueFunctionID, A.LookupTableID, A.TargetParametric, A.TargetParametricParameter, " +
                    "A.ParameterStringValue, A.ParameterFloatValue, A.TargetDetailDrawingID, A.EDMLModelName, A.ImageName, A.Is3D, A.RunParametric, A.IsWeb3D";
                join = " LEFT JOIN RuleActions_Drawing A WITH (NOLOCK) ON A.RuleID = RuleActions.RuleID";
            }
            else if (IsEntryDoorRule(ruleType))
            {
                columns += ", A.ID AS EntryDoorRuleActionID, A.TargetEntryDoorGroupID, A.GlassImageLocation";
                join = " LEFT JOIN RuleActions_EntryDoor A WITH (NOLOCK) ON A.RuleID = RuleActions.RuleID";
            }

            using (SqlCommand cmd = connection.CreateCommand())
            {
                // RuleLoadFilter adds the filter parameter to cmd while the command text is being
                // built, before ExecuteReader runs.
                cmd.CommandText = columns + " FROM RuleActions WITH (NOLOCK)" + join + RuleLoadFilter(cmd, rlp, "RuleActions");
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        RuleDefinition rule;
                        // Rows for rules that are not in rulesByID are skipped, so only rules the
                        // caller has already loaded get actions.
                        if (!rulesByID.TryGetValue(Convert.ToInt32(reader["RuleID"]), out rule))
                        {
                            continue;
                        }
                        if (BOMHelperFunctions.IsBOMSimpleRuleType(ruleType))
                            ReadBOMActionInformation(reader, rule, supportingRecords.BOMSupportRecords);
                        else if (RuleDefinition.IsPricingRule(ruleType))
                            ReadPricingActionInformation(reader, rule, supportingRecords.CustomActions, supportingRecords.CustomValues);
                        else if (LimitationRuleHelper.IsLimitationRule(ruleType))
                            ReadLimitationActionInformation(reader, rule, supportingRecords.CustomActions, supportingRecords.RuleLookupTables);
                        else if (RuleDefinition.IsDrawingRule(ruleType))
                            ReadDrawingActionInformation(reader, rule, supportingRecords);
                        else if (IsEntryDoorRule(ruleType))
                            ReadEntryDoorActionInformation(reader, rule);
                        else
                            rule.ActionInformation = new ActionInformation();
                        // The common RuleActions columns are then written onto whichever action
                        // object the branch above left on the rule.
                        ReadActionInformation(reader, rule.ActionInformation, supportingRecords);
                    }
                }
            }

            // A rule with no RuleActions row still has a null ActionInformation at this point, and
            // it receives the blank action for its own RuleType.
            foreach (RuleDefinition rule in rulesByID.Values)
            {
                if (rule.ActionInformation == null)
                {
                    rule.ActionInformation = RuleDefinition.ReturnNewBlankRuleAction(rule.RuleType);
                }
            }
        }

        /// <summary>
        /// The rule types whose action SaveRule writes to RuleActions_EntryDoor
        /// (RuleDefinition.ReturnNewBlankRuleAction gives them an EntryDoorRuleAction).
        /// </summary>
        private static bool IsEntryDoorRule(SimpleRuleTypes ruleType)
        {
            return ruleType == SimpleRuleTypes.EntryDoorGlassImageLocation || ruleType == SimpleRuleTypes.SwitchEntryDoorGroup;
        }

        /// <summary>
        /// The RuleActions columns SaveBasicRuleActionInformation writes for every action type,
        /// with the custom action, lookup table and step set they name taken from the support
        /// records.
        /// </summary>
        private static void ReadActionInformation(SqlDataReader reader, ActionInformation action, RuleSupportRecords supportingRecords)
        {
            // RuleActionID is read without a DBNull check. Every other column below is skipped
            // when NULL, which leaves the value the type reader or the constructor set.
            object o = reader["RuleActionID"];
            action.RuleActionID = Convert.ToInt32(o);
            o = reader["Action"];
            if (o != DBNull.Value)
                action.Action = (SRActions)Convert.ToInt32(o);
            o = reader["TargetQuestionID"];
            // TargetQuestion is created only when the action has none yet, and it then carries
            // just the ID.
            if (o != DBNull.Value && action.TargetQuestion == null)
                action.TargetQuestion = new SimpleRuleQuestion { ID = Convert.ToInt32(o) };
            o = reader["TargetProductTypeID"];
            if (o != DBNull.Value)
                action.TargetProductType = (ProductTypes)Convert.ToInt32(o);
            o = reader["TargetShapeID"];
            if (o != DBNull.Value)
                action.TargetShape = (WindowTypes)Convert.ToInt32(o);
            o = reader["TargetSeriesID"];
            if (o != DBNull.Value)
                action.TargetSeries = Convert.ToInt32(o);
            o = reader["TargetBaseProductTypeID"];
            if (o != DBNull.Value)
                action.TargetBaseProductType = (ProductTypes)Convert.ToInt32(o);
            o = reader["TargetProductConfigurationID"];
            if (o != DBNull.Value)
                action.TargetProductConfiguration = (ProductConfigurations)Convert.ToInt32(o);
            o = reader["TargetPropertyName"];
            if (o != DBNull.Value)
                action.TargetPropertyName = o.ToString();
            o = reader["TargetPropertyValue"];
            if (o != DBNull.Value)
                action.TargetPropertyValue = o.ToString();

            CustomFunction function;
            o = reader["CustomActionFunctionID"];
            if (o != DBNull.Value)
            {
                action.CustomActionFunctionID = Convert.ToInt32(o);
                // The function is looked up only when no custom action is set and the dictionary
                // exists. An ID with no entry keeps CustomActionFunctionID but leaves CustomAction
                // null; the lookup table below follows the same rule.
                if (action.CustomAction == null && supportingRecords.CustomActions != null &&
                    supportingRecords.CustomActions.TryGetValue(action.CustomActionFunctionID, out function))
                    action.CustomAction = function;
            }
            o = reader["RuleLookupTableID"];
            if (o != DBNull.Value)
            {
                action.RuleLookupTableID = Convert.ToInt32(o);
                if (action.RuleLookup == null && supportingRecords.RuleLookupTables != null)
                    action.RuleLookup = supportingRecords.RuleLookupTables.FindByID(action.RuleLookupTableID);
            }
            o = reader["StepSetID"];
            if (o != DBNull.Value)
            {
                action.StepSetID = Convert.ToInt32(o);
                StepSet stepSet;
                // Unlike the two lookups above, StepSet is replaced whenever the ID is found, even
                // if one is already set.
                if (supportingRecords.StepSets != null && supportingRecords.StepSets.TryGetValue(action.StepSetID.Value, out stepSet))
                    action.StepSet = stepSet;
            }
        }

        /// <summary>
        /// Reads the RuleConditions rows of the load case (with the RuleConditions_BOM row that
        /// SaveSingleCondition links to a BOM condition) in the order SaveConditions wrote them,
        /// and rebuilds each rule's condition tree from them.
        /// </summary>
        private void LoadFromRuleConditions(SqlConnection connection, RuleLoadParameters rlp, RuleDefinitionList rules, RuleSupportRecords supportingRecords)
        {
            // Holds the conditions for each rule ID, in the order the query returns them.
            var conditionsByRule = new Dictionary<int, List<SimpleRule>>();
            using (SqlCommand cmd = connection.CreateCommand())
            {
                // RuleConditionID breaks ties on ConditionOrder, so the order within a rule is
                // stable. BuildConditionTree depends on that order, because the last row of each
                // rule becomes its root.
                cmd.CommandText = "SELECT RuleConditions.*, B.TargetShortDescID AS BOMConditionTargetShortDescID, " +
                    "B.TargetAssemblyID AS BOMConditionTargetAssemblyID, B.TargetPartID AS BOMConditionTargetPartID, " +
                    "B.TargetShortDescCondition, B.TargetPartCondition, B.TargetAssemblyCondition " +
                    "FROM RuleConditions WITH (NOLOCK) LEFT JOIN RuleConditions_BOM B WITH (NOLOCK) ON B.RuleConditionID = RuleConditions.RuleConditionID" +
                    RuleLoadFilter(cmd, rlp, "RuleConditions") +
                    " ORDER BY RuleConditions.RuleID, RuleConditions.ConditionOrder, RuleConditions.RuleConditionID";
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        SimpleRule condition = ReadSingleConditionInformation(reader, rlp.RuleListType.Value, supportingRecords.CustomConditions,
                            supportingRecords.CustomCalculations, supportingRecords.BOMSupportRecords);
                        // Rows for which the reader returns null are dropped, so the last
                        // remaining row of a rule becomes its root.
                        if (condition == null)
                        {
                            continue;
                        }
                        int ruleID = Convert.ToInt32(reader["RuleID"]);
                        List<SimpleRule> flat;
                        if (!conditionsByRule.TryGetValue(ruleID, out flat))
                        {
                            flat = new List<SimpleRule>();
                            conditionsByRule.Add(ruleID, flat);
                        }
                        flat.Add(condition);
                    }
                }
            }

            // Rules with no condition rows keep their existing ConditionInformation.
            foreach (RuleDefinition rule in rules)
            {
                List<SimpleRule> flat;
                if (conditionsByRule.TryGetValue(rule.RuleID, out flat))
                {
                    rule.ConditionInformation = BuildConditionTree(flat);
                }
            }
        }

        /// <summary>
        /// Rebuilds a condition tree from its conditions in RuleDefinition.AllConditionsAsFlatList
        /// order (the order SaveConditions writes): a target filter (ConditionTargetFilter) stands
        /// just before the condition it filters, the ANDed conditions of an OR branch before the
        /// branch (Or), the root's ANDed conditions after the last branch, and the root last.
        /// </summary>
        internal static SimpleRule BuildConditionTree(IList<SimpleRule> flat)
        {
            // orRules collects the branches for the root, andedRules collects conditions until an
            // Or branch or the root takes them, and filter holds a pending target filter.
            SimpleRuleList orRules = new SimpleRuleList();
            SimpleRuleList andedRules = new SimpleRuleList();
            SimpleRule filter = null;
            for (int i = 0; i < flat.Count; i++)
            {
                SimpleRule condition = flat[i];
                // The last condition is always the root, even when its Action is
                // ConditionTargetFilter.
                bool isRoot = i == flat.Count - 1;
                if (!isRoot && condition.Action == SRActions.ConditionTargetFilter)
                {
                    filter = condition;
                    continue;
                }
                // Every non-filter condition has its ConditionTargetFilterRule overwritten, either
                // with the filter just before it or with null.
                condition.ConditionTargetFilterRule = filter;
                filter = null;
                if (isRoot)
                {
                    condition.OrRules = orRules;
                    condition.AndedRules = andedRules;
                    // Example: for [F, A, O, B, R], where F is a filter and O is an Or, A gets the
                    // filter F and O.AndedRules = [A]. R is returned with OrRules = [O] and
                    // AndedRules = [B]. A single condition is returned as itself, with both lists
                    // empty.
                    return condition;
                }
                if (condition.Action == SRActions.Or)
                {
                    condition.AndedRules = andedRules;
                    // A fresh list starts here, so the next branch or the root does not share this
                    // branch's conditions.
                    andedRules = new SimpleRuleList();
                    orRules.Add(condition);
                }
                else
                {
                    andedRules.Add(condition);
                }
            }
            // Reached only for an empty list, which yields null.
            return null;
        }
    }
}
