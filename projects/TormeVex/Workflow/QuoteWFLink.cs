namespace TormeVex
{
    /// <summary>A link in a quote's workflow: the child task follows the parent task.</summary>
    public class QuoteWFLink
    {
        public QuoteTask ParentTask { get; set; }
        public QuoteTask ChildTask { get; set; }
    }
}
