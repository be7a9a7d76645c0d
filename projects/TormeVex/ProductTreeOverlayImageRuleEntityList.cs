/*
 * Named list of ProductTreeOverlayImageRuleEntity items that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ProductTreeOverlayImageRuleEntityList : List<ProductTreeOverlayImageRuleEntity>
    {
    }
}
