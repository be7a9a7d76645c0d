/*
 * A list of shipping branches, with no members beyond those of List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ShippingBranchList : List<ShippingBranch>
    {
    }
}
