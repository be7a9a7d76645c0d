using System;
using System.Windows.Forms;
using System.Collections;
using System.Reflection;

namespace ZALDETIA.Controls.VirtualListView
{
    public partial class VirtualListView
    {
        /// <summary>
        /// A <see cref="System.Collections.CollectionBase"/> of <see cref="System.Windows.Forms.ListView.ListViewItemCollection"/>
        /// </summary>
        [Serializable]
        public class ListViewItemCollection : ListItemCollectionBase
        {
            //constructor (initializes member variables).  
            //This is called from the Listview when the listview is created.

            #region Delegates
            /// <summary>
            /// Represents the method that will handle when a client query differently from the default refresh query.
            /// </summary>
            public delegate void RefreshDelegate();
            #endregion

            #region Private Members
            /// <summary>
            /// Owner control; used to send the count, refresh and fetch rows from the host.
            /// </summary>
            private VirtualListView owner;
            //for fast listview virtual mode we need to be able to get the item count.
            private int _virtualItemCount;
            /// <summary>
            /// Row index to true; rows not in the table count as unchecked.
            /// </summary>
            internal CheckedIndexCollection _checkedStates;

            /// <summary>
            /// Property names read from each element of an ArrayList: the first fills the item
            /// text, the rest fill subitems.
            /// </summary>
            internal string[] mapNames;
            private CollectionType _colType;
            /// <summary>
            /// Gets or sets the type of the <see cref="ListViewItemCollection"/>.
            /// </summary>
            /// <value>An <see cref="VirtualListView.CollectionType"/> Enumeration</value>
            internal CollectionType TypeOfCollection
            {
                get { return _colType; }
                set
                {
                    if (_colType == value) return;
                    _colType = value;
                }
            }
            /// <summary>
            /// Full type name of the list last added; lists of another type are refused.
            /// </summary>
            private string _listClassName = string.Empty;

            #endregion

            #region Constructor/Destructors

            /// <summary>
            /// Initializes a new instance of the <see cref="ListViewItemCollection"/> class.
            /// </summary>
            /// <param name="owner">A <see cref="VirtualListView"/></param>
            public ListViewItemCollection(VirtualListView owner)
            {
                this.owner = owner;
                _checkedStates = new CheckedIndexCollection(owner);
            }

            /// <summary>
            /// Destructor for the collection class.
            /// </summary>
            ~ListViewItemCollection() 
            {
                owner = null;
            }
            #endregion

