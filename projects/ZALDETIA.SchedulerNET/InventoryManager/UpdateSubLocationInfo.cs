using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>The sub-location an inventory adjustment moves quantity in or out of (none when null),
    /// and the quantity each sub-location changed by, recorded by the adjustment so that it can be undone.</summary>
    public class UpdateSubLocationInfo
    {
        /// <summary>No sub-location: the adjustment's quantity deltas are recorded only.</summary>
        public UpdateSubLocationInfo()
        {
        }

        public UpdateSubLocationInfo(int? SubLocationID)
        {
            this.SubLocationID = SubLocationID;
        }

        public int? SubLocationID { get; set; }

        /// <summary>Sub-location ID to its quantity change.</summary>
        public Dictionary<int, double> SubLocationQuantityDeltas { get; set; }
    }
}
