/*
 * Holds one payment of StandardQuote.QuotePayments. Amount is a float, unlike the quote's double
 * totals, and the type and the two statuses are integer codes.
 */
using System;

namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>A payment on the quote.</summary>
    public class StandardQuotePayment
    {
        public float Amount { get; set; }
        public string Description { get; set; }
        public string IntegrationID { get; set; }
        public DateTime Date { get; set; }
        public int PaymentType { get; set; }
        public int PaymentStatus { get; set; }
        public int VoidStatus { get; set; }
    }
}
