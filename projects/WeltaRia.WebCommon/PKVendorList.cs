using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    /// <summary>The PK vendors that a data access reads from the PKVendors table.</summary>
    public class PKVendorList : List<PKVendor>
    {
        public PKVendorList()
        {
        }

        public PKVendorList(int capacity) : base(capacity)
        {
        }
    }
}
