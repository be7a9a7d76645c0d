/*
 * A plain typed list of WorkflowStatus that adds no members to List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class WorkflowStatusList : List<WorkflowStatus>
    {
    }
}
