namespace TormeVex.Quotation
{
    /// <summary>The kind of entry written to a quote's history.</summary>
    public enum HistoryAction
    {
        General,
        ADD,
        CHANGE,
        WorkflowStarted,
        TaskAdded
    }
}
