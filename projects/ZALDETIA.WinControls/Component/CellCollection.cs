// Missing from the first commit: a typed list of Cell, written from its callers.
namespace ZALDETIA.WinControls.Component
{
	public class CellCollection : Data.TypedCollection<Cell>
	{
	}
}
