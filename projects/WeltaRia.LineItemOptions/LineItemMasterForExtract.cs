using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>A line item master waiting for its line item options to be extracted.</summary>
    public class LineItemMasterForExtract
    {
        public Guid LineItemMasterID { get; set; }
        public Guid QuoteID { get; set; }
        public int Status { get; set; }
        public DateTime QuoteLastModified { get; set; }
    }
}
