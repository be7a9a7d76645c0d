using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The payments recorded on a quote.</summary>
    public class QuotePaymentList : List<QuotePayment>
    {
    }
}
