// Missing from the first commit: one row of the day and week calendars, written from its callers
// (HourItemCollection, MyDayCalendar, MyWeekCalendar): the hour and minute it starts at, whether
// it falls in working hours, and whether it is selected.
namespace ZALDETIA.WinControls.Component
{
	public class HourItem
	{
		public int Hour;
		public int StartMinute;
		public bool IsWorkHours;
		public bool Selected;

		public override string ToString()
		{
			return string.Format("{0:00}:{1:00}", Hour, StartMinute);
		}
	}
}
