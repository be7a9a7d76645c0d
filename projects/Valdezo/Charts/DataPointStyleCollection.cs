using System;
using System.Collections;
using System.ComponentModel.Design;
using Valdezo.Utils.TxtFormat;
using Valdezo.Utils.Debug;
using Valdezo.Glib;
using Valdezo.Glib.Styles;
namespace Valdezo.Charts
{
	/// <summary>
	/// The collection of datapointstyle,
	/// we could modify,delete,add the datapointstyle
	/// </summary>
	public class DataPointStyleCollection: IList,ICollection,IEnumerable
	{
		#region events
		/// <summary>
		/// event will occure whenever changed
		/// </summary>
		public event EventHandler Changed;
		#endregion
		#region fields
		private DataPointLabelStyle owner;
		#endregion
		#region constructor
		/// <summary>
		/// Initializes a new instance of the <see cref="DataPointStyleCollection"/> class
		/// </summary>
		/// <param name="owner">owner</param>
		public DataPointStyleCollection(DataPointLabelStyle owner)
		{
			this.owner=owner;
		}
		#endregion
		#region private properties
		internal ArrayList InnerArray
		{
			get
			{
				return owner.styleItems;
			}
		}
		#endregion
		#region public properties
		/// <summary>
		/// C#'s indexed properties of the <B>DataPointStyleCollection</B> class.
		/// </summary>
		public DataPointStyle this [int index]
		{
			get
			{
				if(index<0||index>=InnerArray.Count)
					throw new ArgumentOutOfRangeException
						("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));							
				return (DataPointStyle)InnerArray[index];
			}
			set
			{
				if(value==null)
					throw new ArgumentNullException("value");
				if(index<0||index>=this.InnerArray.Count)
					throw new ArgumentOutOfRangeException
					("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));	
				this.InnerArray[index] = value;					
				this.OnChanged();
			}
		}
	
		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				// A non-DataPointStyle value throws InvalidCastException here.
				this[index] = (DataPointStyle)value;
			}
		}
		/// <summary>
		/// Gets how many items in the collection.
		/// </summary>
		public int Length
		{
			get
			{
				return InnerArray.Count;
			}
		}

		/// <summary>
		/// Gets how many items in the collection.
		/// </summary>
		public int Count
		{
			get
			{
				return InnerArray.Count;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the collection can be modified.
		/// </summary>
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
		#region public methods

		/// <summary>
		/// string representation of a collection.
		/// </summary>
		/// <returns>string representation</returns>
		public override string ToString()
		{
			return "DataPointStyle Collection";
		}

		/// <summary>
		///Add DataPointStyle
		/// </summary>
		public int Add(DataPointStyle item)
		{
			int retVal = InnerArray.Add(item);
			if(item!=null)
				item.ValueChanged+=new EventHandler(this.owner.OnCollectionItemChanged);
			OnChanged();
			return retVal;			
		}

		/// <summary>
		///Add DataPointStyle.
		/// </summary>
		public int Add(object item)
		{
			int retVal = InnerArray.Add(item);
			OnChanged();
			return retVal;		
		}

		/// <summary>
		/// Add a Array of DataPointStyle.
		/// </summary>
		/// <param name="items"></param>
		public void  AddRange(DataPointStyle[] items){
			// A null array throws from ArrayList.AddRange before Changed is raised.
			InnerArray.AddRange(items);
			OnChanged();
		}
	
		/// <summary>
		/// Add a Array of DataPointStyle.
		/// </summary>
		/// <param name="items"></param>
		public void  AddRange(object [] items)
		{
			InnerArray.AddRange(items);
			OnChanged();
		}	
		
		/// <summary>
		/// Gets the enumerator of the collection.
		/// </summary>
		/// <returns>IEnumerator</returns>
		public IEnumerator GetEnumerator()
		{
			return InnerArray.GetEnumerator();
		}	
	

		
		/// <summary>
		/// Remove the item by index.
		/// </summary>
		/// <param name="index">index of which remove.</param>
		public void RemoveAt(int index)
		{
			if(index<0||index>=InnerArray.Count)
				throw new ArgumentOutOfRangeException
					("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
			DataPointStyle removed = InnerArray[index] as DataPointStyle;
			InnerArray.RemoveAt(index);
			if(removed!=null)
				removed.ValueChanged-=new EventHandler(owner.OnCollectionItemChanged);
			OnChanged();
		}	


		/// <summary>
		/// Remove the item.
		/// </summary>
		public void Remove(object item) 
		{

			int index = InnerArray.IndexOf(item,0);
			if(index!=-1)
				RemoveAt(index);

		}
		/// <summary>
		/// Insert the DataPointStyle into the collection.
		/// </summary>
		public void Insert(int index,object item) 
		{
			if(item==null)
				throw new ArgumentNullException(
					string.Format("Invalid Argument {0}: {1}",
					"value","null"));
			// Index equal to Count appends.
			if(index<0||index>InnerArray.Count)
				throw new ArgumentOutOfRangeException
					("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
			MDebug.Log(" Addd ");
			InnerArray.Insert(index,item);
			OnChanged();
		}

		/// <summary>
		/// The index of the specified object.
		/// </summary>
		public int IndexOf(object item) 
		{
			if(item==null)
				throw new ArgumentNullException(
					string.Format("Invalid Argument {0}: {1}",
					"value","null"));

			return InnerArray.IndexOf(item,0);
		}
		
		/// <summary>
		/// clear the collection.
		/// </summary>
		public void Clear()
		{
			// Raises the Changed event, like the other mutators.
			InnerArray.Clear();
			OnChanged();
		}

		/// <summary>
		/// Is containing the datapointstyle
		/// </summary>
		/// <param name="item">The Item to list</param>
		/// <returns>true=is containing</returns>
		public bool Contains(object item)
		{
			// Calls IndexOf, so a null item throws instead of returning false.
			return !(this.IndexOf(item)==-1);
		}

		/// <summary>
		/// returns copy of the item array
		/// </summary>
		void ICollection.CopyTo(Array dest,int index)
		{
			// The destination must have room for Count items starting at index; SetValue throws
			// otherwise.
			int nLength = InnerArray.Count;
			for(int i=0;i<nLength;i++)
				dest.SetValue(InnerArray[i],i+index);
		}
		/// <summary>
		/// remove the item
		/// </summary>
		/// <param name="item">which you want to remove</param>
		void IList.Remove(object item)
		{
			// Unsubscribes the owner handler even if the item was not in the list, and a
			// non-DataPointStyle item throws after removal.
			this.InnerArray.Remove(item);
			((DataPointStyle)item).ValueChanged-=new EventHandler(owner.OnCollectionItemChanged);
			OnChanged();
		}
		/// <summary>
		/// Add the one item
		/// </summary>
		/// <param name="item">which you want to add</param>
		int IList.Add(object item)
		{
			int index = this.InnerArray.Add(item);

			// Subscribes the owner so a later edit to this item raises the owner's ValueChanged.
			this[index].ValueChanged+=
				new EventHandler(this.owner.OnCollectionItemChanged);
			OnChanged();
			return index;
		}

		#endregion	
		#region private methods
		/// <summary>
		/// Fires the changed event.
		/// </summary>
		private void OnChanged()
		{
			if(Changed!=null)
				Changed(this,EventArgs.Empty);
		}

		#endregion
	}


}
