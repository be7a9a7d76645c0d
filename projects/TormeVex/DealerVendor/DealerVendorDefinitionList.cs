using System.Collections.Generic;

namespace TormeVex.DealerVendor
{
    public class DealerVendorDefinitionList : List<DealerVendorDefinition>
    {
        /// <summary>The dealer vendor of that ID (null when the list holds none).</summary>
        public DealerVendorDefinition GetVendor(int ID)
        {
            return Find(vendor => vendor.ID == ID);
        }
    }
}
