/*
 * A version filter rule with its brand's name and a condition description, holding no client IDs;
 * data only, like VersionFilterRule.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class VersionFilterRuleForStoreView
    {
        public int RuleID { get; set; }
        public int BrandVersion { get; set; }
        public VersionType RuleType { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public int BrandID { get; set; }
        public string BrandName { get; set; }
        public string ConditionDescription { get; set; }

    }
}
