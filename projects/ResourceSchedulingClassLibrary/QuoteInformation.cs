/*
 * Groups a quote's header data, its shipping address split over separate fields, and its line
 * items, as the service record references it.
 */
using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.Quotation;

namespace ResourceSchedulingClassLibrary
{
    /// <summary>The quote behind a service: number, status, shipping address, notes and line items.</summary>
    public class QuoteInformation
    {
        public QuoteInformation()
        {
            // Starts as an empty list so a new quote can be filled by adding items; the public
            // setter still lets a caller swap in another list or null.
            this.LineItems = new List<LineItemInformation>();
        }

        public Guid QuoteID { get; set; }

        public string QuoteNumber { get; set; }

        public QuoteStatus QuoteStatus { get; set; }

        public ScheduledStatus ManufacturingStatus { get; set; }

        public string ClientName { get; set; }

        public string QuoteNotes { get; set; }

        public string ShipName { get; set; }

        public string ShipAddress1 { get; set; }

        public string ShipAddress2 { get; set; }

        public string ShipAddress3 { get; set; }

        public string ShipCity { get; set; }

        public string ShipState { get; set; }

        public string ShipZip { get; set; }

        public string ShipPhone { get; set; }

        public List<LineItemInformation> LineItems { get; set; }
    }
}
