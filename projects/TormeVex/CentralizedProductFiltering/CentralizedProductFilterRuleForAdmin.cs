/*
 * A flat record of one filter rule as an admin screen lists it: descriptions, client scope,
 * effective and end dates, and order.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleForAdmin
    {
        public string TargetActionDescription { get; set; }
        public string ConditionDescription { get; set; }
        public int ClientHierarchyID { get; set; }
        public bool AllClients { get; set; }
        public DateTime EffectiveDate { get; set; }
        public DateTime EndDate { get; set; }
        public int RuleID { get; set; }
        public int RuleOrder { get; set; }

    }
}
