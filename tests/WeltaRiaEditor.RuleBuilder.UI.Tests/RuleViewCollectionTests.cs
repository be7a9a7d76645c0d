/*
 * Checks how RVPKRuleCollection loads a rule list into a tree of groups and rules, and which
 * columns and row values it shows. A RealProxy over IEditorDataAccess records each call and
 * returns the given rows only for list 7. The first test loads a window QA filter list with a
 * group holding a rule, a top-level rule and an empty group. The second shows that a pricing list
 * makes no data access call before its price book is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using WeltaRiaEditor.Data;
using Xunit;

namespace WeltaRiaEditor.RuleBuilder.UI.Tests
{
    public class RuleViewCollectionTests
    {
        /// <summary>The editor's data access as the rule view sees it: each call is kept; the rule list 7 holds the given rows.</summary>
        private class RuleListDataAccess : RealProxy
        {
            /// <summary>
            /// Whole call messages are kept, so tests can check the arguments as well as the method
            /// names.
            /// </summary>
            public readonly List<IMethodCallMessage> Calls = new List<IMethodCallMessage>();
            private readonly RuleDefinitionList m_oRows;

            public RuleListDataAccess(params RuleDefinition[] rows) : base(typeof(IEditorDataAccess))
            {
                m_oRows = new RuleDefinitionList();
                m_oRows.AddRange(rows);
            }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                Calls.Add(call);
                object result = null;
                if (call.MethodName == "GetRuleListID") result = 7;
                else if (call.MethodName == "GetRulesFromRuleOrRuleList" && (int)call.Args[1] == 7) result = m_oRows;
                return new ReturnMessage(result, call.Args, call.Args.Length, call.LogicalCallContext, call);
            }
        }

        /// <summary>
        /// A non-null group name makes the row a group. The decimal order allows fractional values
        /// such as 2.6.
        /// </summary>
        private static RuleDefinition Row(int id, int parent, decimal order, string description, string group = null)
        {
            return new RuleDefinition { RuleID = id, ParentID = parent, RuleOrder = order, Description = description, IsGroup = group != null, GroupName = group };
        }

        [Fact]
        public void ARuleListLoadsAsATreeOfGroupsAndRulesWithTheirActionAndConditionColumns()
        {
            // The rows are given out of order. Rule 11 sits under group 10, and the top level is
            // expected in RuleOrder sequence 1, 3, 4, giving IDs 10, 12, 13.
            var dataAccess = new RuleListDataAccess(
                Row(10, -1, 1, "", "Sizes"),
                Row(13, -1, 4, "", "Unused"),
                Row(12, -1, 3, "Show Grids"),
                Row(11, 10, 2.6m, "Hide Grids for all units where Color is Red"));
            var rules = new RVPKRuleCollection((IEditorDataAccess)dataAccess.GetTransparentProxy());
            rules.PrimaryRuleTypeID = (int)SimpleRuleTypes.WindowQAFilter;

            rules.LoadRulesAndGroupsFromDBNoUI();

            Assert.Equal(7, rules.RuleListID);
            // The first call made during the load carries the primary rule type as its first
            // argument.
            Assert.Equal(SimpleRuleTypes.WindowQAFilter, dataAccess.Calls[0].Args[0]);
            Assert.Equal(new[] { 10, 12, 13 }, rules.GroupedRules.Select(r => r.ID));
            ARuleNode sizes = rules.GroupedRules[0], hide = sizes.ChildRules.Single();
            Assert.Same(sizes, hide.NodeParent);
            // The order 2.6 is expected to show as "2". The description is expected to split into
            // a target/action column and an indented condition column.
            Assert.Equal(new List<string> { "11", "2", "Hide Grids ", "\tFor all units\n\t\tWhere Color is Red" }, hide.Values);
            Assert.Equal("Group: Sizes", sizes.Values[2]);
            // Group 10 holds rule 11, so it is not empty; group 13 holds nothing.
            Assert.False(sizes.IsEmptyGroup);
            Assert.True(rules.GetGroup(13).IsEmptyGroup);
            Assert.Equal("Empty group: Unused", rules.GetGroup(13).Values[2]);
            Assert.Equal(new[] { "ID", "Order", "Target / Action", "Condition" }, rules.Columns);
        }

        [Fact]
        public void APriceBookRuleListIsNotLoadedBeforeItsPriceBookIsSet()
        {
            var dataAccess = new RuleListDataAccess(Row(11, -1, 1, "Set price"));
            var rules = new RVPKRuleCollection((IEditorDataAccess)dataAccess.GetTransparentProxy());
            rules.PrimaryRuleTypeID = (int)SimpleRuleTypes.Pricing;

            rules.LoadRulesAndGroupsFromDBNoUI();

            // Not even GetRuleListID is called.
            Assert.Empty(dataAccess.Calls);
            Assert.Empty(rules.GroupedRules);
        }
    }
}
