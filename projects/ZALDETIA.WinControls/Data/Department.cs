// Missing from the first commit: a department of a branch, written from its callers.
using System;

namespace ZALDETIA.WinControls.Data
{
	public class Department
	{
		public string ID = Guid.Empty.ToString();
		public string Name;

		public override string ToString()
		{
			return Name;
		}
	}
}
