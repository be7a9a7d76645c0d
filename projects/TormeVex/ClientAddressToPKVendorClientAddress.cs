/*
 * Pairs a client's ship address with a PK vendor ship address, each given by ID and name.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientAddressToPKVendorClientAddress
    {
        public Guid ShipAddressID { get; set; }
        public string ShipAddressName { get; set; }
        public Guid PKVendorShipAddressID { get; set; }
        public string PKVendorShipAddressName { get; set; }

    }
}
