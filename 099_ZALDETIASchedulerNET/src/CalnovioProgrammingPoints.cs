using ZALDETIA.UtilityLibrary;
using ZALDETIA.Data;
using ZALDETIA.DataBaseObject;
using TormeVex.Purchasing;
using ZALDETIA.WorkStationObject;
using ZALDETIA.RoutingObject;
using ZALDETIA.JobObject;
using ZALDETIA.TrackingShared;
using ZALDETIA.InventoryManager;
using TormeVex.InventoryAdjustment;
using ZALDETIA.InvManLib.Data.InventoryAdjustment;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Built-in default with no overrides, used when the configuration names this class; every hook
    /// keeps the base behaviour.
    /// </summary>
    public class CalnovioProgrammingPoints : ACalnovioProgrammingPoints
    {
    }
}
