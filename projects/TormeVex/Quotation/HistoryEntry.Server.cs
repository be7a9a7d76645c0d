/*
 * Adds to HistoryEntry when, on which machine and by whom it was made, its order and quote status,
 * and its field changes.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class HistoryEntry
    {
        public QuoteStatus Status { get; set; }
        public int Sequence { get; set; }
        /// <summary>
        /// Starts empty, so AddHistoryEntryDetail can be called on a new entry right away.
        /// </summary>
        public HistoryEntryDetailHeaderList HistoryEntryDetailHeaderList { get; set; } = new HistoryEntryDetailHeaderList();
        public string AdditionalDetail { get; set; }
        public DateTime EntryDate { get; set; }
        public Guid MachineID { get; set; }
        public string UserName { get; set; }
    }
}
