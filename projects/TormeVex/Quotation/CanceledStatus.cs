namespace TormeVex.Quotation
{
    /// <summary>Whether a line item is still on the order.</summary>
    public enum CanceledStatus
    {
        Line,
        None,

        Active,
        Canceled,
    }
}
