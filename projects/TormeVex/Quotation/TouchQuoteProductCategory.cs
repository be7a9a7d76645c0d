/*
 * A touch quote product category: an ID and a category number.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class TouchQuoteProductCategory
    {
        public int ID { get; set; }
        public int Category { get; set; }


    }
}
