/*
 * Describes a client grouping for administration: its identity and integration IDs, its hierarchy
 * place, its export flags, its version, and its clients and child groupings.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public partial class ClientGroupingForAdmin
    {
        /// <summary>
        /// Both ID lists start empty, while ClientInformations and Version start null.
        /// </summary>
        public List<Guid> ClientIDs { get; set; } = new List<Guid>();

        public List<System.Guid> ChildGroupingIDs { get; set; } = new List<System.Guid>();

        public Guid ClientGroupingID { get; set; }
        public string GroupBackendName { get; set; }
        public string GroupType { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }
        public bool Deleted { get; set; }
        public int HierarchyID { get; set; }
        public byte HierarchyLevel { get; set; }
        public bool ExcludeFromVendorExport { get; set; }
        public int GroupHierarchyID { get; set; }
        public bool SelectedForExport { get; set; }
        public Dictionary<Guid, Clients> ClientInformations { get; set; }
        public ClientGroupingVersion Version { get; set; }

    }
}
