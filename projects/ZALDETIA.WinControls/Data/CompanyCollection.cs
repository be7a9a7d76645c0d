// Missing from the first commit: a typed list of Company, written from its callers.
using System.Collections;

namespace ZALDETIA.WinControls.Data
{
	public class CompanyCollection : CollectionBase
	{
		public Company this[int index]
		{
			get { return (Company)List[index]; }
			set { List[index] = value; }
		}

		public int Add(Company item)
		{
			return List.Add(item);
		}

		public void AddRange(CompanyCollection items)
		{
			foreach (Company item in items)
				List.Add(item);
		}

		public bool Contains(Company item)
		{
			return List.Contains(item);
		}

		public void Remove(Company item)
		{
			List.Remove(item);
		}
	}
}
