/*
 * Sorts NameGUID items by Name, ordinally.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class NameGUIDComparerByQuoteNumber : IComparer<NameValue.NameGUID>
    {
        /// <summary>Orders by Name (the quote number), ordinally.</summary>
        public int Compare(NameValue.NameGUID x, NameValue.NameGUID y)
        {
            // Compares character codes, so "Q10" sorts before "Q9"; a null Name sorts before any
            // text.
            return string.CompareOrdinal(x.Name, y.Name);
        }

    }
}
