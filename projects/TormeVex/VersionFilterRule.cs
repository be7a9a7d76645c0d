/*
 * Data of one version filter rule: brand, version, date range and type, and the clients and client
 * groupings it names.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class VersionFilterRule
    {
        /// <summary>
        /// Both lists start empty on a new instance, so adding needs no null check.
        /// </summary>
        public List<System.Guid> ClientIds { get; set; } = new List<System.Guid>();
        public List<System.Guid> ClientGroupingIds { get; set; } = new List<System.Guid>();

        public int RuleID { get; set; }
        public bool AllClients { get; set; }
        public int BrandVersion { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public VersionType RuleType { get; set; }
        public int BrandID { get; set; }
        public Guid VersionID { get; set; }

    }
}
