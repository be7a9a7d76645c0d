/*
 * A reduced version filter rule with a client hierarchy ID and a condition description instead of
 * client ID lists.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class VersionFilterRuleForAdmin
    {
        public int RuleID { get; set; }
        public int BrandVersion { get; set; }
        public int ClientHierarchyID { get; set; }
        public bool AllClients { get; set; }
        public string ConditionDescription { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }

    }
}
