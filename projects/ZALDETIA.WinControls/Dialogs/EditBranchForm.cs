// Written from its caller, WorkDayCalendar: edits a branch's name, address and
// contact fields and whether it is active; the caller saves it.
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// Initialize must run before the dialog is shown, because it creates the rows that Apply
	/// reads; a second call would add a second set of rows.
	/// </summary>
	public class EditBranchForm : CalendarEditDialog
	{
		private TextBox txtName, txtAddress1, txtAddress2, txtCity, txtState, txtZipCode, txtPhone, txtFax, txtEmail;
		private CheckBox chkActive;
		public Branch Branch;

		public EditBranchForm() : base("Branch") { }

		public void Initialize(ICalendarDataAccess da, Branch branch)
		{
			Branch = branch;
			txtName = AddText("Name", branch.Name);
			txtAddress1 = AddText("Address", branch.Address1);
			// The empty label gives the second address line its own row, with no caption, under
			// Address.
			txtAddress2 = AddText("", branch.Address2);
			txtCity = AddText("City", branch.City);
			txtState = AddText("State", branch.State);
			txtZipCode = AddText("Zip code", branch.ZipCode);
			txtPhone = AddText("Phone", branch.Phone);
			txtFax = AddText("Fax", branch.Fax);
			txtEmail = AddText("Email", branch.Email);
			// AddField returns the CheckBox typed as such, so Checked can be set directly.
			chkActive = AddField("Active", new CheckBox());
			chkActive.Checked = branch.IsActive;
		}

		protected override bool Apply()
		{
			Branch.Name = txtName.Text;
			Branch.Address1 = txtAddress1.Text;
			Branch.Address2 = txtAddress2.Text;
			Branch.City = txtCity.Text;
			Branch.State = txtState.Text;
			Branch.ZipCode = txtZipCode.Text;
			Branch.Phone = txtPhone.Text;
			Branch.Fax = txtFax.Text;
			Branch.Email = txtEmail.Text;
			Branch.IsActive = chkActive.Checked;
			// Every entry is accepted, empty text included, so OK always closes this form.
			return true;
		}
	}
}
