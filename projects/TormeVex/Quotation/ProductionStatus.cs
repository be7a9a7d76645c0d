namespace TormeVex.Quotation
{
    /// <summary>The production state of a line item; stored as an int.</summary>
    public enum ProductionStatus
    {
        Unscheduled = 0,
        Pending,
        InProcess
    }
}