            /// <summary>
            /// Adds an item to the list view in virtual mode
            /// </summary>
            /// <param name="value">Either a <see cref="System.Windows.Forms.ListView.ListViewItemCollection"/>, an <see cref="System.Array"/>, or an <see cref="System.Collections.ArrayList"/></param>
            /// <returns>The index of the item list</returns>
            public int Add(object value)
            {
                if (value is ListViewItem)
                {
                    // The first item added makes an empty collection a ListViewItem collection.
                    int idx = base.Add(value);
                    if (_colType == CollectionType.Blank)
                        _colType = CollectionType.ListViewItemCollection;
                    SetVirtualItemCount();
                    return idx;
                }
                else
                    throw new ArgumentException("value must be of type ListViewItem", "value");
            }
            /// <summary>
            /// Adds an array to the Listview
            /// </summary>
            /// <param name="value"></param>
            /// <returns>The index of the item</returns>
            public int Add(object[] value)
            {
                // Arrays may go into an object array or ListViewItem collection, never into an
                // ArrayList one.
                if (_colType == CollectionType.ArrayList)
                    throw new ArgumentException("Can not mix ListViewItem with other collection type", "value");
                int idx;
                // In a ListViewItem collection the array becomes one item, element 0 its text and
                // the rest subitems; null becomes an empty string.
                if (_colType == CollectionType.ListViewItemCollection)
                {
                    //break the array into the listview item and subitems
                    ListViewItem item = new ListViewItem();
                    ListViewItem.ListViewSubItemCollection subitems = item.SubItems;

                    int col = 0;
                    foreach (object colValue in value)
                    {
                        string colText = colValue != null ? colValue.ToString() : string.Empty;
                        if (col++ == 0)
                            item.Text = colText;
                        else
                            subitems.Add(colText);
                    }
                    idx = base.Add(item);
                }
                else
                    idx = base.Add(value);//ObjectArray

                SetVirtualItemCount();

                // The first array added makes the collection an object array collection.
                if (_colType == CollectionType.Blank)
                    _colType = CollectionType.ObjectArray;
                return idx;
            }
            /// <summary>
            /// Adds an item to the Listview
            /// </summary>
            /// <param name="value">A <see cref="System.Windows.Forms.ListView.ListViewItem"/> to be inserted into the list</param>
            /// <returns><see cref="System.Windows.Forms.ListView.ListViewItem"/></returns>
            public ListViewItem Add(System.Windows.Forms.ListViewItem value)
            {
                // ListViewItems are taken only by an empty or ListViewItem collection.
                if (_colType != CollectionType.Blank && _colType != CollectionType.ListViewItemCollection)
                    throw new ArgumentException("Can not mix ListViewItem with other collection type", "value");
                base.Add(value);
                SetVirtualItemCount();
                if (_colType == CollectionType.Blank)
                    _colType = CollectionType.ListViewItemCollection;
                return (value);
            }
            /// <summary>
            /// Adds an item to the Listview
            /// </summary>
            /// <param name="text"></param>
            /// <param name="imageIndex"></param>
            /// <returns><see cref="System.Windows.Forms.ListView.ListViewItem"/></returns>
            public System.Windows.Forms.ListViewItem Add(string text, int imageIndex)
            {
                if (_colType != CollectionType.Blank && _colType != CollectionType.ListViewItemCollection)
                    throw new ArgumentException("Can not mix ListViewItem with other collection type", "value");

                System.Windows.Forms.ListViewItem i = new System.Windows.Forms.ListViewItem(text, imageIndex);
                // The type is set before the inner Add, whose check then passes.
                if (_colType == CollectionType.Blank)
                    _colType = CollectionType.ListViewItemCollection;
                return (Add(i));
            }
            /// <summary>
            /// Adds an item to the Listview
            /// </summary>
            /// <param name="text"></param>
            /// <returns><see cref="System.Windows.Forms.ListView.ListViewItem"/></returns>
            public System.Windows.Forms.ListViewItem Add(string text)
            {
                if (_colType != CollectionType.Blank && _colType != CollectionType.ListViewItemCollection)
                    throw new ArgumentException("Can not mix ListViewItem with other collection type", "value");

                System.Windows.Forms.ListViewItem i = new System.Windows.Forms.ListViewItem(text);
                if (_colType == CollectionType.Blank)
                    _colType = CollectionType.ListViewItemCollection;

                return (Add(i));
            }

            /// <summary>
            /// Adds a range of items to the Listview
            /// </summary>
            /// <param name="values"><see cref="System.Windows.Forms.ListView.ListViewItem"/>[]</param>
            public void AddRange(System.Windows.Forms.ListViewItem[] values)
            {
                if (_colType != CollectionType.Blank && _colType != CollectionType.ListViewItemCollection)
                    throw new ArgumentException("Can not mix ListViewItem with other collection", "value");

                innerList.AddRange(values);
                // Set even if values is empty, so an empty range still fixes the type.
                _colType = CollectionType.ListViewItemCollection;
                SetVirtualItemCount();
            }
            /// <summary>
            /// Adds a range of items to the Listview
            /// </summary>
            /// <param name="values"><see cref="System.Collections.ArrayList"/></param>
            public void AddRange(ArrayList values)
            {
                string clsName = values.GetType().FullName;
                // Comparing the type name tells this collection's own type apart from other lists.
                if (clsName == "ZALDETIA.Controls.VirtualListView.VirtualListView.ListViewItemCollection")
                {
                    if (_colType != CollectionType.Blank && _colType != CollectionType.ListViewItemCollection)
                        throw new ArgumentException("Can not mix ListViewItemCollection with existing collection", "value");
                    _colType = CollectionType.ListViewItemCollection;
                }
                else
                {
                    // An ArrayList collection accepts only more lists of the same type.
                    if (_colType != CollectionType.Blank && _listClassName != clsName)
                        throw new ArgumentException("Can not mix different type of collection with existing collection", "value");

                    _colType = CollectionType.ArrayList;
                    _listClassName = clsName;
                }
                innerList.AddRange(values);
                SetVirtualItemCount();
            }

