using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWarrantyInfo
    {
        public bool ContainsData { get; set; }

        public int ID { get; set; }

    }
}
