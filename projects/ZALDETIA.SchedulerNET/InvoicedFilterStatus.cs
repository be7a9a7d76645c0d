namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its caller (ComponentsSearchControl: the Invoiced? filter's
    /// Yes, No and All).</summary>
    public enum InvoicedFilterStatus
    {
        All = 0,
        Yes = 1,
        No = 2
    }
}
