using System;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;

using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Different Shipment view that supported
	/// </summary>
	public enum ShipmentView
	{
		/// <summary>
		/// Values are explicit, so code that relies on these numbers must be changed with them.
		/// </summary>
		All = 0,
		OpenShipments = 1,
		ClosedShipments = 2,
		None = 3
	}
	/// <summary>
	/// Different Planned Shipment view
	/// </summary>
	public enum PlannedShipmentView
	{
		All = 0,
		PlannedShipments = 1,
		NotPlannedShipments = 2
	}

	/// <summary>
	/// Raised when the selected shipping method changes whether a trailer is needed
	/// </summary>
	public delegate void ShippingTrailerEventHandler(object sender, bool isNeeded, System.EventArgs e);


}
