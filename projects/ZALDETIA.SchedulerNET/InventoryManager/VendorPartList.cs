using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>A vendor's parts by location (231's vendor set-up, 095's business layer).</summary>
    public class VendorPartList : List<VendorPart>
    {
    }
}
