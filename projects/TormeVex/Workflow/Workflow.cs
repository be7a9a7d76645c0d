namespace TormeVex
{
    /// <summary>A workflow template: its tasks, the links between them and its length in days.</summary>
    public partial class Workflow
    {
        public int WorkflowID { get; set; }
        public string Name { get; set; }
        public int NumberOfDays { get; set; }
        public WorkflowTaskList Tasks { get; set; } = new WorkflowTaskList();
        public WorkflowLinkList TaskLinks { get; set; } = new WorkflowLinkList();
    }
}
