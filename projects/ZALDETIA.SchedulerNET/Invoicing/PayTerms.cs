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

        // The pay terms table's columns (as ZALDETIA.RemoteDataAccessSQL and the purchasing screens read them) that FillObject fills by name.
        public Guid PayTermsID { set => ID = value; }
        public string PayTermsCode { set => Code = value; }
        public string Abbrev { set => Abbreviation = value; }
        public double DiscountPct { set => DiscountPercent = value; }

        public override string ToString()
        {
            return Code;
        }
    }
}
