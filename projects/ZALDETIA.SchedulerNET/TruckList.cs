using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The trailers a branch holds, as the trailer screen lists them.</summary>
    public class TruckList : List<Truck>
    {
    }
}
