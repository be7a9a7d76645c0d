using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class HistoryGroup
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }

    }
}
