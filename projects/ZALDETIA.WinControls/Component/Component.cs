using System;
using System.Collections;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;
using ZALDETIA.WinControls.Utils;

namespace ZALDETIA.WinControls.Component 
{
    /// <summary>
    /// Collection for HourItems.
    /// </summary>
    public class HourItemCollection : IList
	{
        ///<summary> 
        ///The InnerStyleChanged event is raised
        ///when one of the inner style properties
        ///such as width, height or BackgroundColor is chagned.
        ///</summary>
        public event EventHandler InnerStyleChanged;
	
		///<summary> Collection of HourItem objects</summary>
		private System.Collections.ArrayList items;

        ///<summary> default constructor.</summary>
		public HourItemCollection()
		{
			items = new System.Collections.ArrayList();
		}

        /// <summary>
		/// Gets hourItem at a particular index
		/// </summary>
		/// <param name="index">Predefine index</param>
		/// <returns></returns>
		public HourItem this[int index] 
		{
			get
			{ 
				if (index < 0 || index >= items.Count) 
				{
				    throw new ArgumentOutOfRangeException(	"Invalid Argumnet {0}: {1}", "index", index.ToString());
				}
				return (HourItem) items[index];
			}
		}
		object IList.this[int index] 
		{
			get {return this[index];}
			// The cast rejects any object that is not a HourItem with an InvalidCastException
			// before the list is touched.
			set {items[index] = (HourItem)value; }
		}

		/// <summary>
		/// Method For Adding hourItem 
		/// </summary>
		/// <param name="item">hourItem</param>
		/// <returns></returns>
		public int Add(HourItem item) 
		{
			// The return value is the new item's position, which equals Count before the call.
			// Nothing here rejects duplicates or null.
			return items.Add(item);
		}

		/// <summary>
		/// Gets enumerator object
		/// </summary>
		/// <returns>IEnumerator</returns>
		public System.Collections.IEnumerator GetEnumerator() 
		{
			return items.GetEnumerator();
		}

		/// <summary>
		/// Removes hourItem at the given index
		/// </summary>
		/// <param name="index">index</param>
		public void RemoveAt(int index) 
		{
			if (index < 0 || index >= items.Count) 
			{
				throw new ArgumentOutOfRangeException(	"Invalid Argumnet {0}: {1}", "index", index.ToString());
			}
			items.RemoveAt(index);
		}

		/// <summary>
		/// Removes a object
		/// </summary>
		/// <param name="item">object</param>
		public void Remove(Object item) 
		{
			int index = items.IndexOf(item, 0);
			// An item that is not present is ignored without error. Only the first matching
			// occurrence is removed, so duplicates need one call each.
			if (index != -1) { RemoveAt(index); }
		}

		/// <summary>
		/// Insert a item at the apecific index in the collection
		/// </summary>
		/// <param name="index">index</param>
		/// <param name="item">object</param>
		public void Insert(int index, Object item)
		{
			if (item == null) 
			{
				throw new ArgumentNullException(string.Format("Invalid Argument {0}: {1}", "value", "null"));
			}

			if (index < 0 || index > items.Count) 
			{
				throw new ArgumentOutOfRangeException(	"Invalid Argumnet {0}: {1}", "index", index.ToString());
			}
			items.Insert(index, item);
		}

		/// <summary>
		/// Returns index of the given item
		/// </summary>
		/// <param name="item">object</param>
		/// <returns>int</returns>
		public int IndexOf(Object item) 
		{
			if (item == null) 
			{
				throw new ArgumentNullException(string.Format("Invalid Argument {0}: {1}", "value", "null"));
			}

			return items.IndexOf(item, 0);
		}

        ///<summary>Empties the collection</summary>
		public void Clear()
		{
			items.Clear();
		}

		/// <summary>
		/// Returns indication of given item is in the collection or not
		/// </summary>
		/// <param name="item">object</param>
		/// <returns>boolean</returns>
		public bool Contains(Object item)
		{
			return (IndexOf(item) != -1);
		}

		void System.Collections.ICollection.CopyTo(Array dest, int index) 
		{
			int length = items.Count;
			for(int i=0; i<length; i++) 
			{
				// Item i goes to dest[index + i]. For example, three items with index 2 fill
				// dest[2], dest[3] and dest[4]. A destination that is too short makes SetValue
				// throw partway through the copy.
				dest.SetValue(items[i],i+index);
			}
		}

        ///<summary>Gets number of items in the collection.</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int Count 
		{
			get {return items.Count;}
		}

		/// <summary>
		/// Copies the elements of a one dimensional Array into a collection
		/// </summary>
		/// <param name="array">Array</param>
		/// <param name="index">index</param>
		public void CopyTo(Array array, int index)
		{
			items.CopyTo(array, index);
		}

        /// <summary>Gets's indication if the collection is synchronized</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool IsSynchronized 
		{
			get {return false;}
		}

        /// <summary>Gets the inner reference</summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Object SyncRoot 
		{
			// The collection hands out itself as the lock object and reports IsSynchronized as
			// false. Callers sharing it across threads must lock on SyncRoot themselves.
			get {return this;}
		}

        bool IList.IsFixedSize {get {return false;}}
		bool IList.IsReadOnly {get {return false;}}

		int IList.Add(object item) 
		{ 
			if (item == null) 
			{
				throw new System.ArgumentNullException("item");
			}

			if (!(item is HourItem)) 
			{
				throw new System.ArgumentException("item must be a HourItem");
			}

			// Only this untyped IList path raises InnerStyleChanged. Add(HourItem), Insert,
			// Remove, RemoveAt and Clear raise nothing, so callers that need the event must add
			// through the IList interface.
			int result = Add((HourItem)item);
			OnStyleChanged(EventArgs.Empty);
			return result;
		}

