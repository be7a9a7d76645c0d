using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class HistoryData
    {
        public string BackendName { get; set; }
        public string Data { get; set; }
        public string Handling { get; set; }
        public string DisplayName { get; set; }

    }
}
