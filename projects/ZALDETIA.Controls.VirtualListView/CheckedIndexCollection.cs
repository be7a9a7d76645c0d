using System;
using System.Windows.Forms;
using System.Collections;

namespace ZALDETIA.Controls.VirtualListView
{
    public partial class VirtualListView
    {
        /// <summary>
        /// Summary description for CheckedIndexCollection.
        /// </summary>
        public class CheckedIndexCollection : System.Collections.IEnumerable
        {
            /// <summary>
            /// Row index as key to a check state value; keys are ints put in by the item
            /// collection.
            /// </summary>
            private Hashtable _hashTable;
            //Constructor
            /// <summary>
            /// Initializes a new instance of the <see cref="CheckedIndexCollection"/> class.
            /// </summary>
            /// <param name="owner"></param>
            public CheckedIndexCollection(VirtualListView owner)
            {
                // 100 is only a starting capacity; the table grows as rows are added.
                ReCreateHash(100);
            }

            /// <summary>
            /// Destructor for the collection class.
            /// </summary>
            ~CheckedIndexCollection() 
            {
                _hashTable = null;
            }

            #region Public Hashtable Wrappers
            internal void ReCreateHash(int capacity)
            {
                // A new table replaces the old one; anyone still enumerating keeps the old table.
                _hashTable = new Hashtable(capacity);
            }
            internal bool ContainsKey(object key)
            {
                return (_hashTable.ContainsKey(key));
            }

            internal void Remove(object key)
            {
                _hashTable.Remove(key);
            }
            /// <summary>
            /// Gets the number of items in the Hashtable.
            /// </summary>
            /// <value>The number of key/value pairs in the Hashtable.</value>
            public int Count
            {
                get { return (_hashTable.Count); }
            }

            /// <summary>
            /// Determines whether the Hashtable contains a specific key.
            /// </summary>
            /// <param name="key">The key to locate in the Hashtable.</param>
            /// <returns>
            /// true if the Hashtable contains an element with the specified key; otherwise, false.
            /// </returns>
            public bool Contains(object key)
            {
                return (_hashTable.Contains(key));
            }
            /// <summary>
            /// Gets or sets the item with the specified key from the synclist.
            /// </summary>
            /// <param name="key">/// The key of the element to get or set.</param>
            /// <returns>
            /// The element with the specified key.
            /// </returns>
            public object this[object key]
            {
                get { return _hashTable[key]; }
                set { _hashTable[key] = value; }
            }
            internal void Add(object key, object value)
            {
                _hashTable.Add(key, value);
            }

            internal void Clear() { _hashTable.Clear(); }

            #endregion
            #region IEnumerable Members


            /// <summary>
            /// Returns an enumerator that can iterate through the synclist.
            /// </summary>
            /// <returns>
            /// An <see cref="System.Collections.IEnumerator"/> for the entire synclist.
            /// </returns>
            public System.Collections.IEnumerator GetEnumerator()
            {
                // Entries come out in hash order, not in row order.
                return _hashTable.GetEnumerator();
            }

            #endregion
     
        }
    }
}
