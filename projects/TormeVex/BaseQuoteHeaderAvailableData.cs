namespace TormeVex
{
    /// <summary>The values that a quote header may offer for a client, as the data access reads them.</summary>
    public partial class BaseQuoteHeaderAvailableData
    {
    }
}
