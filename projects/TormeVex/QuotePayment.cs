using System.Collections.Generic;
using System;

namespace TormeVex
{
    /// <summary>A payment recorded on a quote.</summary>
    public partial class QuotePayment
    {
        public CreditCardInformation CreditCardInfo { get; set; } = new CreditCardInformation();

        public decimal Amount { get; set; }
        public string Description { get; set; }
        public string IntegrationID { get; set; }
        public DateTime Date { get; set; }
        public int PaymentType { get; set; }
        public int PaymentStatus { get; set; }
        public int VoidStatus { get; set; }
    }
}
