/*
 * Touch quote data of one line item, carrying its custom line name.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Quotation
{
    public partial class TouchQuoteLineItemInformation
    {
        public string CustomLineName { get; set; }



    }
}
