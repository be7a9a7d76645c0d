// Missing from the first commit: a day of the work calendar (or a preset day), written from its callers.
using System;

namespace ZALDETIA.WinControls.Data
{
	public class CalendarDay
	{
		public string ID = Guid.Empty.ToString();
		public string BranchID = Guid.Empty.ToString();
		public int Year;
		public int Month;
		public int Day;
		public CalendarDayType Type;
		public string Description;
		public string Notes;
		public ShiftCollection Shifts = new ShiftCollection();

		// A copy of the day (SetupDaysForm gives a preset holiday's copy a year); the shift list is shared.
		public CalendarDay CloneMe()
		{
			return (CalendarDay)MemberwiseClone();
		}
	}
}
