using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRule
    {
        public List<System.Guid> ClientGroupingIds { get; set; } = new List<System.Guid>();
        public List<System.Guid> ClientIds { get; set; } = new List<System.Guid>();

        /// <summary>Saved with the rule by the admin; left out of the XML (its enum names no members, which XmlSerializer cannot write).</summary>
        [System.Xml.Serialization.XmlIgnore]
        public CentralizedProductFilteringActions ActionType { get; set; }


        public bool AllClients { get; set; }
        public DateTime EffectiveDate { get; set; }
        public DateTime EndDate { get; set; }
        public int RuleID { get; set; }
        public int RuleOrder { get; set; }
        public ProductGroups.LinkedObjectsForProductGroups TargetType { get; set; }
        public Guid? ObjectIDGuid1 { get; set; }
        public Guid? ObjectIDGuid2 { get; set; }
        public int? ObjectIDInt1 { get; set; }
        public int? ObjectIDInt2 { get; set; }

    }
}
