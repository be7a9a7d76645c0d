// Missing from the first commit: a branch of a company, written from its callers.
using System;

namespace ZALDETIA.WinControls.Data
{
	public class Branch
	{
		public string ID = Guid.Empty.ToString();
		public string CompanyID = Guid.Empty.ToString();
		public string Name;
		public string Address1;
		public string Address2;
		public string City;
		public string State;
		public string ZipCode;
		public int CountryID = -1;
		public string Phone;
		public string Fax;
		public string Email;
		public bool IsActive = true;
		public DepartmentCollection Departments = new DepartmentCollection();

		public override string ToString()
		{
			return Name;
		}
	}
}
