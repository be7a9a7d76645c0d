using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingList : List<ClientGrouping>
    {
    }
}
