using System;
using System.Collections.Generic;

namespace ZALDETIA.TransactionControl
{
    /// <summary>Which of an item's locations the journal lists; sent to the server as its number.</summary>
    public enum JournalLocationFilter
    {
    }

    /// <summary>Raised by the journal's Item Master and All Locations buttons with the item's ID.</summary>
    public delegate void ToggleItemMasterEventHandler(int ItemID);
    public delegate void ToggleAllLocationsEventHandler(int ItemID);

    /// <summary>
    /// The journal's filter: the document types shown (-1 alone: all), the date range (1 and 2: the
    /// last one or two months, 3: FromDate to ToDate, else all), the location filter and the texts
    /// a transaction's document number, reason, sub-location, user and lot must match.
    /// </summary>
    public class JournalPreferences
    {
        public List<int> DocTypes { get; } = new List<int>();
        public int Range { get; set; }
        public DateTime? FromDate { get; set; }
        public DateTime? ToDate { get; set; }
        public JournalLocationFilter LocationFilter { get; set; }
        public string DocumentNumber { get; set; } = string.Empty;
        public string Reason { get; set; } = string.Empty;
        public string SubLocation { get; set; } = string.Empty;
        public string UserName { get; set; } = string.Empty;
        public string LotNumber { get; set; } = string.Empty;
    }
}
