/*
 * One service order entry: a client, a quote by ID and number, a ship hash, a lot, the ordered
 * count and a first address line.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ServiceOrder
    {
        public Guid ClientID { get; set; }
        public string ShipHash { get; set; }
        public string Lot { get; set; }
        public int Ordered { get; set; }
        public Guid QuoteID { get; set; }
        public string Address1 { get; set; }
        public string QuoteNumber { get; set; }

    }
}
