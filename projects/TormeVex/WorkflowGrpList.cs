/*
 * A plain typed list of WorkflowGrp that adds no members to List.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class WorkflowGrpList : List<WorkflowGrp>
    {
    }
}
