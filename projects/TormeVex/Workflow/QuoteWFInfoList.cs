using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Quote workflows.</summary>
    public partial class QuoteWFInfoList : List<QuoteWFInfo>
    {
        public void Sort(QuoteWFInfoSortOptions option)
        {
            if (option == QuoteWFInfoSortOptions.StartDate)
                Sort((x, y) => x.StartDate.CompareTo(y.StartDate));
            else
                Sort((x, y) => string.CompareOrdinal(x.QuoteNumber, y.QuoteNumber));
        }

        /// <summary>The page of the list from index on, at most count items (fewer at the end).</summary>
        public new QuoteWFInfoList GetRange(int index, int count)
        {
            QuoteWFInfoList page = new QuoteWFInfoList();
            page.AddRange(base.GetRange(Math.Min(index, Count), Math.Max(0, Math.Min(count, Count - index))));
            return page;
        }

    }
}
