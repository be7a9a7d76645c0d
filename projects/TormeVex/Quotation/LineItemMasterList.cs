/*
 * Part of LineItemMasterList, a List of clsLineItemMaster, adding a check by line item master ID.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList : List<clsLineItemMaster> {
        public bool ContainsID(Guid lineItemMasterID)
        {
            return Exists(m => m.LineItemMasterID == lineItemMasterID);
        }
 }
}
