using System.Collections.Generic;

namespace WeltaRiaEditor
{
    public class RuleDefinitionList : List<RuleDefinition>
    {
        public int? DrawingParametricID { get; set; }

        public string DrawingParametricName { get; set; }

		public int BOMTargetID { get; set; }

		public string BOMTargetName { get; set; }

        /// <summary>
        /// Gets the full list of rule definitions as a flat list.
        /// </summary>
        /// <param name="rulesOnly">Returns only actual rules, not group headings</param>
        /// <returns>A RuleDefinitionList containing all rule definitions in this list and its sub-lists</returns>
        public RuleDefinitionList GetFlatList(bool rulesOnly)
        {
            return this.GetFlatList(this, rulesOnly);
        }

		/// <summary>
		/// Only the list-level metadata is copied; the rules in the list are not.
		/// </summary>
		public void CopyMetaData(RuleDefinitionList oRuleToCopy)
        {
            this.DrawingParametricName = oRuleToCopy.DrawingParametricName;
            this.BOMTargetID = oRuleToCopy.BOMTargetID;
            this.BOMTargetName = oRuleToCopy.BOMTargetName;
            this.DrawingParametricID = oRuleToCopy.DrawingParametricID;
        }

        /// <summary>
        /// Counts the number of rules being tracked by this list
        /// </summary>
        /// <returns>Number of rules contained in this list, including all subordinate rules</returns>
        public int GetRuleCount()
        {
            // Every rule at every depth counts once, group headers included.
            int lCount = 0;

            // Count the rules
            lCount += this.Count;

            foreach (RuleDefinition lCurrentRule in this)
            {
                if (lCurrentRule.SubRules.Count > 0)
                {
                    lCount += GetRuleCount(lCurrentRule.SubRules);
                }
            }

            return lCount;
        }

        /// <summary>
        /// Removes empty groups (groups that contain no rules) from within this list and its sub-lists.
        /// </summary>
        public void RemoveEmptyGroups()
        {
            // Sub-lists are cleaned first, so a group that held only empty groups is itself empty
            // by the time the parent is checked, and it gets removed too.
            this.ForEach(x => x.SubRules.RemoveEmptyGroups());

            this.RemoveAll(x => x.IsGroup && x.SubRules.Count == 0);
        }

        /// <summary>
        /// Removes disabled rules and groups from within this list and its sub-lists.
        /// </summary>
        public void RemoveDisabledItems()
        {
            // Disabled items are removed before recursing, so sub-lists of removed items are never
            // visited and go with their parent.
            this.RemoveAll(x => x.Disabled);
            this.ForEach(x => x.SubRules.RemoveDisabledItems());
        }

        private RuleDefinitionList GetFlatList(RuleDefinitionList sourceRules, bool rulesOnly)
        {
            RuleDefinitionList flatRules = new RuleDefinitionList();

            foreach (RuleDefinition rule in sourceRules)
            {
                // Groups are skipped when rulesOnly is set, but their children are still walked.
                // The result is in depth-first order, with each parent before its sub-rules.
                if (!rulesOnly || (rulesOnly && !rule.IsGroup))
                {
                    flatRules.Add(rule);
                }

                if (rule.SubRules.Count > 0)
                {
                    flatRules.AddRange(this.GetFlatList(rule.SubRules, rulesOnly));
                }
            }

            return flatRules;
        }

        /// <summary>
        /// Recursively count the rules in this collection
        /// </summary>
        /// <param name="ruleList">Rule list to count</param>
        /// <returns>Number of rules in the list, and it's subordinate lists</returns>
        private int GetRuleCount(RuleDefinitionList ruleList)
        {
            int lCount = 0;

            // Count the rules
            lCount += ruleList.Count;

            foreach (RuleDefinition lCurrentRule in ruleList)
            {
                if (lCurrentRule.SubRules.Count > 0)
                {
                    lCount += GetRuleCount(lCurrentRule.SubRules);
                }
            }

            return lCount;
        }
    }
}
