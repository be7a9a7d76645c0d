/*
 * Keeps each brand's rule set by integer key, plus a flat index of every rule by ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public partial class CentralizedProductFilterRuleSets : Dictionary<int, CentralizedProductFilterRuleSet>
    {
        /// <summary>The rules of every set by rule ID, rebuilt from the sets.</summary>
        public Dictionary<int, CentralizedProductFilterRule> RulesByID { get; } = new Dictionary<int, CentralizedProductFilterRule>();

        /// <summary>
        /// Starts from an empty index each time, so it must be run again after sets or rules
        /// change.
        /// </summary>
        public void BuildFilterRulesHashTable()
        {
            RulesByID.Clear();
            foreach (CentralizedProductFilterRuleSet set in Values)
            {
                foreach (CentralizedProductFilterRule rule in set)
                {
                    // Assigning through the indexer means a rule ID repeated across sets keeps the
                    // last one visited.
                    RulesByID[rule.RuleID] = rule;
                }
            }
        }

    }
}