            #region Public Properties
            /// <summary>
            /// Gets the number of items in the Hashtable.
            /// </summary>
            /// <value>The number of key/value pairs in the Hashtable.</value>
            public int Count
            {
                get
                {
                    // In query mode the inner list is not used, so the stored virtual count is the
                    // size.
                    if (_colType == CollectionType.QueryFromClient)
                        return (_virtualItemCount);
                    else
                        return (base.Count);
                }
            }

            #endregion

            #region Sorting Methods
            /// <summary>
            /// Sorts the <see cref="System.Array"/> using the specified <see cref="System.Collections.IComparer"/> object.
            /// </summary>
            /// <param name="comp"></param>
            public void Sort(IComparer comp)
            {
                // The items are sorted together with their old indexes so checked states move with them.
                object[] keys = innerList.ToArray();
                int[] order = new int[keys.Length];
                for (int i = 0; i < order.Length; i++)
                    order[i] = i;
                Array.Sort(keys, order, comp);
                bool[] checks = new bool[order.Length];
                for (int i = 0; i < order.Length; i++)
                    checks[i] = GetCheckedState(order[i]);
                _checkedStates.Clear();
                for (int i = 0; i < order.Length; i++)
                {
                    innerList[i] = keys[i];
                    if (checks[i])
                        _checkedStates.Add(i, true);
                }
                owner.Refresh();
            }


            #endregion

            /// <summary>
            /// The <see cref="System.Windows.Forms.ListView.ListViewItem"/> at the specified index
            /// </summary>
            /// <param name="index">0-based index into the list</param>
            public new ListViewItem this[int index]
            {
                get 
                { 
                    

                    ListViewItem lvitem = null;
                    // The host is asked first in every mode; stored data is used only when it
                    // returns null.
                    owner.OnQueryItem(index, out lvitem);
                    if (lvitem == null)
                    {
                        // In query mode there is no stored data to use.
                        if (TypeOfCollection == CollectionType.QueryFromClient)
                            throw new Exception("Query Item Handler was not set");

                        // Object
                        object iObj = base[index];
                        // Define List View Item and Collection;
                        System.Windows.Forms.ListViewItem.ListViewSubItemCollection subitems;
                        switch (_colType)
                        {
                            // Items stored as ListViewItems are returned as they are, not copied.
                            case CollectionType.ListViewItemCollection : //this is only here to speed up the operation in a small way
                                lvitem = iObj as ListViewItem;
                                break;
                            case CollectionType.ObjectArray:
                                //replace with an actual listview item
                                lvitem = new ListViewItem();
                                subitems = lvitem.SubItems;
                                object[] objCol = (object[])iObj;
                                // Element 0 becomes the item text and the rest become subitems; an
                                // empty array throws here.
                                object objSubitem = objCol[0];
                                if (objSubitem != null)
                                    lvitem.Text=objSubitem.ToString();

                                for (int i = 1; i < objCol.Length; i++)
                                {
                                    objSubitem = objCol[i];
                                    if (objSubitem != null)
                                        subitems.Add(objSubitem.ToString());
                                    else
                                        subitems.Add(string.Empty);
                                }
                                break;
                            case CollectionType.ArrayList:
                                if (mapNames != null)
                                {
                                    //Replace with an actual listview item
                                    lvitem = new ListViewItem();
                                    Type iType = iObj.GetType();
                                    int cnt = mapNames.Length;
                                    PropertyInfo pi;
                                    if (cnt > 0)
                                    {
                                        // Property values are converted to strings, so a mapped
                                        // property may be of any type.
                                        pi = iType.GetProperty(mapNames[0]);
                                        if (pi != null && pi.CanRead)
                                            lvitem.Text = Convert.ToString(pi.GetValue(iObj, null));
                                    }
                                    for (int i = 1; i < cnt; i++)
                                    {
                                        string propertyName = mapNames[i];
                                        pi = iType.GetProperty(propertyName);
                                        if (pi != null && pi.CanRead)
                                            lvitem.SubItems.Add(Convert.ToString(pi.GetValue(iObj, null)));
                                    }
                                }
                                else
                                    throw new Exception("Mapping Names for ArrayList not found.");
                                break;
                        }

                    }
                    // Checked state is laid on from the table, which outlasts items made anew on
                    // every read.
                    if (!lvitem.Checked && _checkedStates.ContainsKey(index))
                        lvitem.Checked = (bool)_checkedStates[index];
                    return (lvitem); 
                }
                set
                {
                    base[index] = value;
                    // The checked state follows the new item.
                    SetCheckedState(index, value.Checked);
                }
            }

