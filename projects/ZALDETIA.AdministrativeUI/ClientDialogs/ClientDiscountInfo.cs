// Written from its callers (formNewClient's discount list keeps one in each row's Tag).
using System;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>A client's discount as the discount list shows it: the percent as shown (15 for 15%), and the preset it came from (Guid.Empty for the client's own).</summary>
    public class ClientDiscountInfo
    {
        public Guid DiscountID { get; set; }
        public Guid PresetID { get; set; }
        public float Discount { get; set; }
    }
}
