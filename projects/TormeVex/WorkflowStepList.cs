/*
 * A plain typed list of WorkflowStep that adds no members to List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class WorkflowStepList : List<WorkflowStep>
    {
    }
}
