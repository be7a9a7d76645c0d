/*
 * Keeps an axis's tick-mark labels in insertion order, finds them by position or text, and finds
 * the longest formatted label text.
 */
namespace Valdezo.Glib.Axis.Label
{
	using System;
	using System.Collections;
	
	public abstract class AxisLabels : IDisposable
	{
		private ArrayList items;

		protected AxisLabels()
		{
			this.items = new ArrayList();
		}

		#region IDisposable Members
		public void Dispose()
		{
			if(this.items!=null)
				this.items = null;
		}
		#endregion

		public TickMarkItem this[int index]
		{
			get{return (TickMarkItem)this.items[index];}
		}

		/// <summary>
		/// The label whose text (its default ToString) is name; a name no label has throws.
		/// </summary>
		public TickMarkItem this[string name]
		{
			get
			{
				int index = -1;
				// The index < 0 test ends the scan at the first match, so among labels with the
				// same name the earliest one is returned.
				for(int i = 0; i<this.Count && index < 0;i++)
					if(this[i].ToString() == name)
						index = i;
				return (TickMarkItem)this.items[index];
			}
		}

		public int Count
		{
			get {return this.items.Count;}
		}
		public abstract string GetMaxString();
		public abstract string GetMaxString(LabelFormat labelFormat);
		/// <summary>
		/// Returns the position ArrayList.Add gave the item, which is the count before adding.
		/// </summary>
		public int Add(TickMarkItem item)
		{
			return this.items.Add(item);
		}

		public void Remove(TickMarkItem item)
		{
			this.items.Remove(item);
		}

		public virtual void SortbyValue()
		{
			this.items.Sort(new ValueCompare());
		}

		public virtual string GetMaxString(ILabelFormat iLabelFormat)
		{
			string ret = string.Empty;
			// Only a strictly longer string replaces ret, so the first of equally long strings is
			// kept; with no labels the empty string is returned.
			for(int i = 0; i<this.Count;i++)
				if(this[i].ToString(iLabelFormat).Length>ret.Length)
					ret = this[i].ToString(iLabelFormat);
			return ret;
		}
	}
}
