using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The workflow groups.</summary>
    public class WorkflowGroupList : List<WorkflowGroup>
    {
        /// <summary>The group with this ID, or null. An int index is a GroupID, not a position.</summary>
        public new WorkflowGroup this[int groupID]
        {
            get { return Find(group => group.GroupID == groupID); }
        }
    }
}
