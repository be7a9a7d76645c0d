/*
 * Sorts QuickCode objects in ascending TreeOrder for non-generic IComparer sorts.
 */
namespace WeltaRia.BusinessLogic
{
    using System;
    using System.Collections;
    public class QuickCodeOrderComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            // Both arguments must be non-null QuickCode objects, or the cast throws.
            return ((QuickCode) x).TreeOrder.CompareTo(((QuickCode) y).TreeOrder);
        }
    }
}
