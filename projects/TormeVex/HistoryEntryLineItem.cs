using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class HistoryEntryLineItem : Quotation.HistoryEntry
    {
        public HistoryEntryLineItem()
        {
            ID = Guid.NewGuid();
        }

        public HistoryEntryLineItem(LineItemHistoryTypes lineItemHistoryType)
        {
            ID = Guid.NewGuid();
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
