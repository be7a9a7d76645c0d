/*
 * Holds what is already known about one stored line item: whether it exists, its cancel and
 * manufacturing status, and its drawing hash code with a check digit.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class LineItemExistingData
    {
        /// <summary>
        /// Sets only the ID. LineExists starts false and the two nullable properties start null, so
        /// callers must fill in the rest.
        /// </summary>
        public LineItemExistingData(Guid lineItemID)
        {
            LineItemID = lineItemID;
        }

        public Guid LineItemID { get; set; }
        public bool LineExists { get; set; }
        public Quotation.CanceledStatus Canceled { get; set; }
        public Scheduling.ScheduledStatus ManufacturingStatus { get; set; }
        public string UnitDrawingHashCode { get; set; }
        public int UnitDrawingHashCodeCheckDigit { get; set; }
        public long? LineItemIDInt { get; set; }
        public bool? CreatedByInternalUser { get; set; }

    }
}
