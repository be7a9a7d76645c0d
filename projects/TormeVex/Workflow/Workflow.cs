using System.Collections.Generic;
using System;
namespace TormeVex
{
    /// <summary>A workflow template: its tasks, the links between them and its length in days.</summary>
    public partial class Workflow
    {
        public List<int> GroupIDs { get; set; } = new List<int>();

        public int WorkflowID { get; set; }
        public string Name { get; set; }
        public int NumberOfDays { get; set; }
        public WorkflowTaskList Tasks { get; set; } = new WorkflowTaskList();
        public WorkflowLinkList TaskLinks { get; set; } = new WorkflowLinkList();
    }
}
