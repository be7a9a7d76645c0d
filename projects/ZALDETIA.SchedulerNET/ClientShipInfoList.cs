using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The clients a shipping search may take or leave out (ZALDETIA.SchedulerNET.Shipping's FormSearchShippingWO).</summary>
    public class ClientShipInfoList : List<ClientShipInfo>
    {
    }
}
