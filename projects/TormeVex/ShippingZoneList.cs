/*
 * A list of Scheduling.ShippingZone objects, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ShippingZoneList : List<Scheduling.ShippingZone>
    {
    }
}
