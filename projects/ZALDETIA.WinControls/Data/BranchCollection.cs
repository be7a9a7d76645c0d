// Missing from the first commit: a typed list of Branch, written from its callers.
using System.Collections;

namespace ZALDETIA.WinControls.Data
{
	public class BranchCollection : CollectionBase
	{
		public Branch this[int index]
		{
			get { return (Branch)List[index]; }
			set { List[index] = value; }
		}

		public int Add(Branch item)
		{
			return List.Add(item);
		}

		public void AddRange(BranchCollection items)
		{
			foreach (Branch item in items)
				List.Add(item);
		}

		public bool Contains(Branch item)
		{
			return List.Contains(item);
		}

		public void Remove(Branch item)
		{
			List.Remove(item);
		}
	}
}
