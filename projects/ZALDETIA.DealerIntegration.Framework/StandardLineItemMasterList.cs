/*
 * A list type for StandardLineItemMaster entries that adds no members.
 */
using System.Collections.Generic;

namespace ZALDETIA.DealerIntegration.Framework
{
    public class StandardLineItemMasterList : List<StandardLineItemMaster>
    {
    }
}
