/*
 * A plain list of DiscountCode items with no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex.NameValue
{
    public class DiscountCodeList : List<DiscountCode>
    {
    }
}
