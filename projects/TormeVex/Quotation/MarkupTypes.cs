namespace TormeVex.Quotation
{
    /// <summary>How a quote's customer prices come from its dealer prices: a markup on cost, or a margin of the price.</summary>
    public enum MarkupTypes
    {
        StandardCost,
        None,

        Markup = 0,
        Margin
    }
}
