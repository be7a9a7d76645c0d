/*
 * Splits both quote numbers into alternating runs of digits and non-digits and compares them run
 * by run; the first unequal pair decides, and if all shared runs match, the one with fewer runs
 * sorts first, so "Q9" comes before "Q9-2".
 */
using System;
using System.Text.RegularExpressions;

namespace ZALDETIA.Controls.GroupGrid
{
    /// <summary>
    /// A quote number as a column value that sorts naturally: runs of digits compare by value, so
    /// "Q9-2" comes before "Q10-1" and "1000-9" before "1000-10"; other text compares ignoring case.
    /// </summary>
    public class SortByQuoteNumber : IComparable
    {
        private static readonly Regex Pieces = new Regex(@"\d+|\D+");

        public SortByQuoteNumber(string quoteNumber)
        {
            // A null quote number becomes empty, which has no runs and so sorts before any
            // non-empty number.
            QuoteNumber = quoteNumber ?? string.Empty;
        }

        public string QuoteNumber { get; private set; }

        public int CompareTo(object obj)
        {
            SortByQuoteNumber other = obj as SortByQuoteNumber;
            // Anything that is not a SortByQuoteNumber, null included, ranks below this value.
            if (other == null)
                return 1;
            MatchCollection a = Pieces.Matches(QuoteNumber), b = Pieces.Matches(other.QuoteNumber);
            for (int i = 0; i < a.Count && i < b.Count; i++)
            {
                string x = a[i].Value, y = b[i].Value;
                int result;
                if (char.IsDigit(x[0]) && char.IsDigit(y[0]))
                {
                    // Leading zeros are dropped and the longer digit run is larger, so runs of any
                    // length compare without overflow; "007" against "10" compares "7" with "10",
                    // and 7 comes first.
                    string tx = x.TrimStart('0'), ty = y.TrimStart('0');
                    result = tx.Length != ty.Length ? tx.Length.CompareTo(ty.Length) : string.CompareOrdinal(tx, ty);
                }
                else
                {
                    result = string.Compare(x, y, StringComparison.CurrentCultureIgnoreCase);
                }
                if (result != 0)
                    return result;
            }
            return a.Count.CompareTo(b.Count);
        }

        public override string ToString()
        {
            return QuoteNumber;
        }
    }
}
