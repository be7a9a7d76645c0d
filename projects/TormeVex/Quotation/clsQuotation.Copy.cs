using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The quote members ParadigmPlus's copy and alternate call.</summary>
    public partial class clsQuotation
    {
        /// <summary>Some line of the quote holds a special order unit.</summary>
        public bool HasSpecialOrderLines()
        {
            return LineItemMasters.Exists(master => master.HasSpecialOrderUnit());
        }

        /// <summary>Adds the IDs of the quote's line items and of its lines (either list may be null).</summary>
        public void RetrieveLineIDs(List<Guid> lineItemIDs, List<Guid> lineItemMasterIDs)
        {
            foreach (clsLineItemMaster master in LineItemMasters)
            {
                if (lineItemMasterIDs != null)
                    lineItemMasterIDs.Add(master.LineItemMasterID);
                if (lineItemIDs != null)
                    master.GetAllLineItems().ForEach(line => lineItemIDs.Add(line.LineItemID));
            }
        }
    }
}
