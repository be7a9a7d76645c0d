/*
 * Holds one dealer vendor purchase order's ID, number, PO ID and numeric status.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class DealerVendorPO
    {
        public int ID { get; set; }
        public int PONumber { get; set; }
        public int POID { get; set; }
        public int POStatus { get; set; }

    }
}
