// Written from its caller, MonthCalendarControl: the shift instances of one calendar
// day, added, edited and deleted through the data access.
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class EditShiftInstanceForm : ShiftListForm
	{
		private string m_sDayID;

		public EditShiftInstanceForm() : base("Shifts of the day") { }

		public void Initialize(ICalendarDataAccess da, string dayID)
		{
			m_oDataAccess = da;
			m_sDayID = dayID;
			LoadShifts();
		}

		protected override ShiftCollection GetShifts() { return m_oDataAccess.GetShiftInstances(m_sDayID); }

		protected override Shift NewShift()
		{
			Shift shift = new Shift();
			shift.CalendarDayID = m_sDayID;
			return shift;
		}

		protected override void SaveShift(Shift shift) { m_oDataAccess.SaveShiftInstance2(shift); }
		protected override void DeleteShift(Shift shift) { m_oDataAccess.DeleteShiftInstance(shift); }
	}
}
