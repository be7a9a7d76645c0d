using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteDiscount
    {
        public QuoteDiscountPriceLevel PriceLevel { get; set; }
        public QuoteDiscountValueType ValueType { get; set; }


        public string Name { get; set; }
        public int ID { get; set; }
        public decimal Value { get; set; }
        public bool IncludeCharges { get; set; }
        public bool IncludeSetupCharges { get; set; }

    }
}
