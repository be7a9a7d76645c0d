/*
 * Holds the BackgroundSeriesStyle items of one BarProperties, storing them in the owner's
 * seriesArrayList rather than in a list of its own. Each add path subscribes the new item's
 * ValueChanged and copies the owner's web mode to it. Structural changes raise Changed with the
 * collection as sender. An item change is forwarded through Changed with that item as sender.
 */
using System;
using System.Collections;

namespace Valdezo.Charts.Bar
{
	[Serializable]
	public class BarSeriesStyleCollection: IList
	{
		BarProperties owner;

		public event EventHandler Changed;

		public BarSeriesStyleCollection(BarProperties owner)
		{
			this.owner = owner;
		}

		/// <summary>
		/// Read from the owner on every access, so any collection made for the same owner sees the
		/// same items.
		/// </summary>
		internal ArrayList InnerArray
		{
			get{return owner.seriesArrayList;}
		}

		public BackgroundSeriesStyle this[int index]
		{
			get
			{	
				if (index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException ("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));

				return (BackgroundSeriesStyle) InnerArray[index];
			}
			set
			{
				if (value == null)
					throw new ArgumentNullException("value"); 

				if (index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException ("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));

				InnerArray[index] = value;

				OnChanged();
			}
		}

		public int Length
		{get{return InnerArray.Count;}}

		public int Count
		{get{return InnerArray.Count;}}

		public bool IsReadOnly
		{get{return false;}}

		public int Add(BackgroundSeriesStyle item)
		{
			// ArrayList.Add returns the new item's index, which OnAdd uses to find and wire it.
			int i = InnerArray.Add(item);
			OnAdd(i);
			OnChanged();
			return i;
		}

		public int Add(object item)
		{
			int i = InnerArray.Add(item);
			OnAdd(i);
			OnChanged();
			return i;
		}

		public void AddRange(BackgroundSeriesStyle[] items)
		{
			// OnAddRange then revisits every item, not only the added range.
			InnerArray.AddRange(items);
			OnAddRange();
			OnChanged();
		}

		public void AddRange(object[] items)
		{
			InnerArray.AddRange(items);
			OnAddRange();
			OnChanged();
		}

		public IEnumerator GetEnumerator()
		{
			return InnerArray.GetEnumerator();
		}

		public void RemoveAt(int index)
		{
			if (index < 0 || index >= InnerArray.Count)
				throw new ArgumentOutOfRangeException ("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
			
			// The handler is detached first, so a removed item stops raising Changed.
			this[index].ValueChanged-=this.OnItemValueChanged;
			InnerArray.RemoveAt(index);
			OnChanged();
		}

		public void Remove(object item)
		{
			// An item not in the list is ignored without an error.
			int index=InnerArray.IndexOf(item, 0);
			if (index!=-1)
				RemoveAt(index);
		}

		public void Insert(int index, object item)
		{
			if (item == null)
				throw new ArgumentNullException (string.Format("Invalid Argument {0}: {1}","value","null"));

			// Inserting at Count appends, so Insert can also add to an empty list.
			if (index < 0 || index > InnerArray.Count)
				throw new ArgumentOutOfRangeException ("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));

			Valdezo.Utils.Debug.MDebug.Log(" Addd ");
			InnerArray.Insert(index, item);
			OnAdd(index);
			OnChanged();
		}

		public int IndexOf(Object item)
		{
			if (item == null)
				throw new ArgumentNullException (string.Format("Invalid Argument {0}: {1}","value","null"));

			return InnerArray.IndexOf(item, 0);
		}

		/// <summary>
		/// Clear leaves the old items' handlers attached.
		/// </summary>
		public void Clear()
		{
			InnerArray.Clear();
			OnChanged();
		}

		/// <summary>
		/// IndexOf throws on null, so Contains(null) throws instead of returning false.
		/// </summary>
		public bool Contains(object item)
		{
			return (IndexOf(item) != -1);
		}

		void ICollection.CopyTo(Array dest, int index)
		{
			int ItemCount = InnerArray.Count;
			// Items land at dest[index + i]; Array.SetValue throws if dest is too short.
			for (int i=0; i < ItemCount; i++)
				dest.SetValue(InnerArray[i], i+index);
		}

		int IList.Add(object item)
		{
			int i=InnerArray.Add(item);
			OnAdd(i);
			OnChanged();
			return i;
		}

		bool IList.IsFixedSize
		{
			get{return false;}
		}

		bool ICollection.IsSynchronized
		{
			get{return false;}
		}

		object ICollection.SyncRoot
		{
			get {return this;}
		}

		object IList.this[int index]
		{
			get{return this[index];}
			set{this[index] = (BackgroundSeriesStyle)value;}
		}

		private void OnAdd(int index)
		{
			// Wires the item at index to Changed once and gives it the owner's web mode.
			this[index].ValueChanged-=this.OnItemValueChanged;
			// Removing a handler that is not attached does nothing, so this pair is safe on a
			// first add.
			this[index].ValueChanged+=this.OnItemValueChanged;
			((Valdezo.Glib.Design.ISupportWebMode)this[index]).WebMode = owner.WebMode;
		}

		/// <summary>
		/// Walks every item, not only the new ones; each item is wired to Changed only once.
		/// </summary>
		private void OnAddRange()
		{
			for (int i=0; i<this.Count; i++)
				OnAdd(i);
		}

		private void OnChanged()
		{
			// With no subscribers, the event is skipped instead of raising a
			// NullReferenceException.
			if (Changed!= null)
				Changed(this, EventArgs.Empty);
		}

		private void OnItemValueChanged(object sender, EventArgs e)
		{
			if (Changed!= null)
				Changed(sender, e);
		}
	}
}
