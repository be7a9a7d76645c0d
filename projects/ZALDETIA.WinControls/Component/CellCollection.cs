// Missing from the first commit: a typed list of Cell, written from its callers.
using System.Collections;

namespace ZALDETIA.WinControls.Component
{
	public class CellCollection : CollectionBase
	{
		public Cell this[int index]
		{
			get { return (Cell)List[index]; }
			set { List[index] = value; }
		}

		public int Add(Cell item)
		{
			return List.Add(item);
		}

		public void AddRange(CellCollection items)
		{
			foreach (Cell item in items)
				List.Add(item);
		}

		public bool Contains(Cell item)
		{
			return List.Contains(item);
		}

		public void Remove(Cell item)
		{
			List.Remove(item);
		}
	}
}
