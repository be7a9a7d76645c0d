/*
 * A named List of dealer vendor purchase orders with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class DealerVendorPOList : List<DealerVendorPO>
    {
    }
}
