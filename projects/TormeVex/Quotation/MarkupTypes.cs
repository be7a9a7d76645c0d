namespace TormeVex.Quotation
{
    /// <summary>How a quote's customer prices come from its dealer prices: a markup on cost, or a margin of the price.</summary>
    public enum MarkupTypes
    {
        Markup = 0,
        Margin,
        StandardCost,
        None,
        Customer,
        Discount,
    }
}
