using System;

namespace TormeVex.Quotation
{
    /// <summary>A quote as a template stands for it.</summary>
    public class Quote
    {
        public Guid QuoteID { get; set; }
    }
}
