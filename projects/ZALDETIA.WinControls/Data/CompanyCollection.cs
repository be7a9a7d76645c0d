// Missing from the first commit: a typed list of Company, written from its callers.
namespace ZALDETIA.WinControls.Data
{
	public class CompanyCollection : TypedCollection<Company>
	{
	}
}
