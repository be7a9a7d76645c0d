using System.Collections.Generic;

namespace TormeVex
{
    public class ClientToPKVendorClientDataList : List<ClientToPKVendorClientData>
    {
    }
}
