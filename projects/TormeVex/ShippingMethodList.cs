/*
 * A list of Scheduling.ShippingMethod objects, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ShippingMethodList : List<Scheduling.ShippingMethod>
    {
    }
}
