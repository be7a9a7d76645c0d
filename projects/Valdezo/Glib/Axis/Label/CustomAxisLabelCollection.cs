using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms.Design;

namespace Valdezo.Glib.Axis.Label
{
	public class CustomAxisLabelCollection:System.Collections.IList
	{
		private ArrayList items;
		internal event EventHandler InnerStyleChanged;
		
		public CustomAxisLabelCollection ():base()
		{
			items = new ArrayList();
		}
		
		public void Dispose()
		{
			// After this, every member that touches items throws NullReferenceException.
			if(items!=null)
				items = null;
		}
		public CustomAxisLabelItem this[int index] 
		{
			get
			{
				if ((index < 0) || (index >= items.Count))
					throw new ArgumentOutOfRangeException("index",index,String.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
				return (CustomAxisLabelItem)items[index];
			}
		}
		object System.Collections.IList.this[int index]
		{
			    get
			    {
			    	return this[index];
			    }
			    set
			    {
			    	// A non-label value throws InvalidCastException. The stored item is not hooked
			    	// to ValueChanged.
			    	items[index] = (CustomAxisLabelItem)value;
			    }
		}
		/// <summary>
		/// Adds a CustomAxisLabelItem object to the end of the collection.
		/// </summary>
		/// <param name="item">The CustomAxisLabelItem object you want to add.</param>
		public int Add(CustomAxisLabelItem item) 
		{
			// The item must already be stored before OnAdd runs, because OnAdd hooks whatever sits
			// at Count-1.
			int addedItem =  this.items.Add(item);
			OnAdd();
			return addedItem;
		}
		public int Add(object item)
		{
			int addedItem =  this.items.Add(item);
			OnAdd();
			return addedItem;
		}
		public void AddRange(CustomAxisLabelItem[] items)
		{
			// OnAddRange must run after this so that the new items are within Count when it hooks
			// them.
			this.items.AddRange(items);
			OnAddRange();
		}
		
		public void AddRange(object[] items)
		{
			this.items.AddRange(items);
			OnAddRange();
		}
		public IEnumerator GetEnumerator() 
		{
			IEnumerator enumerator = items.GetEnumerator();
			return enumerator;
		}
		
		public void RemoveAt(int index) 
		{
			if ((index < 0) || (index >= items.Count))
				throw new ArgumentOutOfRangeException("index",index,String.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
			items.RemoveAt(index);
		}
		
		public void Remove(object item) 
		{
			int index = items.IndexOf(item, 0);
			if (index != -1)
				RemoveAt(index);
		}
		/// <summary>
		/// Insert an Item.
		/// </summary>
		/// <param name="index">The index location where the item is to be inserted at.</param>
		/// <param name="item">The CustomAxisLabelItem object that is to be inserted.</param>
		public void Insert(int index, object item) 
		{
			if (item == null)
				throw new ArgumentNullException(String.Format("Invalid Argument {0}: {1}","value","null"));
			// The index may point at an existing item or at Count, which appends. Inserted items
			// are not hooked and raise nothing.
			if ((index < 0) || (index > items.Count))
				throw new ArgumentOutOfRangeException("index",index,String.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
			items.Insert(index, item);
		}
		
		
		public int IndexOf(object item) 
		{
			if (item == null)
				throw new ArgumentNullException(String.Format("Invalid Argument {0}: {1}","value","null"));
			return items.IndexOf(item, 0);
		}
		
		public void Clear() 
		{
			items.Clear();
		}
		
		public bool Contains(object item) 
		{
			return (this.IndexOf(item) != -1);
		}
		
		void System.Collections.ICollection.CopyTo(Array dest, int index)
		{
			int count = items.Count;
			for (int i = 0; i < count; i++)
				dest.SetValue(items[i], (i + index));
		}
		
		[BrowsableAttribute(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Count
		{
			get
			{
				return items.Count;
			}
		}
		
		public void CopyTo (Array array, int index)
		{
			items.CopyTo(array, index);
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), BrowsableAttribute(false)]
		public bool IsSynchronized
		{
			get
			{
				return false;
			}
		}
		
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), BrowsableAttribute(false)]
		public object SyncRoot
		{
			get
			{
				return this;
			}
		}
		#region Private Methods
		
		void System.Collections.IList.Clear()
		{
			this.Clear();
		}
		
		bool System.Collections.IList.Contains(object item)
		{
			// A value that is not a label answers false.
			return (item is CustomAxisLabelItem) && this.Contains(item);
		}
		
		int System.Collections.IList.IndexOf(object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");
			if (!(item is CustomAxisLabelItem))
				throw new ArgumentException("item must be a CustomAxisLabelItem");
			return this.IndexOf((CustomAxisLabelItem)item);
		}
		
		void System.Collections.IList.Insert(int index, object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");
			if (!(item is CustomAxisLabelItem))
				throw new ArgumentException("item must be a CustomAxisLabelItem");
			this.Insert(index, (CustomAxisLabelItem)item);
		}
		
		void System.Collections.IList.Remove(object item)
		{	
			if (item == null)
				throw new ArgumentNullException("item");
			if (!(item is CustomAxisLabelItem))
				throw new ArgumentException("item must be a CustomAxisLabelItem");
			this.Remove((CustomAxisLabelItem)item);
		}
	
		void System.Collections.IList.RemoveAt(int index)
		{
			this.RemoveAt(index);
		}
		
		bool System.Collections.IList.IsFixedSize
		{
			get { return false; }
		}
		
		bool System.Collections.IList.IsReadOnly
		{
			get { return false; }
		}
		// add a CustomAxisLabelItem.
		int System.Collections.IList.Add(object item)
		{
			if (item == null)
				throw new ArgumentNullException("item");
			if (!(item is CustomAxisLabelItem))
				throw new ArgumentException("item must be a Custom Axis Label");
			// The typed Add already hooks the item. This path also raises InnerStyleChanged at
			// once, whereas the other Add overloads raise it only when an item later changes.
			int addedItem = this.Add((CustomAxisLabelItem)item);
			OnStyleChanged(EventArgs.Empty);
			return addedItem;
		}
		
		void OnAddRange()
		{
			// Hooks ValueChanged on every stored item starting at index 0, not only on those just
			// added; the handler is taken off first, so each item holds it once.
			for(int i=0;i<Count;i++)
			{
				this[i].ValueChanged-= new EventHandler(OnItemChanged);
				this[i].ValueChanged+= new EventHandler(OnItemChanged);
			}
		}
		// Get the event when store a CustomAxisLabelItem.
		void OnAdd()
		{
			this[Count-1].ValueChanged+= new EventHandler(OnItemChanged);
		}
		// Raise the styleChanged event.
		private void OnItemChanged(object sender, EventArgs e)
		{
			OnStyleChanged(e);
		}
		// Invoke the Event.
		private void OnStyleChanged(EventArgs e) 
		{
			if(InnerStyleChanged!=null)
				InnerStyleChanged(this, EventArgs.Empty);
		}
		#endregion
	}
}
