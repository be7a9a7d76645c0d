/*
 * A list of Discounts that adds nothing beyond List<Discounts>.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class DiscountsList : List<Discounts>
    {
    }
}
