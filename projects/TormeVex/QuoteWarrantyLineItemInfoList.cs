/*
 * A plain list of QuoteWarrantyLineItemInfo entries with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QuoteWarrantyLineItemInfoList : List<QuoteWarrantyLineItemInfo>
    {
    }
}
