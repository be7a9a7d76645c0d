/*
 * One filter rule as a store view shows it: its ID, client scope, descriptions, and the brand by
 * ID and name.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleForStoreView
    {
        public int RuleID { get; set; }
        public bool AllClients { get; set; }
        public int ClientHierarchyID { get; set; }
        public string TargetActionDescription { get; set; }
        public string ConditionDescription { get; set; }
        public int BrandID { get; set; }
        public string BrandName { get; set; }

    }
}
