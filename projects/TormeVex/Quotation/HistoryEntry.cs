using System;

namespace TormeVex.Quotation
{
    /// <summary>An entry of a quote's history: what was done, by whom, with a note.</summary>
    public partial class HistoryEntry
    {
        public Guid ID { get; set; }
        public Guid QuoteID { get; set; }
        public HistoryAction HistoryAction { get; set; }
        public Guid UserID { get; set; }
        public string Note { get; set; }
    }
}
