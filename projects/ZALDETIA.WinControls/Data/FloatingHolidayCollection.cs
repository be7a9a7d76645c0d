// Missing from the first commit: a typed list of FloatingHoliday, written from its callers.
namespace ZALDETIA.WinControls.Data
{
	public class FloatingHolidayCollection : TypedCollection<FloatingHoliday>
	{
	}
}
