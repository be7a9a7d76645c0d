using System.Collections;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// A list of T that is an ArrayList, as WeltaRia.WindowClassLibrary's window group reads a wrapping's window sets
    /// and a common's additional lines ((ArrayList)mg.WrappingDLL.WindowSets), like WindowList.
    /// </summary>
    public class ModelArrayList<T> : ArrayList, IEnumerable<T>
    {
        public new T this[int index]
        {
            get { return (T)base[index]; }
            set { base[index] = value; }
        }

        IEnumerator<T> IEnumerable<T>.GetEnumerator()
        {
            foreach (T item in this)
                yield return item;
        }
    }
}
