/*
 * A retention amount on a line item: a float percentage, a quantity and a value, tied to an option
 * quote and an invoice. It has a Deleted flag.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemRetention
    {
        public bool Deleted { get; set; }
        public int LineItemRetentionID { get; set; }
        public float Percentage { get; set; }
        public Guid OptionQuoteID { get; set; }
        public double Quantity { get; set; }
        public Guid InvoiceID { get; set; }
        public double RetentionValue { get; set; }


    }
}
