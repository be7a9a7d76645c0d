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

        public Quotation.HistoryAction HistoryAction { get; set; }
        public string Note { get; set; }
        public Guid ID { get; set; }
        public Guid LineItemID { get; set; }
        public int NewMasterNumber { get; set; }
        public Guid QuoteID { get; set; }
        public Guid QuoteHistoryID { get; set; }
        public Quotation.HistoryEntryDetailHeaderList HistoryEntryDetailHeaderList { get; set; }
        public int OldMasterNumber { get; set; }
        public int NewMinorNumber { get; set; }
        public int OldMinorNumber { get; set; }
        public Guid MachineID { get; set; }
        public int Sequence { get; set; }
        public string UserName { get; set; }
        public DateTime EntryDate { get; set; }

    }
}
