// Written from its callers, ApplyShiftForm, MonthCalendarControl, EditShiftForm and
// EditShiftInstanceForm: a shift's description, start and length in hours. OK takes
// the values only when the shift overlaps none of the other shifts handed in (the data access's
// overlap check); Shift is the edited shift, or a new one of the owner handed in.
using System.Windows.Forms;
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class AddShiftDialog : CalendarEditDialog
	{
		private ICalendarDataAccess m_oDataAccess;
		private ShiftCollection m_oShifts;
		private TextBox txtDescription;
		private NumericUpDown numStartHour, numStartMinute, numDuration;
		public Shift Shift;

		public AddShiftDialog() : base("Shift") { }

		/// <summary>A null shift starts a new shift of the owner.</summary>
		public void Initialize(ICalendarDataAccess da, Shift shift, string ownerID, AccessLevel ownerType, ShiftCollection shifts)
		{
			m_oDataAccess = da;
			m_oShifts = shifts;
			if (shift == null)
			{
				shift = new Shift();
				shift.ShiftOwnerID = ownerID;
				shift.ShiftOwnerType = ownerType;
			}
			Shift = shift;
			txtDescription = AddText("Description", shift.Description);
			numStartHour = AddNumber("Start hour", 0, 23, (decimal)shift.StartHour, 0);
			numStartMinute = AddNumber("Start minute", 0, 59, (decimal)shift.StartMinute, 0);
			numDuration = AddNumber("Hours", 0, 24, (decimal)shift.Duration, 2);
		}

		protected override bool Apply()
		{
			Shift edited = new Shift();
			edited.ID = Shift.ID;
			edited.CalendarDayID = Shift.CalendarDayID;
			edited.OwnerShiftID = Shift.OwnerShiftID;
			edited.StartHour = (double)numStartHour.Value;
			edited.StartMinute = (double)numStartMinute.Value;
			edited.Duration = (double)numDuration.Value;
			if (m_oShifts != null)
			{
				foreach (Shift other in m_oShifts)
				{
					if (other != Shift && m_oDataAccess.IsShiftOverlapping(edited, other))
					{
						MessageBox.Show(this, "This shift overlaps " + other.Description + ".", Text);
						return false;
					}
				}
			}
			Shift.Description = txtDescription.Text;
			Shift.StartHour = edited.StartHour;
			Shift.StartMinute = edited.StartMinute;
			Shift.Duration = edited.Duration;
			return true;
		}
	}
}
