/*
 * A list of store details with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingChangeStoreDetailsList : List<ClientGroupingChangeStoreDetails>
    {
    }
}
