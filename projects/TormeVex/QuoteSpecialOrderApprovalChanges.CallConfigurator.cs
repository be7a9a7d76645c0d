namespace TormeVex
{
    /// <summary>What a configurator call does to the quote's special order approval.</summary>
    public enum QuoteSpecialOrderApprovalChanges
    {
        None,
        SetToTrue,
        SetToFalse,
    }
}
