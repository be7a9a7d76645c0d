using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The tasks of a workflow template.</summary>
    public class WorkflowTaskList : List<WorkflowTask>
    {
    }
}
