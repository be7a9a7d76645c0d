/*
 * A typed list of history entries that adds nothing to List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>
    /// Can also hold HistoryEntryLineItem entries, which derive from HistoryEntry.
    /// </summary>
    public class HistoryEntryList : List<TormeVex.Quotation.HistoryEntry>
    {
    }
}
