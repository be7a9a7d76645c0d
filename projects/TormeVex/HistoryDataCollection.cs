using System;
using System.Collections.Generic;
using TormeVex.Quotation;

namespace TormeVex
{
    /// <summary>The values of a history group by field name; a field added twice keeps its last value.</summary>
    public class HistoryDataCollection : Dictionary<string, HistoryData>
    {
        /// <summary>Adds a value under its own backend name (the display name can change, the backend name is compared).</summary>
        public void AddEntry(string displayName, string backendName, string data)
        {
            this[backendName] = new HistoryData { BackendName = backendName, DisplayName = displayName, Data = data, Handling = HistoryDetailHandling.Standard };
        }

        public void AddEntry(string displayName, string data)
        {
            AddEntry(displayName, data, HistoryDetailHandling.Standard);
        }

        public void AddEntry(string displayName, string data, HistoryDetailHandling handling)
        {
            this[displayName] = new HistoryData { BackendName = displayName, DisplayName = displayName, Data = data, Handling = handling };
        }
    }
}
