using System;
using System.Collections;

namespace Valdezo.Elements.Legend
{
	/// Collection of legend items
	public sealed class LegendItemCollection : IList
	{		
		#region private data
		private ArrayList arrayListOfItem;
		#endregion

		#region ctor
		public LegendItemCollection()
		{
			arrayListOfItem = new ArrayList();
		}
		#endregion

		#region Properties
		/// <summary>
		/// The backing list can be swapped out. Items added straight to it are not subscribed and
		/// raise no Changed.
		/// </summary>
		public System.Collections.ArrayList InnerArray
		{
			get
			{
				return arrayListOfItem;
			}
			set
			{
				arrayListOfItem = value;
			}
		}

		public LegendItem this[int index]
		{
			get
			{
				if(index<0 || index >= this.InnerArray.Count)
					throw new ArgumentOutOfRangeException("index",index,string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));

				return (LegendItem)this.InnerArray[index];
			}
			set
			{
				if(value == null)
					throw new ArgumentNullException("value");
				
				if(index<0 || index >= this.InnerArray.Count)
					throw new ArgumentOutOfRangeException("index",index,string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
			
				LegendItem old = this.InnerArray[index] as LegendItem;
				if(old != null)
					old.ValueChanged -= new EventHandler(this.Items_Changed);
				this.InnerArray[index] = value;
				value.ValueChanged += new EventHandler(this.Items_Changed);

				this.OnChanged();
			}
		}

		object IList.this[int index]
		{
			get
			{
				return (object)this[index];
			}
			set
			{
				this[index] = (LegendItem)value;
			}
		}

		/// <summary>
		/// Length and Count always give the same value.
		/// </summary>
		public int Length
		{
			get
			{
				return this.InnerArray.Count;
			}
		}

		public int Count
		{
			get
			{
				return this.InnerArray.Count;
			}
		}

		public bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		bool IList.IsFixedSize
		{
			get
			{
				return false;
			}
		}

		bool ICollection.IsSynchronized
		{
			get
			{
				return false;
			}
		}
		object ICollection.SyncRoot
		{
			get
			{
				return this;
			}
		}
		#endregion

		#region Methods
		public event EventHandler Changed;

		//Add method in which item is added into collection and OnChanged invoked
		public int Add(LegendItem item)
		{
			int i = this.InnerArray.Add(item);
			this.OnChanged();
				
			this.OnAdd();

			return i;
		}		
		//AddRange method in which multiple items can be added into collection and OnChanged invoked
		public void AddRange(LegendItem[] items)
		{
			this.InnerArray.AddRange(items);
			foreach(LegendItem added in items)
			{
				if(added != null)
					added.ValueChanged += new EventHandler(this.Items_Changed);
			}
				
			this.OnChanged();
		}
		//GetEnumerator method in which list is traversed
		public IEnumerator GetEnumerator()
		{
			return this.InnerArray.GetEnumerator();
		}
		//RemoveAt method in which specific item is removed from the collection and OnChanged invoked
		public void RemoveAt(int index)
		{
			if(index<0 || index >= this.InnerArray.Count)
				throw new ArgumentOutOfRangeException("index",index,string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));

	
			LegendItem removed = this.InnerArray[index] as LegendItem;
			if(removed != null)
				removed.ValueChanged -= new EventHandler(this.Items_Changed);
			this.InnerArray.RemoveAt(index);
				
			this.OnChanged();
		}
		//Remove method in which specific item is removed by using a RemoveAt method from the collection and OnChanged invoked
		public void Remove(object item)
		{
			int index = this.InnerArray.IndexOf(item,0);

			if(index != -1)
				this.RemoveAt(index);
		}
		//Insert method in which an item is inserted into a specific location in the collection and OnChanged invoked
		public void Insert(int index,object item)
		{		
			if(item == null)
				throw new ArgumentNullException( string.Format("Invalid Argument {0}: {1}","value","null"));

			// The check allows existing indexes and Count, where Insert appends.
			if(index<0 || index > this.InnerArray.Count)
				throw new ArgumentOutOfRangeException("index",index,string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
	

			this.InnerArray.Insert(index,item);
			LegendItem inserted = item as LegendItem;
			if(inserted != null)
				inserted.ValueChanged += new EventHandler(this.Items_Changed);

			this.OnChanged();
		}
		//IndexOf method in which index of specfic item is used for the operation
		public int IndexOf(object item)
		{
			if(item == null)
				throw new ArgumentNullException( string.Format("Invalid Argument {0}: {1}","value","null"));

			return this.InnerArray.IndexOf(item,0);		
		}
		//Clear method in which the clear method od ArrayList class is called through InnerArray
		public void Clear()
		{
			foreach(object o in this.InnerArray)
			{
				LegendItem cleared = o as LegendItem;
				if(cleared != null)
					cleared.ValueChanged -= new EventHandler(this.Items_Changed);
			}
			this.InnerArray.Clear();
			this.OnChanged();
		}
		//Contains method in which existence of item is checked
		public bool Contains(object item)
		{
			// A null item throws through IndexOf rather than returning false.
			return !(this.IndexOf(item) == -1);
		}

		void ICollection.CopyTo(Array dest, int index)
		{
			int count = this.InnerArray.Count;
			for (int i=0;i<count;i++)
			{
				// The destination must have room from index through index plus Count minus 1.
				dest.SetValue(this.InnerArray[i],i+index);
			}
		}

		int IList.Add(object item)
		{
			int i = this.InnerArray.Add(item);
			this.OnChanged();
				
			this.OnAdd();

			return i;
		}

		private void OnAdd()
		{
			// This relies on the item just added being last, which ArrayList.Add guarantees. A
			// non-LegendItem added through IList.Add makes this cast throw after the item is
			// already stored.
			LegendItem li = (LegendItem)this.arrayListOfItem[arrayListOfItem.Count-1];
			li.ValueChanged +=new EventHandler(this.Items_Changed);
		}

		private void Items_Changed(object sender, EventArgs e)
		{
			OnChanged();
		}

		private void OnChanged()
		{
			if(Changed != null)
				Changed(this,EventArgs.Empty);
		}		
		#endregion
	}

	#region LegendItemsEventArgs
	// event args for when accessing the collection of legend items through the chart style
	public class LegendItemsEventArgs : System.EventArgs
	{
		private LegendItemCollection items;
		private System.Collections.ArrayList innerArray;

		public LegendItemsEventArgs()
		{
			// The collection is pointed at a list created here, which this object keeps a
			// reference to.
			this.items = new LegendItemCollection();
			this.innerArray = new System.Collections.ArrayList();
			this.items.InnerArray = this.innerArray;
		}

		public LegendItemCollection Items
		{
			get
			{
				return this.items;
			}
		}
	}
	#endregion
}
