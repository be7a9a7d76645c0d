/*
 * A list of QuoteDiscount entries with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class QuoteDiscountList : List<QuoteDiscount>
    {
    }
}