            /// <summary>
            /// Removes all objects from the <see cref="Listview"/>.
            /// </summary>
            public new void Clear() 
            {
                base.Clear();
                // The type is reset before the count is sent, so Count reads the emptied inner
                // list.
                _colType = CollectionType.Blank;
                SetVirtualItemCount();
                _checkedStates.Clear();
                // Refresh must run on the control's thread; from other threads it is marshalled
                // there.
                if (owner.InvokeRequired)
                {
                    RefreshDelegate del = new RefreshDelegate(owner.Refresh);
                    owner.Invoke(del);
                    return;
                }
                owner.Refresh();
               
            }
            /// <summary>
            /// Determines whether the Hashtable contains a specific key.
            /// </summary>
            /// <param name="item">--
            /// The key to locate in the Hashtable. <see cref="System.Windows.Forms.ListView.ListViewItem"/>
            /// </param>
            /// <returns>
            /// true if the Listview contains an element with the specified key; otherwise, false.
            /// </returns>
            public bool Contains(System.Windows.Forms.ListViewItem item) 
            { 
                return(base.Contains(item)); 
            }
            
            /// <summary>
            /// Searches for the value and returns the zero-based index of the first occurrence within the Listview.
            /// </summary>
            /// <param name="item"><see cref="System.Windows.Forms.ListView.ListViewItem"/> The value to locate.</param>
            /// <returns>
            /// The zero-based index of the first occurrence of item within the entire Listview, if found; otherwise, -1.
            /// </returns>
            public int IndexOf(ListViewItem item) 
            { 
                return(base.IndexOf(item)); 
            }

            #region Insert Methods
            /// <summary>
            /// Inserts an item to the Collection List
            /// </summary>
            /// <param name="index">0-based index to insert at</param>
            /// <param name="item">item to insert</param>
            /// <remarks>
            /// Valid item parameter should be of type <see cref="System.Windows.Forms.ListView.ListViewItem"/>
            /// </remarks>
            public void Insert(int index, object item) 
            {
                // Items of other types are ignored without an error.
                if (item is ListViewItem)
                {
                    if (_colType != CollectionType.Blank && _colType != CollectionType.ListViewItemCollection)
                        throw new ArgumentException("Can not mix ListViewItem with other collection type", "item");
                    base.Insert(index, item);
                    if (_colType == CollectionType.Blank)
                        _colType = CollectionType.ListViewItemCollection;
                    SetVirtualItemCount();
                }
            }
            /// <summary>
            /// Inserts a <see cref="System.Windows.Forms.ListView.ListViewItem"/> to the collection 
            /// </summary>
            /// <param name="index">0-based index to insert at</param>
            /// <param name="item"><see cref="System.Windows.Forms.ListView.ListViewItem"/></param>
            /// <returns><see cref="System.Windows.Forms.ListView.ListViewItem"/></returns>
            public ListViewItem Insert(int index, ListViewItem item)
            {
                Insert(index, (object)item);
                SetVirtualItemCount();
                return (item);
            }
            /// <summary>
            /// Inserts an item to the Collection List
            /// </summary>
            /// <param name="index">0-based index to insert at</param>
            /// <param name="text">Text to insert</param>
            /// <returns><see cref="System.Windows.Forms.ListView.ListViewItem"/></returns>
            public ListViewItem Insert(int index, string text)
            {
                return (Insert(index, new ListViewItem(text)));
            }
            #endregion

