using System;

namespace TormeVex.Quotation
{
    /// <summary>A warranty on a line item; DateTime.MinValue as expiration means it never expires.</summary>
    public partial class LineItemWarranty
    {
        public DateTime ExpirationDate { get; set; }
        public string Notes { get; set; }
    }
}
