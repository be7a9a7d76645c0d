// Missing from the first commit: a typed list of Shift, written from its callers.
using System.Collections;
using ZALDETIA.WinControls.Component;

namespace ZALDETIA.WinControls.Data
{
	public class ShiftCollection : CollectionBase
	{
		public Shift this[int index]
		{
			get { return (Shift)List[index]; }
			set { List[index] = value; }
		}

		public int Add(Shift item)
		{
			return List.Add(item);
		}

		public void AddRange(ShiftCollection items)
		{
			foreach (Shift item in items)
				List.Add(item);
		}

		public bool Contains(Shift item)
		{
			return List.Contains(item);
		}

		public void Remove(Shift item)
		{
			List.Remove(item);
		}
	}
}
