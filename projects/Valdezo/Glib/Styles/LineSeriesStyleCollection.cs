/*
 * Presents a list of line series styles whose storage is the owner's seriesArrayList, so every
 * read or edit goes straight to that shared ArrayList. Mutating members change the list and raise
 * Changed, and the single-item add, insert, replace and remove members, as well as Clear, also
 * hook or unhook the affected style's ValueChanged handler. A later edit to any hooked style
 * raises Changed as well, through ItemStyleChanged, so listeners hear both structural edits and
 * property edits of the contained styles.
 */
using System;
using System.Collections;
using System.Security.Permissions;
using System.Drawing.Design; 

using Valdezo.Charts.Line;
using Valdezo.Utils.Debug;
 
namespace Valdezo.Glib.Styles
{
	public class LineSeriesStyleCollection: IList
	{
		/// <summary>
		/// The LineProperties whose seriesArrayList holds the items; any other code using the same
		/// owner sees and alters the same list.
		/// </summary>
		private LineProperties owner;
		/// <summary>
		/// Raised with this collection as sender after each add, insert, replace, remove or clear,
		/// and whenever a hooked style raises ValueChanged.
		/// </summary>
		public event EventHandler Changed; 

		#region Constructors 
		public LineSeriesStyleCollection(LineProperties owner) 
		{
			this.owner = owner; 
		}
		#endregion
		#region Private Members 
		/// <summary>
		/// Read from the owner on every access rather than cached, so if the owner swaps
		/// seriesArrayList the collection follows it.
		/// </summary>
		internal ArrayList InnerArray
		{
			get { return owner.seriesArrayList; } 
		}
		#endregion
		#region Public Property Accessors 
		public LineSeriesStyle this[int index]
		{
			get 
			{
				if (index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString())); 
				
				return (LineSeriesStyle)InnerArray[index]; 
			}
			set 
			{
				if (value == null)
				    throw new ArgumentNullException("value");

				if (index < 0 || index >= InnerArray.Count)
					throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString())); 
				// The replaced style is unhooked from ValueChanged and the new one is hooked, so
				// its later edits raise Changed.
				LineSeriesStyle replaced = InnerArray[index] as LineSeriesStyle;
				// The "as" cast tolerates a slot holding a non-style object, which the object
				// overloads can put there.
				if (replaced != null)
					replaced.ValueChanged -= new EventHandler(ItemStyleChanged);
				InnerArray[index] = value;  
				value.ValueChanged += new EventHandler(ItemStyleChanged);
				OnChanged(); 
			}
		}

		object IList.this[int index] 
		{
			get { return this[index]; } 
			// A non-style value fails the cast with InvalidCastException; null passes the cast and
			// is then rejected by the typed setter.
			set {this[index] = (LineSeriesStyle)value; }
		}

		public int Length { get {return InnerArray.Count; } }
		#endregion
		#region Public Methods 
		public void AddRange ( LineSeriesStyle [] items )
		{
			InnerArray.AddRange( items ); 
			OnChanged(); 
		}

		public void AddRange ( object [] items )
		{
			InnerArray.AddRange( items ); 
			OnChanged(); 
		}

		public int Add(LineSeriesStyle item) 
		{
			// The cast selects the object overload, which does the adding and hooking, instead of
			// calling this method again.
			return Add((object)item);
		}

		public int Add( object item)
		{
			int pos = InnerArray.Add(item); 
			LineSeriesStyle style = item as LineSeriesStyle;
			if (style != null)
				style.ValueChanged += new EventHandler(ItemStyleChanged);
			OnChanged(); 
			return pos; 
		}

		public IEnumerator GetEnumerator()
		{
			return InnerArray.GetEnumerator(); 
		}

		public void RemoveAt(int index)
		{
			
			if (index < 0 || index >= InnerArray.Count)
				throw new ArgumentOutOfRangeException("Invalid Argumnet {0}: {1}", "index", index.ToString());

			// Unhooking with a fresh delegate works because delegates compare equal by target and
			// method; a style added twice holds two subscriptions, and each removal takes away
			// one.
			LineSeriesStyle removed = InnerArray[index] as LineSeriesStyle;
			if (removed != null)
				removed.ValueChanged -= new EventHandler(ItemStyleChanged);
			InnerArray.RemoveAt(index); 
			OnChanged(); 
		}

		public void Remove(object item)
		{
			// ArrayList.IndexOf matches with Equals and returns the first hit, so only the first
			// of duplicate entries goes; an absent item is ignored and Changed is not raised.
			int pos = InnerArray.IndexOf(item, 0 ); 
			if (pos != -1 )
				RemoveAt( pos ); 
		}

		public void Insert(int index, object item)
		{
			if (item == null)
				throw new ArgumentNullException(string.Format("Invalid Argument {0}: {1}", "value", "null" ));

			// Index equal to Count appends.
			if (index < 0 || index > InnerArray.Count)
				throw new ArgumentOutOfRangeException("Invalid Argumnet {0}: {1}", "index", index.ToString()); 
			MDebug.Log( " Addd "); 
			InnerArray.Insert( index, item ); 
			LineSeriesStyle style = item as LineSeriesStyle;
			if (style != null)
				style.ValueChanged += new EventHandler(ItemStyleChanged);
			OnChanged();  
		}



		public int IndexOf( object item)
		{
			if (item == null)
				throw new ArgumentNullException(string.Format("Invalid Argument {0}: {1}", "value", "null" ));

			return InnerArray.IndexOf(item, 0 ); 
		}

		public void Clear() 
		{
			// Raises the Changed event, like every other mutation, and unhooks the removed styles.
			foreach (object item in InnerArray)
			{
				LineSeriesStyle style = item as LineSeriesStyle;
				if (style != null)
					style.ValueChanged -= new EventHandler(ItemStyleChanged);
			}
			InnerArray.Clear();  
			OnChanged(); 
		}

		public bool Contains (object item ) 
		{
			// Goes through IndexOf, so a null item throws ArgumentNullException instead of
			// returning false.
			return IndexOf(item) != -1; 
		}

		public int Count { get { return InnerArray.Count; } } 



		#endregion
		#region Event Firing 
		/// <summary>
		/// Re-raises a hooked style's ValueChanged as Changed, with the collection as sender
		/// instead of the style.
		/// </summary>
		private void ItemStyleChanged(object sender, EventArgs e)
		{
			OnChanged(); 
		} 
 



		private void OnChanged()
		{
			if (Changed != null)
				Changed( this, EventArgs.Empty);
		}
		#endregion 
		#region IList Members


		public bool IsReadOnly
		{
			get { return false; }
		}

		bool IList.IsFixedSize
		{
			get { return false; }
		}

		#endregion

		#region ICollection Members

		bool ICollection.IsSynchronized
		{
			get { return false; }
		}

		void ICollection.CopyTo(Array dest, int index)
		{
			// Copies element i to dest[index + i]; dest needs room for Count items from index on,
			// or SetValue throws.
			int limit = InnerArray.Count;
			for (int i = 0; i < limit ; i++ )
				dest.SetValue( InnerArray[i], i+ index );
		}


		int IList.Add(object item)
		{
			int pos = InnerArray.Add(item); 
			OnChanged(); 
			// Changed fires before the subscription, and a non-style item throws after it was
			// already added.
			this[pos].ValueChanged += new EventHandler(ItemStyleChanged);
			return pos; 
		}


		object ICollection.SyncRoot
		{
			get { return this; }
		}

		#endregion
	}
}
