/*
 * Keeps an ordered list of additional axes and merges their change notifications into the single
 * internal InnerStyleChanged event. An axis is subscribed when it enters through AddRange, Insert
 * or the IList Add, and unsubscribed by RemoveAt and Clear. All three per-axis handlers route
 * through OnStyleChanged, so listeners only learn that something changed, not which axis or what
 * kind of change. The IList members check the type before casting, and the IList Add also fills in
 * defaults for axes still named "AxisStyle".
 */
namespace Valdezo.Glib.Axis {
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    public class AxisCollection : IList, ICollection, IEnumerable {
        internal AxisCollection() { this.items = new ArrayList(); }
        /// <summary>
        /// Backing store for the axes, created by the internal constructor.
        /// </summary>
        private ArrayList items;
        /// <summary>
        /// Raised with this collection as sender and empty args whenever any bound axis reports a
        /// style, type or position change, or when the IList Add inserts an axis.
        /// </summary>
        internal event EventHandler InnerStyleChanged;
        #region Methods
        public AdditionalAxis this[int index] {
            get {
                if ((index < 0) || (index >= this.items.Count))
                    throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
                return (AdditionalAxis)this.items[index]; 
            }
        }
        object IList.this[int index] {
            get { return this[index]; }
            set { this.items[index] = (AdditionalAxis)value; }
        }
        public int Add(AdditionalAxis item) { return this.items.Add(item); }
        public int Add(object item) { return this.items.Add(item); }
        /// <summary>
        /// The insertion point is captured before appending so the loop binds just the new entries;
        /// with 2 existing axes and 3 new ones, indices 2, 3 and 4 are bound.
        /// </summary>
        public void AddRange(AdditionalAxis[] items) {
            int first = this.items.Count;
            this.items.AddRange(items); 
            for(int i=0;i<items.Length;++i)
                this.BindAxisStyle(first + i);
        }
        public void AddRange(Object[] items) { 
            int first = this.items.Count;
            this.items.AddRange(items); 
            for(int i=0;i<items.Length;++i)
                this.BindAxisStyle(first + i);
        }
        public IEnumerator GetEnumerator() { return this.items.GetEnumerator();}
        public void RemoveAt(int index) {
            if ((index < 0) || (index >= this.items.Count))
                throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
            // Unbinding reads items[index], so it has to run while the axis is still in the list.
            this.UnbindAxisStyle(index);
            this.items.RemoveAt(index);
        }
        public void Remove(object item) { 
            // Only the first occurrence is removed when the same object appears more than once.
            int index = this.items.IndexOf(item,0);
            if(index != -1)
                RemoveAt (index);
        }
        public void Insert(int index, object item) {
            if (item == null) 
                throw new ArgumentNullException (string.Format("Invalid Argument {0}: {1}","value","null"));
            // The index may equal Count, which appends to the end.
            if((index < 0) || (index > this.items.Count))
                throw new ArgumentOutOfRangeException ("index", index, string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
            this.items.Insert(index, item);
            if (item is AdditionalAxis)
                this.BindAxisStyle(index);
        }
        public int IndexOf(object item) { 
            if(item==null)
                 throw new ArgumentNullException (string.Format("Invalid Argument {0}: {1}","value","null"));
            // Throws on null, so Contains(null) throws as well.
            return this.items.IndexOf(item,0);
        }
        public void Clear() {
            // Each axis is detached before the list is emptied so that cleared axes no longer call
            // back into this collection.
            for (int i = 0; i < this.items.Count; i++)
                this.UnbindAxisStyle(i);
            this.items.Clear();
        }
        public bool Contains(object item) { return this.IndexOf(item) != -1; }
        /// <summary>
        /// Writes item i to dest[index + i] one element at a time through Array.SetValue.
        /// </summary>
        void ICollection.CopyTo(System.Array dest, int index) {
            int len = this.items.Count;
            for (int i = 0; i < len; i++)
                dest.SetValue(this.items[i], i + index);
        }
        #endregion
        #region Properties
        [Browsable(false)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public int Count { get { return this.items.Count; } }
        public void CopyTo(System.Array array, int index){ this.items.CopyTo(array,index); }
        [Browsable(false)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public bool IsSynchronized { get { return false;} }
        [Browsable(false)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public object SyncRoot { get { return this; } }
        bool IList.IsFixedSize { get { return false; } }
        bool IList.IsReadOnly { get { return false; } }
        #endregion
        #region Interface IList
        int IList.Add(object item) {
            if (item == null) 
                throw new ArgumentNullException ("item");
            if (!(item is AdditionalAxis)) 
                throw new ArgumentException("item must be a AdditionalAxis"); 

            int result = this.Add((AdditionalAxis)item); 
            // An axis still carrying the name "AxisStyle" gets its position in the name, e.g.
            // index 1 becomes "additionalAxis1", with its major grid hidden and the position set
            // to Far.
            if(this[result].Name.Equals("AxisStyle"))
            {
                this[result].Name="additionalAxis"+result.ToString();
                this[result].MajorGrid.Visible=false;
                this[result].Position=AxisPosition.Far;
            }
            // The defaults above are set before binding, so whatever events they cause are not
            // relayed by this collection; a single InnerStyleChanged follows instead.
            this.BindAxisStyle(result);
            this.OnStyleChanged(EventArgs.Empty);
            return result;
        }
        void IList.Clear() { this.Clear(); }
        /// <summary>
        /// The type test comes first, so null or a non-axis returns false here rather than
        /// throwing.
        /// </summary>
        bool IList.Contains(object item) {return (item is AdditionalAxis) && Contains(item); }
        int IList.IndexOf(object item) {
            if (item == null) 
                throw new ArgumentNullException ("item");
            if (!(item is AdditionalAxis)) 
                throw new ArgumentException ("item must be a AdditionalAxis"); 
            return this.IndexOf((AdditionalAxis)item);
        }
        void IList.Insert(int index, object item) {
            if (item == null) 
                throw new ArgumentNullException ("item");
            if (!(item is AdditionalAxis)) 
                throw new ArgumentException ("item must be a AdditionalAxis"); 
            // Resolves to the public Insert(int, object), which does the range check and binding.
            this.Insert(index, (AdditionalAxis)item);
        }
        void IList.Remove(object item) {
            if (item == null) 
                throw new ArgumentNullException ("item");
            if (!(item is AdditionalAxis)) 
                throw new ArgumentException ("item must be a AdditionalAxis"); 
            this.Remove((AdditionalAxis)item);
        }
        void IList.RemoveAt(int index) { this.RemoveAt(index); }
        #endregion

        #region Internal
        protected void BindAxisStyle(int index)
        {
            this[index].StyleChanged += new EventHandler(AxisStyleChanged);
            this[index].AxisTypeChanged += new EventHandler(AxisStyleAxisTypeChanged);            
            this[index].PositionChanged +=new EventHandler(AxisPositionChanged);
        }
        private void UnbindAxisStyle(int index)
        {
            // Non-axis entries are skipped, since they never had handlers attached.
            AdditionalAxis axis = this.items[index] as AdditionalAxis;
            if (axis == null)
                return;
            // Removal matches the handler added in BindAxisStyle because delegates built from the
            // same method on the same instance compare equal.
            axis.StyleChanged -= new EventHandler(AxisStyleChanged);
            axis.AxisTypeChanged -= new EventHandler(AxisStyleAxisTypeChanged);
            axis.PositionChanged -= new EventHandler(AxisPositionChanged);
        }
        #endregion
        #region Events
        private void AxisPositionChanged(object sender, EventArgs e)
        {
           OnStyleChanged(e);
        }
        private void AxisStyleChanged(object sender, EventArgs e)
        {
            this.OnStyleChanged(e);
        }
        private void AxisStyleAxisTypeChanged(object sender, EventArgs e)
        {
            this.OnStyleChanged(e);
        }
        private void OnStyleChanged(EventArgs e)
        {
            if (this.InnerStyleChanged != null)
            {
                // The incoming args are dropped; subscribers always receive EventArgs.Empty.
                this.InnerStyleChanged(this, EventArgs.Empty);
            }
        }
        #endregion
    }
}
