/*
 * A list type for StandardQuotePayment entries that adds no members.
 */
using System.Collections.Generic;

namespace ZALDETIA.DealerIntegration.Framework
{
    public class StandardQuotePaymentList : List<StandardQuotePayment>
    {
    }
}
