namespace TormeVex
{
    /// <summary>A link in a quote's workflow: the child task follows the parent task.</summary>
    public partial class QuoteWFLink
    {
        public QuoteTask ParentTask { get; set; }
        public QuoteTask ChildTask { get; set; }
        public WorkflowLinkTypes Type { get; set; }
        /// <summary>Whether the child may start on the day the parent ends.</summary>
        public bool SameDayAllowed { get; set; }
        public bool IsAdHoc { get; set; }
    }
}
