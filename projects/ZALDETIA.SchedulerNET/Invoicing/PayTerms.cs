using System;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>Payment terms of an invoice: due day, early-payment discount and notes.</summary>
    public class PayTerms
    {
        public Guid ID { get; set; }
        public string Code { get; set; } = string.Empty;
        public string Terms { get; set; } = string.Empty;
        public string Abbreviation { get; set; } = string.Empty;
        public double DiscountPercent { get; set; }
        public int DiscountDay { get; set; }
        public int InvoiceDay { get; set; }
        public string Notes { get; set; } = string.Empty;

        public override string ToString()
        {
            return Code;
        }
    }
}
