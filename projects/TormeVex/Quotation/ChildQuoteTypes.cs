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
        // ZALDETIA.CallOldParadigm takes a service order as ServiceOrder and, re-pricing its line on the latest PK, as Service:
        // one type (the other values keep theirs; in this order Mono prints ServiceOrder).
        ServiceOrder = FieldService + 2,
        Service = FieldService + 2,
        ServiceOrderWithOpenQuantities,
        Rush,
        None,
        Template,
    }
}
