// Missing from the first commit: the typed list that the calendar's collections (cells, branches,
// calendar days, companies, departments, floating holidays, shifts) are, written from their callers.
using System.Collections;

namespace ZALDETIA.WinControls.Data
{
	public abstract class TypedCollection<T> : CollectionBase
	{
		public T this[int index]
		{
			get { return (T)List[index]; }
			set { List[index] = value; }
		}

		public int Add(T item)
		{
			return List.Add(item);
		}

		public void AddRange(TypedCollection<T> items)
		{
			foreach (T item in items)
				List.Add(item);
		}

		public bool Contains(T item)
		{
			return List.Contains(item);
		}

		public void Remove(T item)
		{
			List.Remove(item);
		}
	}
}
