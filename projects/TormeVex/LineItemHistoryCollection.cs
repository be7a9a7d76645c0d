using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The line item snapshots of a line item master's history, by line item ID.</summary>
    public class LineItemHistoryCollection : Dictionary<Guid, LineItemHistory>
    {
        public LineItemHistory AddLineItemHistory(Guid lineItemID, int lineNumber)
        {
            LineItemHistory history = new LineItemHistory { LineItemID = lineItemID, LineNumber = lineNumber };
            this[lineItemID] = history;
            return history;
        }
    }
}
