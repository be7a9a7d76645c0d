using System;

namespace PrineDex
{
    /// <summary>
    /// Mainly used when changing discount details such as BackOffice, Description, etc
    /// </summary>
    public class DiscountAddionalInfo
    {
        public Guid DiscountID { get; set; }
        public string DiscountName { get; set; }
        /// <summary>
        /// Description and BackOffice default to empty strings, not null.
        /// </summary>
        public string Description { get; set; } = string.Empty;
        public string BackOffice { get; set; } = string.Empty;
        public PriceMethods PriceMethod { get; set; }
    }
}
