// Missing from the first commit: a typed list of Department, written from its callers.
namespace ZALDETIA.WinControls.Data
{
	public class DepartmentCollection : TypedCollection<Department>
	{
	}
}
