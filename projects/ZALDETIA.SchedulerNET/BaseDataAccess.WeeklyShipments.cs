using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the weekly shipment editor (ZALDETIA.SchedulerNET.ShippingRevised's WeeklyShipmentDetails).</summary>
    public partial class BaseDataAccess
    {
        public virtual ShippingZoneList GetShippingZones()
        {
            ShippingZoneList zones = new ShippingZoneList();
            zones.AddRange(FillList<ShippingZone>(Query("GetShippingZones")));
            return zones;
        }
    }
}
