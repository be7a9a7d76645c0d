using ZALDETIA.BaseControls;

namespace ZALDETIA.InventoryControl
{
	public partial class SetupInventory
	{
		private BaseControl baseControl1;
	}
}