		void IList.Clear() { Clear(); }
		bool IList.Contains(object item) { return item is HourItem && Contains(item); }
		int IList.IndexOf(object item) 
		{
			if (item == null) 
			{
				throw new System.ArgumentNullException("item");
			}

			if (!(item is HourItem)) 
			{
				throw new System.ArgumentException("item must be a HourItem");
			}

			return IndexOf(item); 
		}
		void IList.Insert(int index, object item) 
		{		
			if (item == null) 
			{
				throw new System.ArgumentNullException("item");
			}

			if (!(item is HourItem)) 
			{
				throw new System.ArgumentException("item must be a HourItem");
			}

			Insert(index, (HourItem)item);
		}
		void IList.Remove(object item) 
		{
			if (item == null) 
			{
				throw new System.ArgumentNullException("item");
			}

			if (!(item is HourItem)) 
			{
				throw new System.ArgumentException("item must be a HourItem");
			}

			Remove((HourItem)item);
		}
		void IList.RemoveAt(int index) { RemoveAt(index); }

		private void StyleChanged(object sender, EventArgs e) 
		{
			OnStyleChanged(e);
		}

		private void OnStyleChanged(EventArgs e) 
		{
			// With no subscribers the event field is null, so raising it unguarded would throw.
			if (InnerStyleChanged != null) 
			{
				InnerStyleChanged(this, EventArgs.Empty);
			}
		}

        ///<summary>Returns string representation of instance's class name.</summary>
		public override string ToString()
		{
			// Designers and debuggers show only the type name here, never the item contents.
			return GetType().Name;
		}
	}

	/// <summary>
	/// Shift
	/// </summary>
	public partial class Shift 
	{
		private int shiftID;
		private int shiftInstanceID;
		private string name;
		private DateTime time;
		private Color color;
		private Icon icon;

		/// <summary>
		/// constructor
		/// </summary>
		public Shift()
		{
			// The icon is not initialised, so ShiftIcon stays null until it is assigned.
			name = "";
			// Time defaults to the moment of construction, so two new shifts rarely carry the same
			// Time.
			time = DateTime.Now;
			color = Color.White;
			shiftID = 0;
			shiftInstanceID = 0;
		}

		/// <summary>
		/// Gets or sets ShiftID
		/// </summary>
		public int ShiftID
		{
			set{shiftID = value;}
			get{return shiftID;}
		}

		/// <summary>
		/// Gets or sets ShiftInstanceID
		/// </summary>
		public int ShiftInstanceID
		{
			set{shiftInstanceID = value;}
			get{return shiftInstanceID;}
		}

		/// <summary>
		/// Gets or sets Shift name
		/// </summary>
		public string Name
		{
			set{name = value;}
			get{return name;}
		}

		/// <summary>
		/// Gets or sets Shift time
		/// </summary>
		public DateTime Time
		{
			set{time = value;}
			get{return time;}
		}

		/// <summary>
		/// Gets or sets Shift color
		/// </summary>
		public Color ShiftColor
		{
			set{color = value;}
			get{return color;}
		}

		/// <summary>
		/// Gets or sets Shift icon
		/// </summary>
		public Icon ShiftIcon
		{
			set{icon = value;}
			get{return icon;}
		}
	}

	//MasterDropData
	/// <summary>
	/// Gets information for Master Icon drop
	/// </summary>
	public class MasterDropData 
	{
		private int masterID;
		private Cell cell;
		private Shift shift;

		/// <summary>
		/// constructor
		/// </summary>
		public MasterDropData()
		{
			// Both destinations start null, and a consumer must check them before use.
			masterID = 0;
			cell = null;
			shift = null;
		}

		/// <summary>
		/// Gets or sets MasterID
		/// </summary>
		public int MasterID
		{
			set{masterID = value;}
			get{return masterID;}
		}

		/// <summary>
		/// Gets or sets DestinationCell
		/// </summary>
		public Cell DestinationCell
		{
			set{cell = value;}
			get{return cell;}
		}

		/// <summary>
		/// Gets or sets DestinationShift
		/// </summary>
		public Shift DestinationShift
		{
			set{shift = value;}
			get{return shift;}
		}
	}

    //WorkTime
    /// <summary>
    /// WorkTime
    /// </summary>
    public class WorkTime
    {
        private DateTime startTime;
        private DateTime endTime;
        private double duration;
        private string description;

        /// <summary>
        /// constructor
        /// </summary>
        public WorkTime()
        {
            // Each DateTime.Now is read separately, so EndTime can be a few ticks past StartTime.
            startTime = DateTime.Now;
            endTime = DateTime.Now;
            // Duration is stored on its own and is never derived from StartTime and EndTime, so
            // changing either time leaves it as it was.
            duration = 0;
            description = "";
        }

        /// <summary>
        /// Gets or sets Duration
        /// </summary>
        public double Duration
		{
			set{duration = value;}
			get{return duration;}
		}
		/// <summary>
		/// Gets or sets StartTime
		/// </summary>
		public DateTime StartTime
		{
			set{startTime = value;}
			get{return startTime;}
		}

		/// <summary>
		/// Gets or sets EndTime
		/// </summary>
		public DateTime EndTime
		{
			set{endTime = value;}
			get{return endTime;}
		}

		/// <summary>
		/// Gets or sets Description
		/// </summary>
		public string Description
		{
			set{description = value;}
			get{return description;}
		}
	}
}
