using System;
using System.Collections.Generic;
namespace TormeVex.Scheduling
{
    public class ShippingZone
    {
        public Guid ShippingZoneID { get; set; }
        public string Name { get; set; }
        public string Notes { get; set; }

        /// <summary>The weekly shipment's zone list (ZALDETIA.SchedulerNET.ShippingRevised, ZALDETIA.SchedulerNET.Shipping) shows the zones by name, and ZALDETIA.SchedulerNET.Shipping's shipment details reads a zone's name from it.</summary>
        public override string ToString()
        {
            return Name ?? string.Empty;
        }

    }
}
