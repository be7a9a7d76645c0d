using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingList : List<ClientGrouping>
    {
        /// <summary>The IDs of the groupings in the list, which a filter rule granted to a grouping is matched against.</summary>
        public List<Guid> HashedIDList { get { return ConvertAll(grouping => grouping.ClientGroupingID); } }

    }
}
