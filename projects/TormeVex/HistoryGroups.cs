using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class HistoryGroups
    {
        public List<TormeVex.HistoryGroup> Values { get; set; }

    }
}
