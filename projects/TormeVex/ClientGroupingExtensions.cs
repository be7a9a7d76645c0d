using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Lookups in a client's groupings.</summary>
    public static class ClientGroupingExtensions
    {
        /// <summary>True when the client is in the grouping with both integration IDs (null matches none set).</summary>
        public static bool Contains(this List<ClientGrouping> groupings, Guid clientGroupingID, string integrationID, string integrationID2)
        {
            return groupings != null && groupings.Exists(g => g.ClientGroupingID == clientGroupingID
                && string.Equals(g.IntegrationID, integrationID) && string.Equals(g.IntegrationID2, integrationID2));
        }
    }
}
