using System;
using System.Collections.Generic;
namespace TormeVex.Scheduling
{
    public class ShippingZone
    {
        public Guid ShippingZoneID { get; set; }
        public string Name { get; set; }
        public string Notes { get; set; }

    }
}
