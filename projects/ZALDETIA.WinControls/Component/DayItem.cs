// Missing from the first commit: one day column of MyWeekCalendar, written from its callers: its
// date, its working times (WorkTime) and the hour rows built from them.
using System;
using System.Collections;

namespace ZALDETIA.WinControls.Component
{
	public class DayItem
	{
		public DateTime Date;
		public ArrayList WorkTimes = new ArrayList();
		public HourItemCollection Hours = new HourItemCollection();

		public DayItem(DateTime date)
		{
			Date = date;
		}
	}
}
