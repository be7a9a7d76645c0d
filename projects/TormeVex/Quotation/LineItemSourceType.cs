namespace TormeVex.Quotation
{
    /// <summary>Where a line came from; A2KCustomLine is a custom line with no quantity or lead time.</summary>
    public enum LineItemSourceType
    {
        Configured,
        A2KCustomLine
    }
}
