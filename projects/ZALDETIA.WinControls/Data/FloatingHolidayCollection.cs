// Missing from the first commit: a typed list of FloatingHoliday, written from its callers.
using System.Collections;

namespace ZALDETIA.WinControls.Data
{
	public class FloatingHolidayCollection : CollectionBase
	{
		public FloatingHoliday this[int index]
		{
			get { return (FloatingHoliday)List[index]; }
			set { List[index] = value; }
		}

		public int Add(FloatingHoliday item)
		{
			return List.Add(item);
		}

		public void AddRange(FloatingHolidayCollection items)
		{
			foreach (FloatingHoliday item in items)
				List.Add(item);
		}

		public bool Contains(FloatingHoliday item)
		{
			return List.Contains(item);
		}

		public void Remove(FloatingHoliday item)
		{
			List.Remove(item);
		}
	}
}
