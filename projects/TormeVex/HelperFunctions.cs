/*
 * Turns a sequence of integers into one comma-separated string.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace TormeVex
{
    public static class HelperFunctions
    {
        /// <summary>The numbers as "1,2,3", for an IN list.</summary>
        public static string ConvertIntListToCommaDelimitedList(IEnumerable<int> values)
        {
            // InvariantCulture keeps the digits and minus sign the same in every locale; an empty
            // sequence gives an empty string.
            return string.Join(",", values.Select(v => v.ToString(CultureInfo.InvariantCulture)));
        }
    }
}
