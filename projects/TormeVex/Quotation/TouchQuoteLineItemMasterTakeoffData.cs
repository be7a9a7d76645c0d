/*
 * One named takeoff value, held in both a decimal and a text form, keyed by a long ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public class TouchQuoteLineItemMasterTakeoffData
    {
        public long ID { get; set; }
        public string Name { get; set; }
        public decimal NumericValue { get; set; }
        public string StringValue { get; set; }


    }
}
