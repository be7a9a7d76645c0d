namespace TormeVex.Quotation
{
    /// <summary>How a quote came from its parent.</summary>
    public enum ChildQuoteTypes
    {
        Copy,
        Revision,
        Warranty,
        Child,
        Returns,
        PC,
        CreditMemo,
        OPTION_QUOTE,
        FieldService,
        Service,
        ServiceOrder,
        ServiceOrderWithOpenQuantities,
        Rush,
        None,
        Template,
    }
}
