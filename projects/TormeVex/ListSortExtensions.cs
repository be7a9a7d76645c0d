using System.Collections;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Sorts a typed list with an untyped comparer (DiscountInfoComparer).</summary>
    public static class ListSortExtensions
    {
        public static void Sort<T>(this List<T> list, IComparer comparer)
        {
            list.Sort((x, y) => comparer.Compare(x, y));
        }
    }
}
