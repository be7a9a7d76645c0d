// Written from its callers (ZALDETIA.SchedulerNET's view grid adapters, for the "Quote #" and "SO #" columns).
using System;
using System.Collections;

namespace ZALDETIA.Controls.GroupGrid
{
    /// <summary>Compares two values as quote numbers (see SortByQuoteNumber): runs of digits by value.</summary>
    public class SortByQuoteNumberComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            return new SortByQuoteNumber(Convert.ToString(x)).CompareTo(new SortByQuoteNumber(Convert.ToString(y)));
        }
    }
}
