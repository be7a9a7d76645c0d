/*
 * An extra charge on a line item with a decimal amount, keyed by its own int ID. It also carries
 * the appointment, line item and quote it belongs to.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemAdditionalCharge
    {
        public int LineItemAdditionalChargeID { get; set; }
        public int AppointmentID { get; set; }
        public Guid LineItemID { get; set; }
        public string Description { get; set; }
        public decimal Amount { get; set; }
        public Guid QuoteID { get; set; }

    }
}
