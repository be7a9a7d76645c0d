// Missing from the first commit: a typed list of Branch, written from its callers.
namespace ZALDETIA.WinControls.Data
{
	public class BranchCollection : TypedCollection<Branch>
	{
	}
}
