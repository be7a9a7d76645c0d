namespace TormeVex
{
    /// <summary>A link of a workflow template: the child task follows the parent task.</summary>
    public class WorkflowLink
    {
        public int ParentID { get; set; }
        public int ChildID { get; set; }
        public WorkflowLinkTypes Type { get; set; }
        public bool SameDayAllowed { get; set; }
    }
}
