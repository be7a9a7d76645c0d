// Missing from the first commit: a typed list of Shift, written from its callers.
using ZALDETIA.WinControls.Component;

namespace ZALDETIA.WinControls.Data
{
	public class ShiftCollection : TypedCollection<Shift>
	{
	}
}
