using System;
using System.Linq;
using TormeVex.Scheduling;

namespace TormeVex
{
    /// <summary>The shipping helpers ZALDETIA.SchedulerNET.ShippingRevised's shipment editor calls: a zone or method found by name, and the checks of work
    /// orders dropped on a shipment.</summary>
    public static partial class MyUtilities
    {
        /// <summary>The method of the name (ignoring case and outer spaces); null when none.</summary>
        public static ShippingMethod FindSelectedShipMethod(ShippingMethodList Methods, string Name)
        {
            return Methods == null || Name == null ? null : Methods.FirstOrDefault(m => string.Equals((m.Name ?? string.Empty).Trim(), Name.Trim(), StringComparison.OrdinalIgnoreCase));
        }

        public static ShippingZone FindSelectedShipZone(ShippingZoneList Zones, string Name)
        {
            return Zones == null || Name == null ? null : Zones.FirstOrDefault(z => string.Equals((z.Name ?? string.Empty).Trim(), Name.Trim(), StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Whether every work order goes by the shipment's zone and method (an empty ID on either side matches any).</summary>
        public static bool IsShipZoneNShipMethodMatch(Guid ShippingZoneID, Guid ShippingMethodID, WorkOrderList WorkOrders)
        {
            return WorkOrders.All(o => (ShippingZoneID == Guid.Empty || o.ShippingZone2ID == Guid.Empty || o.ShippingZone2ID == ShippingZoneID)
                && (ShippingMethodID == Guid.Empty || o.ShippingMethod2ID == Guid.Empty || o.ShippingMethod2ID == ShippingMethodID));
        }

        /// <summary>Whether the orders' weight on top of what the shipment holds passes its trailer's capacity (0: no limit).</summary>
        public static bool OverLoadCapacity(WorkOrderList WorkOrders, IShipmentLoad Shipment)
        {
            return Shipment.TrailerCapacity > 0 && Shipment.ActualTrailerCapacity + WorkOrders.Sum(o => o.TotalWeight) > Shipment.TrailerCapacity;
        }

        /// <summary>Whether the shipment's trailer area is already used up (0: no limit); the model holds no area per work order.</summary>
        public static bool OverAreaCapacity(WorkOrderList WorkOrders, IShipmentLoad Shipment)
        {
            return Shipment.TrailerAreaCapacity > 0 && Shipment.ActualTrailerAreaCapacity >= Shipment.TrailerAreaCapacity;
        }
    }
}
