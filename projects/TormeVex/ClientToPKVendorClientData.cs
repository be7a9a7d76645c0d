/*
 * Links a client to a PKVendor client through an int vendor ID and a Guid client ID, with a name
 * and address links.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ClientToPKVendorClientData
    {
        /// <summary>
        /// True when either ID is still at its default, 0 or Guid.Empty.
        /// </summary>
        public bool HasEmptyIDs()
        {
            return PKVendorID == 0 || PKVendorClientID == Guid.Empty;
        }

        public int PKVendorID { get; set; }
        public Guid PKVendorClientID { get; set; }
        public string PKVendorClientName { get; set; }
        public ClientAddressToPKVendorClientAddressList ClientAddressToPKVendorClientAddresses { get; set; }

    }
}
