using System.Collections.Generic;
using TormeVex.Quotation;

namespace TormeVex
{
    /// <summary>The values of a history group by field name; a field added twice keeps its last value.</summary>
    public class HistoryDataCollection : Dictionary<string, HistoryData>
    {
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
