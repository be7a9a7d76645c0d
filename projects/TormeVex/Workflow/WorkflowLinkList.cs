using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The links of a workflow template.</summary>
    public class WorkflowLinkList : List<WorkflowLink>
    {
    }
}
