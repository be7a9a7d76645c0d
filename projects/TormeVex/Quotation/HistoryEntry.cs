using System.Collections.Generic;
using System;

namespace TormeVex.Quotation
{
    /// <summary>An entry of a quote's history: what was done, by whom, with a note.</summary>
    public partial class HistoryEntry
    {
        public HistoryEntry()
        {
        }

        /// <summary>A history entry of the quote, with an ID of its own.</summary>
        public HistoryEntry(Guid quoteID)
        {
            ID = Guid.NewGuid();
            QuoteID = quoteID;
        }

        public Guid ID { get; set; }
        public Guid QuoteID { get; set; }
        public HistoryAction HistoryAction { get; set; }
        public Guid UserID { get; set; }
        public string Note { get; set; }
    }
}
