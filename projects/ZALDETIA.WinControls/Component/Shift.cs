// The members of Shift that ZALDETIA.WinControls' calendar code reads (WorkDayCalendarDataAccess, Cell): its own
// ID, its owner (company, branch or department), the calendar day of an instance, the shift it is
// an instance of, and its start and length. Description is the shift's Name, which callers set.
using System;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls.Component
{
	public partial class Shift
	{
		public string ID = Guid.Empty.ToString();
		public string ShiftOwnerID = Guid.Empty.ToString();
		public AccessLevel ShiftOwnerType;
		public string CalendarDayID = Guid.Empty.ToString();
		public string OwnerShiftID = Guid.Empty.ToString();
		public double StartHour;
		public double StartMinute;
		public double Duration;

		public string Description
		{
			get { return Name; }
			set { Name = value; }
		}
	}
}
