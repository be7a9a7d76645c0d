using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class ClientGroupingList : List<ClientGrouping>
    {
        /// <summary>The IDs of the groupings hashed into a rule set's key (null until set).</summary>
        public List<Guid> HashedIDList { get; set; }

    }
}
