// Written from its caller, WorkDayCalendar: the shifts of a company, branch or
// department, added, edited and deleted through the data access.
using ZALDETIA.WinControls.Component;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// The owner ID and type set in Initialize drive both the list query and each new shift, so
	/// listed and newly added shifts share one owner.
	/// </summary>
	public class EditShiftForm : ShiftListForm
	{
		private string m_sOwnerID;
		private AccessLevel m_eOwnerType;

		public EditShiftForm() : base("Shifts") { }

		/// <summary>
		/// Each overload passes only the entity's ID with its matching AccessLevel, and the entity
		/// itself is not kept.
		/// </summary>
		public void Initialize(ICalendarDataAccess da, Company company) { Initialize(da, company.ID, AccessLevel.Company); }
		public void Initialize(ICalendarDataAccess da, Branch branch) { Initialize(da, branch.ID, AccessLevel.Branch); }
		public void Initialize(ICalendarDataAccess da, Department department) { Initialize(da, department.ID, AccessLevel.Department); }

		private void Initialize(ICalendarDataAccess da, string ownerID, AccessLevel ownerType)
		{
			m_oDataAccess = da;
			m_sOwnerID = ownerID;
			m_eOwnerType = ownerType;
			// GetShifts reads the data access and owner fields, so they must be set before this
			// call.
			LoadShifts();
		}

		protected override ShiftCollection GetShifts() { return m_oDataAccess.GetShifts(m_sOwnerID, m_eOwnerType); }

		protected override Shift NewShift()
		{
			// Only the owner is set here; AddShiftDialog fills in the description, start and
			// duration before SaveShift is called.
			Shift shift = new Shift();
			shift.ShiftOwnerID = m_sOwnerID;
			shift.ShiftOwnerType = m_eOwnerType;
			return shift;
		}

		protected override void SaveShift(Shift shift) { m_oDataAccess.SaveShift(shift); }
		protected override void DeleteShift(Shift shift) { m_oDataAccess.DeleteShift(shift); }
	}
}
