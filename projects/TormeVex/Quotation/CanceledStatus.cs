namespace TormeVex.Quotation
{
    /// <summary>Whether a line item is still on the order.</summary>
    public enum CanceledStatus
    {
        Active,
        Canceled,
        Line,
        None,
        Cancelled = Canceled,
        NotCanceled = Active
    }
}
