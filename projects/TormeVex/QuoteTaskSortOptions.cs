namespace TormeVex
{
    /// <summary>
    /// The keys a workflow task list sorts by in memory; any other sort name is a Quotes column
    /// that the query orders by.
    /// </summary>
    public enum QuoteTaskSortOptions
    {
        Deadline,
        Priority,
        StartDay,
        QuoteNumber
    }
}
