namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>Asks the scan form to take the keyboard focus back to its scan box.</summary>
    public delegate void OnGrabFocusHandler();

    /// <summary>Asks the receiving form to close the purchase order with its variances.</summary>
    public delegate void OnClosePOHandler();
}

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Which screen opened the work order status form.</summary>
    public enum FormFrom
    {
        adFormUpdateWorkOrderStatus,
        adFormScanLabelReport,
        adFormCompleteWorkOrder
    }
}
