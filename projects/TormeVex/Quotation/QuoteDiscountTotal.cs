using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class QuoteDiscountTotal
    {
        public bool CalculatedValues { get; set; }



    }
}
