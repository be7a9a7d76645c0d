/*
 * Named list of PromotionDiscount items that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PromotionDiscountList : List<PromotionDiscount>
    {
    }
}
