/*
 * Sets the backorder flag on a line item and on every item nested below it.
 */
using System;

namespace TormeVex.Quotation
{
    public static class clsLineItemHelper
    {
        public static void SetLineItemBackorderStatus(clsLineItem lineItem, Boolean isBackordered)
        {
            lineItem.Backordered = isBackordered;
            // Recurses into every child, so the LineItems collection must not be null at any
            // level.
            foreach (clsLineItem _childItem in lineItem.LineItems)
            {
                _childItem.Backordered = isBackordered;
                SetLineItemBackorderStatus(_childItem, isBackordered);
            }
        }
    }
}
