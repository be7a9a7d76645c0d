using System;
using System.Collections.Generic;
namespace TormeVex.Scheduling
{
    public class ShippingZone
    {
        public Guid ShippingZoneID { get; set; }
        public string Name { get; set; }
        public string Notes { get; set; }

        /// <summary>The weekly shipment's zone list (013, 282) shows the zones by name, and 282's shipment details reads a zone's name from it.</summary>
        public override string ToString()
        {
            return Name ?? string.Empty;
        }

    }
}
