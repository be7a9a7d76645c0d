/*
 * Default hook set with no overrides, created directly when configuration names it.
 */
using TormeVex.Purchasing;
using ZALDETIA.TrackingShared;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    public class CalnovioProgrammingPoints : ACalnovioProgrammingPoints
    {
    }
}
