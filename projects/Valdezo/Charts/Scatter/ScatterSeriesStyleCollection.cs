using System;
using Valdezo.Glib.Styles;

namespace Valdezo.Charts.Scatter
{
	/// <summary>
	/// Summary description for ScatterSeriesStyleCollection.
	/// </summary>
	[Serializable]
	public class ScatterSeriesStyleCollection : System.Collections.IList
	{
		/// <summary>
		/// All storage is owner.seriesArrayList, so every collection built for the same owner sees
		/// the same items. A null owner makes every member throw NullReferenceException.
		/// </summary>
		private ScatterProperties owner;
		
		 /// <summary>
 		/// Event raised when item collection changed.
 		/// </summary>
		public event System.EventHandler Changed;
	    
  		/// <summary>
  		/// Initialize a new instance of the ScatterSeriesStyleCollection class.
  		/// </summary>
		public ScatterSeriesStyleCollection(ScatterProperties owner)
		{
				this.owner = owner;
		}



 		/// <summary>
 		/// Internal property to get to the inner array list.
 		/// </summary>
		internal System.Collections.ArrayList InnerArray
		{
			get { return owner.seriesArrayList; }
        }
	
	
        /// <summary>
        /// Gets or sets the item at the specified index.
        /// </summary>
        /// <param name="index">The item index.</param>
        /// <value>The item at the specified index.</value>
        public ScatterSeriesStyle this[int index] 
        {
            get 
            {
            	if (index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException(
						"index", index, string.Format("Invalid Argumnet {0}: {1}",
						"index",
						index.ToString()));
					
                return (ScatterSeriesStyle) InnerArray[index]; 
            }
            
            set
            {
            	// Through the IList indexer, a value that is not a ScatterSeriesStyle fails the
            	// cast with InvalidCastException before reaching this check.
            	if (value == null)
					throw new ArgumentNullException("value");

            	if (index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException(
						"index", index, string.Format("Invalid Argumnet {0}: {1}",
						"index",
						index.ToString()));
					
                InnerArray[index] = value;
                OnChanged(); 
            }
        }


        /// <summary>
        /// Implementation of IList.this[]
        /// </summary>
        object System.Collections.IList.this[int index] 
        {
            get { return this[index]; }
            set { this[index] = (ScatterSeriesStyle) value; }
        }


        /// <summary>
        /// Gets the number of items in the collection.
        /// </summary>
        public int Length
        {
            // Same as Count.
            get { return InnerArray.Count; }
        }


        /// <summary>
        /// Gets the number of items in the collection.
        /// </summary>
        public int Count
        {
            get { return InnerArray.Count; }
        }


        /// <summary>
        /// Gets a value indicating if the collection is read-only.
        /// </summary>
        public bool IsReadOnly
        {
            get { return false; }
        }


        /// <summary>
        /// Implemenetation of IList..IsFixedSize
        /// </summary>
        bool System.Collections.IList.IsFixedSize
        {
            get { return false; }
        }


        /// <summary>
   		/// Implemenetation of ICollection.IsSynchronized
        /// </summary>
        bool System.Collections.ICollection.IsSynchronized
        {
            get { return false; }
        }



        /// <summary>
        /// Implemenetation of ICollection.SyncRoot
        /// </summary>
        object System.Collections.ICollection.SyncRoot
        {
            // Returns the collection itself; nothing here locks on it.
            get { return this; }
        }


        /// <summary>
        /// Override ToString() for debug info
        /// </summary>
        /// <returns>debug string</returns>
		public override string ToString()
		{
			return "Scatter Series Style Collection";
		}



        /// <summary>
        /// Adds the elements of Item[] to the end of the collection.
        /// </summary>
        /// <param name="items">The ScatterSeriesStyle[] to be added to the end of the collection.</param>
       public void AddRange(ScatterSeriesStyle[] items)
        {
            // Raises Changed once for the whole batch, not once per item. A null array throws from
            // ArrayList.AddRange.
            InnerArray.AddRange(items);
            OnChanged();
        }


        /// <summary>
        /// Adds the elements of an object array to the end of the collection.
        /// </summary>
        /// <param name="items">The ScatterSeriesStyle[] to be added to the end of the collection.</param>
        public void AddRange(object[] items)
        {
            // Elements are not type-checked. A non-ScatterSeriesStyle stored here makes the typed
            // indexer getter throw InvalidCastException.
            InnerArray.AddRange(items);
            OnChanged();
        }



        /// <summary>
        /// Adds a item to the end of the collection.
        /// </summary>
        /// <param name="item">Item to be added.</param>
        /// <returns>The position into which the new element was inserted.</returns> 	
        public int Add(ScatterSeriesStyle item)
        {
            int index = InnerArray.Add(item);
            OnChanged();
            return index;
        }


        /// <summary>
        /// Adds an object to the end of the collection.
        /// </summary>
        /// <param name="item">Item to be added.</param>
        /// <returns>The position into which the new element was inserted.</returns> 	
        public int Add(object item)
        {
            // Accepts null and any type; only the typed indexer setter rejects null.
            int index = InnerArray.Add(item);
            OnChanged();
            return index;
        }



        /// <summary>
        /// Adds a item to the end of the collection.
        /// </summary>
        /// <param name="item">Item to be added.</param>
        int System.Collections.IList.Add(object item)
        {
            int index = InnerArray.Add(item);
            OnChanged();
            return index;
        }


        /// <summary>
        /// Copies the elements of the collection to an Array
        /// </summary>
        /// <param name="dest">Destination Array.</param>
        /// <param name="index">Destination index.</param>
        void System.Collections.ICollection.CopyTo(Array dest, int index)
        {
            // Elements are written one by one, so a destination that is too short throws part-way,
            // after the earlier elements are already copied.
            int count = InnerArray.Count;
            for (int i=0; i<count; i++)
                dest.SetValue(InnerArray[i], i + index);
        }



        /// <summary>
        /// Returns the collection's enumerator.
        /// </summary>
        /// <returns>The collection's enumerator.</returns> 	
        public System.Collections.IEnumerator GetEnumerator()
        {
            // This is the ArrayList enumerator, so changing the collection while enumerating makes
            // MoveNext throw InvalidOperationException.
            return InnerArray.GetEnumerator();
        }



        /// <summary>
        /// Removes the item at the specified index.
        /// </summary>
        /// <param name="index">The item position.</param>
        public void RemoveAt(int index)
        {
        	if (index < 0 || index >= InnerArray.Count)
				throw new ArgumentOutOfRangeException(
					"index", index, string.Format("Invalid Argumnet {0}: {1}",
					"index",
					index.ToString()));
			
            InnerArray.RemoveAt(index);
            OnChanged();
        }


        /// <summary>
        /// Removes the item at the specified index.
        /// </summary>
        /// <param name="item">The item to be removed.</param>
        public void Remove(object item)
        {
            // ScatterSeriesStyle does not override Equals, so matching is by reference. An absent
            // item is a no-op and raises no event.
            int index = InnerArray.IndexOf(item, 0);
            
            if (index != -1)
                RemoveAt(index);
        }



        /// <summary>
        /// Inserts a new item at the specified position.
        /// </summary>
        /// <param name="index">The item position.</param>
        /// <param name="item">The item to be inserted.</param>
        public void Insert(int index, object item)
        {
        	if (item == null)
				throw new ArgumentNullException(
					string.Format(
						"Invalid Argument {0}: {1}",
						"value",
						"null"));

        	// Index equal to Count appends, also into an empty collection.
        	if (index < 0 || index > InnerArray.Count)
				throw new ArgumentOutOfRangeException(
					"index", index, string.Format("Invalid Argumnet {0}: {1}",
					"index",
					index.ToString()));
		
		Valdezo.Utils.Debug.MDebug.Log(" Addd ");	
            InnerArray.Insert(index, item);
            OnChanged();	
        }


        /// <summary>
        /// Returns the zero-based index of the first occurence of the item in the collection.
        /// </summary>
        /// <param name="item">The item to locate.</param>
        /// <returns>The zero-based index of the item, or –1 if the item is not found.</returns> 	
        public int IndexOf(object item)
        {
			// Because null throws here, Contains(null) throws rather than returning false.
			if (item == null)
				throw new ArgumentNullException(
					string.Format(
						"Invalid Argument {0}: {1}",
						"value",
						"null"));

            return InnerArray.IndexOf(item, 0);
        }


        /// <summary>
        /// Removes all items from the collection.
        /// </summary>
        public void Clear()
        {
            // Raises the Changed event, like the other mutators.
            InnerArray.Clear();
            OnChanged();
        }


        /// <summary>
        /// Determines whether the collection contains the item.
        /// </summary>
        /// <param name="item">The item to locate.</param>
        /// <returns>True if the item is found in the collection, otherwise false.</returns> 	
        public bool Contains(object item)
        {
           	return (IndexOf(item) == -1) ? false : true;
        }


 		/// <summary>
 		/// Raises the Changed event.
 		/// </summary>
 		private void OnChanged()
 		{
 			if (Changed != null)
	            Changed(this, EventArgs.Empty);  
 		}

	}
}
