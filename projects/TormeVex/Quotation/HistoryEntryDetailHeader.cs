using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The changes of one history group: each field's old and new value.</summary>
    public class HistoryEntryDetailHeader
    {
        public string GroupName { get; set; }
        public List<HistoryEntryDetail> Details { get; set; } = new List<HistoryEntryDetail>();
    }

    /// <summary>A field's change within a history entry.</summary>
    public class HistoryEntryDetail
    {
        public string FieldName { get; set; }
        public HistoryDetailHandling Handling { get; set; }
        public string OldValue { get; set; }
        public string NewValue { get; set; }
    }
}
