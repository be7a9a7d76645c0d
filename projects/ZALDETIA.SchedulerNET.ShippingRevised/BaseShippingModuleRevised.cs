using System;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// Specifies the configuration for the planned shippin g view.
    /// </summary>
    public enum PlannedShipmentView
    {
        /// <summary>
        /// The All
        /// </summary>
        All,
        /// <summary>
        /// The planned shipments
        /// </summary>
        PlannedShipments,
        /// <summary>
        /// The not planned shipments
        /// </summary>
        NotPlannedShipments
    }

    /// <summary>
    /// Enum ShipmentView
    /// </summary>
    public enum ShipmentView
    {
        /// <summary>
        /// The All
        /// </summary>
        All,
        /// <summary>
        /// The open shipments
        /// </summary>
        OpenShipments,
        /// <summary>
        /// The closed shipments
        /// </summary>
        ClosedShipments,
        /// <summary>
        /// The none
        /// </summary>
        None
    }

    /// <summary>
    /// Delegate ShippingTrailerEventHandler 
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="isNeeded">if set to <c>true</c> [is needed].</param>
    /// <param name="e">The e.</param>
    public delegate void ShippingTrailerEventHandler(object sender, bool isNeeded, EventArgs e);
}
