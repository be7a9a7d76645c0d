/*
 * A list of client-to-PKVendor links that also carries their client ID; the parameterless
 * constructor leaves ClientID as Guid.Empty.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientToPKVendorClientDataList : List<ClientToPKVendorClientData>
    {
        public ClientToPKVendorClientDataList()
        {
        }

        public ClientToPKVendorClientDataList(Guid clientID)
        {
            ClientID = clientID;
        }

        public Guid ClientID { get; set; }

    }
}
