// Missing from the first commit: a company of the work calendar, written from its callers.
using System;

namespace ZALDETIA.WinControls.Data
{
	public class Company
	{
		public string ID = Guid.Empty.ToString();
		public string Name;
		public BranchCollection Branches = new BranchCollection();

		public override string ToString()
		{
			return Name;
		}
	}
}
