/*
 * One history entry of a version rule: which rule, brand, version and type, what action was taken,
 * when, and by which user.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class VersionRuleHistory
    {
        public int HistoryID { get; set; }
        public int RuleID { get; set; }
        public int BrandID { get; set; }
        public int BrandVersion { get; set; }
        public VersionType RuleType { get; set; }
        public CatalogVersionActionType Action { get; set; }
        public DateTime ModifiedDate { get; set; }
        public string User { get; set; }

    }
}