            #region Remove Methods
            /// <summary>
            /// Removes the specified item from the collection
            /// </summary>
            /// <param name="item">Should be of type <see cref="System.Windows.Forms.ListView.ListViewItem"/></param>
            public void Remove(ListViewItem item) 
            {
                // Any failure is swallowed, so removing an item not in the list does nothing.
                try
                {
                    RemoveAt(base.IndexOf(item));
                }
                catch { }

            }

            /// <summary>
            /// Removes the item at the specified index
            /// </summary>
            /// <param name="index">Zero-based index</param>
            public void RemoveAt(int index) 
            { 
                try
                {
                    base.RemoveAt(index);
                    // Checks of later rows move up one index with their rows.
                    if (_checkedStates.ContainsKey(index))
                        _checkedStates.Remove(index);
                    for (int i = index + 1; i <= Count; i++)
                    {
                        if (_checkedStates.ContainsKey(i))
                        {
                            bool rowCheck = (bool)_checkedStates[i];
                            _checkedStates.Remove(i);
                            _checkedStates.Add(i - 1, rowCheck);
                        }
                    }
                    SetVirtualItemCount();

                }
                catch { }
            }

            #endregion

            internal void SetVirtualItemCount()
            {
                SetVirtualItemCount(Count);
            }

            internal void SetVirtualItemCount(int count)
            {
                _virtualItemCount = count;
                if (!owner.IsHandleCreated)
                    return;
                // In an update the count is only stored; EndUpdate sends it.
                if (!owner.inUpdate)
                    WindowsFunction.SendMessage(owner.Handle, LVM.SETITEMCOUNT, count, 0);
            }
            internal void SetCheckedState(int row, bool check)
            {
                if (check)
                {
                    // Only checked rows are stored; adding a row twice is skipped because
                    // Hashtable.Add throws on a duplicate key.
                    if (!_checkedStates.ContainsKey(row))
                        _checkedStates.Add(row, check);
                }
                else
                {
                    if (_checkedStates.ContainsKey(row))
                        _checkedStates.Remove(row);
                    UncheckStoredItem(row);
                }
            }
            internal void SetAllCheckedState(bool check)
            {
                if (check)
                {
                    // A new table sized for all rows avoids growing it while every row is added.
                    _checkedStates.ReCreateHash(Count);
                    for (int i = 0; i < Count; i++)
                        _checkedStates.Add(i, check);
                }
                else
                {
                    // Unchecking all drops the table and starts an empty one.
                    _checkedStates.ReCreateHash(100);
                    for (int i = 0; i < base.Count; i++)
                        UncheckStoredItem(i);
                }

            }
            internal bool GetCheckedState(int row)
            {
                // Missing rows read as unchecked.
                return ((_checkedStates.ContainsKey(row) && (bool)_checkedStates[row]));
            }
            private void UncheckStoredItem(int row)
            {
                // Stored ListViewItems keep a checked flag laid on by reads; clear it with the table.
                if (_colType == CollectionType.ListViewItemCollection && row >= 0 && row < base.Count)
                {
                    ListViewItem stored = base[row] as ListViewItem;
                    if (stored != null)
                        stored.Checked = false;
                }
            }

        }
    }
}
