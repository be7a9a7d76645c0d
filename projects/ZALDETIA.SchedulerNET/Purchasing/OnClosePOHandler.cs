namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (the receiving by line item: the part details raise it once a purchase order is closed with a variance, the receiving form scans the order again).</summary>
    public delegate void OnClosePOHandler();
}
