using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class QuoteDiscountTotal
    {
        /// <summary>Whether the totals were calculated, and so are to be saved.</summary>
        public bool CalculatedValues { get; set; }
        /// <summary>The item level totals by line item or setup charge ID.</summary>
        public List<QuoteDiscountItemLevelTotal> Values { get; } = new List<QuoteDiscountItemLevelTotal>();
        public Dictionary<string, QuoteDiscountInstallChargeTotal> InstallCharges { get; } = new Dictionary<string, QuoteDiscountInstallChargeTotal>();




    }
}
