using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>Written from TorraTo's line item container bottom module.</summary>
    public partial class GCNewWorkFlow
    {
        /// <summary>
        /// The master's lines of the configurator (ID and type) that a global change may reach: not
        /// deleted or canceled; none of a locked master unless includeLocked (as GetCandidates).
        /// </summary>
        public List<clsLineItem> GetCandidateLinesForGlobalChanges(clsLineItemMaster lim, Guid configuratorID, ConfiguratorTypes configuratorType, bool includeLocked)
        {
            if (lim.IsLocked && !includeLocked)
                return new List<clsLineItem>();
            return lim.LineItems.FindAll(line => !line.Deleted && line.Canceled != CanceledStatus.Canceled
                && line.ConfiguratorID == configuratorID && line.ConfiguratorType == configuratorType);
        }
    }
}
