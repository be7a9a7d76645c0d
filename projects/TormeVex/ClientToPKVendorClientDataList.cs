using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientToPKVendorClientDataList : List<ClientToPKVendorClientData>
    {
        public Guid ClientID { get; set; }

    }
}
