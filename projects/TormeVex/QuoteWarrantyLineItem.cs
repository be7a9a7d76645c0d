using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteWarrantyLineItem
    {
        public int ID { get; set; }


    }
}
