using System.Collections;

namespace WeltaRia
{
    /// <summary>Orders quick codes by their position in the product tree.</summary>
    public class QuickCodeComparer : IComparer
    {
        public int Compare(object x, object y)
        {
            return ((QuickCode)x).TreeOrder.CompareTo(((QuickCode)y).TreeOrder);
        }
    }
}
