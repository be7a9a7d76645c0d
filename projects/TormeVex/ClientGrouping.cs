using System;

namespace TormeVex
{
    /// <summary>A client grouping a client belongs to, by its ID and its integration IDs.</summary>
    public class ClientGrouping
    {
        public Guid ClientGroupingID { get; set; }
        public string IntegrationID { get; set; }
        public string IntegrationID2 { get; set; }
        public string GroupBackendName { get; set; }
        /// <summary>The grouping's type, as the administrative UI's client form lists and sorts a client's groupings by it.</summary>
        public string GroupType { get; set; }
    }
}
