/*
 * A plain List of Inventory.VendorLimitedInfo with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class VendorLimitedInfoList : List<Inventory.VendorLimitedInfo>
    {
    }
}
