// Written from its caller, WorkDayCalendar: edits a company's name; the caller saves it.
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	public class EditCompanyForm : CalendarEditDialog
	{
		private System.Windows.Forms.TextBox txtName;
		public Company Company;

		public EditCompanyForm() : base("Company") { }

		public void Initialize(ICalendarDataAccess da, Company company)
		{
			Company = company;
			txtName = AddText("Name", company.Name);
		}

		protected override bool Apply()
		{
			Company.Name = txtName.Text;
			return true;
		}
	}
}
