/*
 * Defines two shipment filter enumerations and a delegate whose handlers receive a sender, a
 * boolean flag and event arguments.
 */
using System;
using ZALDETIA.SchedulerNET.ShippingRevised.Properties;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
	public enum PlannedShipmentView
	{
		All = 0,
		PlannedShipments = 1,
		NotPlannedShipments = 2
	}

	public enum ShipmentView
	{
		/// <summary>
		/// Implicit numbering starts at zero, so All is the default value of an unassigned
		/// ShipmentView.
		/// </summary>
		All,
		OpenShipments,
		ClosedShipments,
		InTransitShipments,
		PartiallyDeliveredShipments,
		None
	}

	public delegate void ShippingTrailerEventHandler(object sender, bool isNeeded, EventArgs e);	
}
