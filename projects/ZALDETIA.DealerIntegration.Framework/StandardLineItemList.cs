/*
 * A list type for StandardLineItem entries that adds no members.
 */
using System.Collections.Generic;

namespace ZALDETIA.DealerIntegration.Framework
{
    public class StandardLineItemList : List<StandardLineItem>
    {
    }
}
