/*
 * A plain typed list of WorkflowInfo that adds no members to List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class WorkflowInfoList : List<WorkflowInfo>
    {
    }
}
