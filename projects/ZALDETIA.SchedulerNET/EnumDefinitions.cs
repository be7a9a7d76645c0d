/*
 * Declares three int-backed enums, each giving some members same-valued aliases, so both names
 * compare equal.
 */
namespace ZALDETIA.SchedulerNET
{
    public enum NegativeQtyInventoryAdjustmentAlertType
    {
        None = 0,
        SoftStop = 1,
        HardStop = 2,
        NoAlert = None,
        BlockOperation = HardStop,
    }

	public enum ScanAssemblyToShipmentLoadChildDefaultValues : int
	{
		Checked = 0,
		Unchecked = 1,
		/// <summary>
		/// Zero makes Checked, also named LoadChildren, the value of an unset field.
		/// </summary>
		LoadChildren = Checked,
		DoNotLoadChildren = Unchecked,
	}

	public enum ScanAssemblyToShipmentLoadChildAssembliesVisibilityValues : int
	{
		Visible = 0,
		Locked = 1,
		Hidden = 2,
		SelectedCheckable = Visible,
		AlwaysUncheckable = Locked,
		AlwaysHidden = Hidden,
	}
		
}
