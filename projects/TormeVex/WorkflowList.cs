/*
 * A plain typed list of Workflow templates that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class WorkflowList : List<Workflow>
    {
    }
}
