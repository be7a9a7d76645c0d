using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>A vendor's parts by location (the vendor set-up, the business layer).</summary>
    public class VendorPartList : List<VendorPart>
    {
    }
}
