/*
 * Pairs a work order with a shipment ship date; both stay unset (MinValue and null) until
 * assigned.
 */
using System;
using TormeVex.Scheduling;

namespace ZALDETIA.View
{
  public class WorkorderConfirmationInformation
  {
    public DateTime ShipmentShipDate { get; set; }
    public WorkOrder WorkOrder { get; set; }

    public WorkorderConfirmationInformation()
    {
      ShipmentShipDate = DateTime.MinValue;
      WorkOrder = null;
    }
  }
}
