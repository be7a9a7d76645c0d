// Missing from the first commit: a typed list of CalendarDay, written from its callers.
namespace ZALDETIA.WinControls.Data
{
	public class CalendarDayCollection : TypedCollection<CalendarDay>
	{
	}
}
