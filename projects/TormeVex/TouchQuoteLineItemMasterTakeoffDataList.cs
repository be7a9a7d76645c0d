/*
 * A List of Quotation.TouchQuoteLineItemMasterTakeoffData with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class TouchQuoteLineItemMasterTakeoffDataList : List<Quotation.TouchQuoteLineItemMasterTakeoffData>
    {
    }
}
