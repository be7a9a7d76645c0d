using System;
using System.Collections;

namespace ZALDETIA.Controls.VirtualListView
{
    /// <summary>
    /// The list behind the virtual list view's collections: an ArrayList, and the Cleared
    /// event raised when Clear empties it.
    /// </summary>
    [Serializable]
    public class ListItemCollectionBase : IEnumerable
    {
        public delegate void ClearHandler();

        [field: NonSerialized]
        public event ClearHandler Cleared;

        protected ArrayList innerList = new ArrayList();

        public int Count
        {
            get { return innerList.Count; }
        }

        public object this[int index]
        {
            get { return innerList[index]; }
            set { innerList[index] = value; }
        }

        public int Add(object value)
        {
            return innerList.Add(value);
        }

        public void Clear()
        {
            innerList.Clear();
            if (Cleared != null)
                Cleared();
        }

        public bool Contains(object value)
        {
            return innerList.Contains(value);
        }

        public int IndexOf(object value)
        {
            return innerList.IndexOf(value);
        }

        public void Insert(int index, object value)
        {
            innerList.Insert(index, value);
        }

        public void Remove(object value)
        {
            innerList.Remove(value);
        }

        public void RemoveAt(int index)
        {
            innerList.RemoveAt(index);
        }

        public IEnumerator GetEnumerator()
        {
            return innerList.GetEnumerator();
        }
    }
}
