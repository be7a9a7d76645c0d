// Missing from the first commit: a typed list of Department, written from its callers.
using System.Collections;

namespace ZALDETIA.WinControls.Data
{
	public class DepartmentCollection : CollectionBase
	{
		public Department this[int index]
		{
			get { return (Department)List[index]; }
			set { List[index] = value; }
		}

		public int Add(Department item)
		{
			return List.Add(item);
		}

		public void AddRange(DepartmentCollection items)
		{
			foreach (Department item in items)
				List.Add(item);
		}

		public bool Contains(Department item)
		{
			return List.Contains(item);
		}

		public void Remove(Department item)
		{
			List.Remove(item);
		}
	}
}
