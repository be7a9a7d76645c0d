namespace TormeVex
{
    /// <summary>The priority of a workflow task on a quote, lowest first.</summary>
    public enum QuoteTaskPriorities
    {
        Low,
        Medium,
        High
    }
}
