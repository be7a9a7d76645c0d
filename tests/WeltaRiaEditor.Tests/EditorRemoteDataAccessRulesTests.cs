/*
 * Checks that EditorRemoteDataAccess.BuildConditionTree turns a flat list of condition rows back
 * into the nested tree they came from. The test builds a tree with OR branches, AND lists and
 * target filters and flattens it with AllConditionsAsFlatList. It strips each row to its ID and
 * action and rebuilds the tree. It then compares the structure and the flattened order with the
 * original.
 */
using System.Collections.Generic;
using System.Linq;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.Tests
{
    public class EditorRemoteDataAccessRulesTests
    {
        /// <summary>
        /// Makes one condition row with its ID, action and an optional target filter; no child
        /// lists are set.
        /// </summary>
        private static SimpleRule Condition(int id, SRActions action, SimpleRule filter = null)
        {
            return new SimpleRule { ID = id, Action = action, ConditionTargetFilterRule = filter };
        }

        [Fact]
        public void AConditionTreeIsRebuiltFromItsRowsInTheOrderSaveRuleWritesThem()
        {
            // Two OR branches (the first with an ANDed, filtered condition, the second filtered),
            // one ANDed condition on the root, and a filter on the root.
            SimpleRule root = Condition(9, SRActions.None, Condition(8, SRActions.ConditionTargetFilter));
            SimpleRule or1 = Condition(3, SRActions.Or);
            or1.AndedRules = new SimpleRuleList { Condition(2, SRActions.And, Condition(1, SRActions.ConditionTargetFilter)) };
            SimpleRule or2 = Condition(5, SRActions.Or, Condition(4, SRActions.ConditionTargetFilter));
            or2.AndedRules = new SimpleRuleList();
            root.OrRules = new SimpleRuleList { or1, or2 };
            root.AndedRules = new SimpleRuleList { Condition(7, SRActions.And) };
            var rule = new RuleDefinition { ConditionInformation = root };

            // The rows come back as separate conditions, each holding only its own columns.
            List<SimpleRule> rows = rule.AllConditionsAsFlatList.Select(c => Condition(c.ID, c.Action)).ToList();
            // Each row has lost its children, so the rebuild has only the rows' order and actions
            // to place them by.
            SimpleRule loaded = EditorRemoteDataAccess.BuildConditionTree(rows);

            Assert.Equal(9, loaded.ID);
            Assert.Equal(8, loaded.ConditionTargetFilterRule.ID);
            Assert.Equal(new[] { 3, 5 }, loaded.OrRules.Select(c => c.ID));
            Assert.Equal(2, loaded.OrRules[0].AndedRules.Single().ID);
            Assert.Equal(1, loaded.OrRules[0].AndedRules[0].ConditionTargetFilterRule.ID);
            Assert.Empty(loaded.OrRules[1].AndedRules);
            Assert.Equal(4, loaded.OrRules[1].ConditionTargetFilterRule.ID);
            Assert.Equal(7, loaded.AndedRules.Single().ID);
            // Flattening the rebuilt tree must give the same ID order as the original, which is
            // the order the rows are written in.
            Assert.Equal(rule.AllConditionsAsFlatList.Select(c => c.ID),
                new RuleDefinition { ConditionInformation = loaded }.AllConditionsAsFlatList.Select(c => c.ID));
        }
    }
}
