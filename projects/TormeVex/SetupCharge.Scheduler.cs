using System;
using System.Collections.Generic;

namespace TormeVex
{
    public partial class SetupCharge
    {
        /// <summary>Whether the invoice being made charges it.</summary>
        public bool AppliedToInvoice { get; set; }
        public double Quantity { get; set; }
        /// <summary>The quote discount's share of each setup charge, by setup charge ID.</summary>
        public Dictionary<Guid, SetupChargeDiscountTotal> QuoteDiscountTotals { get; set; } = new Dictionary<Guid, SetupChargeDiscountTotal>();
    }

    /// <summary>The quote discount's share of a setup charge.</summary>
    public class SetupChargeDiscountTotal
    {
        public double DealerPriceDiscount { get; set; }
    }
}
