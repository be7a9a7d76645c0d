namespace TormeVex.Quotation
{
    /// <summary>A line's touch quote data under the name the configurator, the test harness and the server data access give it: the same thing as TouchQuoteLineItemMasterInformation.</summary>
    public class TouchQuoteLineItemMasterData : TouchQuoteLineItemMasterInformation
    {
    }
}
