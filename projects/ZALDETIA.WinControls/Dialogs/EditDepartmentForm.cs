// Written from its caller, WorkDayCalendar: edits a department's name; the caller saves it.
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class EditDepartmentForm : CalendarEditDialog
	{
		private System.Windows.Forms.TextBox txtName;
		public Department Department;

		public EditDepartmentForm() : base("Department") { }

		public void Initialize(ICalendarDataAccess da, Department department)
		{
			Department = department;
			txtName = AddText("Name", department.Name);
		}

		protected override bool Apply()
		{
			Department.Name = txtName.Text;
			return true;
		}
	}
}
