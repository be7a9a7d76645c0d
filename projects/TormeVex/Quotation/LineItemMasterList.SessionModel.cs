using System;

namespace TormeVex.Quotation
{
    public partial class LineItemMasterList
    {
        /// <summary>The line with the ID, or null.</summary>
        public clsLineItemMaster GetLineItemMaster(Guid lineItemMasterID)
        {
            return Find(line => line.LineItemMasterID == lineItemMasterID);
        }
    }
}
