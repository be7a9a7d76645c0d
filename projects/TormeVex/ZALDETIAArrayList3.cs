using System.Collections;

namespace TormeVex
{
    /// <summary>
    /// A list of the data access's records (quick codes, standards, dimensions); a record set under
    /// a key (SetValueForKey) takes its place in the list and is found again under that key.
    /// </summary>
    public class ZALDETIAArrayList3 : ZALDETIAArrayList
    {
        private readonly Hashtable m_oKeyed = new Hashtable();

        public ZALDETIAArrayList3() { }

        public ZALDETIAArrayList3(int capacity)
        {
            Capacity = capacity;
        }

        public ZALDETIAArrayList3(ICollection collection)
        {
            AddRange(collection);
        }

        /// <summary>The record set under the key, or null.</summary>
        public object GetValueForKey(string key)
        {
            return m_oKeyed[key];
        }

        /// <summary>Sets the record under the key: it replaces the one set before under it, else it is added.</summary>
        public void SetValueForKey(string key, object value)
        {
            int index = m_oKeyed.ContainsKey(key) ? IndexOf(m_oKeyed[key]) : -1;
            if (index >= 0)
                this[index] = value;
            else
                Add(value);
            m_oKeyed[key] = value;
        }
    }
}
