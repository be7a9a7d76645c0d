// Missing from the first commit: a holiday on the Week-th DayOfWeek of a Month, written from its callers.
using System;

namespace ZALDETIA.WinControls.Data
{
	public class FloatingHoliday
	{
		public string ID = Guid.Empty.ToString();
		public int Month;
		public int DayOfWeek;
		public FloatingOfMonth Week;
		public string Description;
	}
}
