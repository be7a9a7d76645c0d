/*
 * Named list of PromotionClientDiscountOverride items that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PromotionClientDiscountOverrideList : List<PromotionClientDiscountOverride>
    {
    }
}
