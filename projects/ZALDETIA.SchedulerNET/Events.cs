/*
 * Declares handler signatures for shipping notifications and main-title updates; every delegate
 * returns void, so handlers report nothing back.
 */
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    // Shipping
    public delegate void ShippingEventHandler();
    public delegate void ShippingEventHandler2( string newValue );
    public delegate void ShippingEventHandler3( WorkOrderList workOrders );
    public delegate void ShippingEventHandler4( Shipment oShipment );
    public delegate void ShippingEventHandler5( WorkOrderGroupList oWorkOrderGroupList, int ShipmentID );
    /// <summary>
    /// Takes two sets of shipment ID, status and window count, the second set marked by a trailing
    /// 1.
    /// </summary>
    public delegate void ShippingEventHandler6( int ShipmentID, int eShipmentStatus, int WindowCount, int ShipmentID1, int eShipmentStatus1, int WindowCount1 );
    public delegate void UpdateMainTitleHandler( string sNewTitle );
}
