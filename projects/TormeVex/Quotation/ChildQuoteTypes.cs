namespace TormeVex.Quotation
{
    /// <summary>How a quote came from its parent.</summary>
    public enum ChildQuoteTypes
    {
        Returns,
        PC,
        CreditMemo,
        OPTION_QUOTE,

        Copy,
        Revision,
        Warranty,
        Child
    }
}
