// Missing from the first commit: a typed list of CalendarDay, written from its callers.
using System.Collections;

namespace ZALDETIA.WinControls.Data
{
	public class CalendarDayCollection : CollectionBase
	{
		public CalendarDay this[int index]
		{
			get { return (CalendarDay)List[index]; }
			set { List[index] = value; }
		}

		public int Add(CalendarDay item)
		{
			return List.Add(item);
		}

		public void AddRange(CalendarDayCollection items)
		{
			foreach (CalendarDay item in items)
				List.Add(item);
		}

		public bool Contains(CalendarDay item)
		{
			return List.Contains(item);
		}

		public void Remove(CalendarDay item)
		{
			List.Remove(item);
		}
	}
}
