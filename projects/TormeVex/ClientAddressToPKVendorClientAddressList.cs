/*
 * A list of client-to-vendor address pairs with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientAddressToPKVendorClientAddressList : List<ClientAddressToPKVendorClientAddress>
    {
    }
}
