using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWarrantyInfo
    {
        public List<TormeVex.QuoteWarrantyLineItem> LineItems { get; set; }

        public bool ContainsData { get; set; }

        public int ID { get; set; }

    }
}
