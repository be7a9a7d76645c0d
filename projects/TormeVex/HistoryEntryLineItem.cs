using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class HistoryEntryLineItem : Quotation.HistoryEntry
    {
        /// <summary>A new line entry with its own ID and an empty change list, which the loaders read the stored changes into.</summary>
        public HistoryEntryLineItem()
        {
            ID = Guid.NewGuid();
            HistoryEntryDetailHeaderList = new Quotation.HistoryEntryDetailHeaderList();
        }

        public HistoryEntryLineItem(LineItemHistoryTypes lineItemHistoryType) : this()
        {
            LineItemHistoryType = lineItemHistoryType;
        }

        public LineItemHistoryTypes LineItemHistoryType { get; set; }

        public Guid LineItemID { get; set; }
        public int NewMasterNumber { get; set; }
        public Guid QuoteHistoryID { get; set; }
        public int OldMasterNumber { get; set; }
        public int NewMinorNumber { get; set; }
        public int OldMinorNumber { get; set; }

    }
}
