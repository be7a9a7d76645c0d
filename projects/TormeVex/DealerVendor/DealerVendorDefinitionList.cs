using System.Collections.Generic;

namespace TormeVex.DealerVendor
{
    public class DealerVendorDefinitionList : List<DealerVendorDefinition>
    {
        /// <summary>The dealer vendor with this ID, or null.</summary>
        public DealerVendorDefinition GetVendor(int ID)
        {
            return Find(v => v.ID == ID);
        }
    }
}
