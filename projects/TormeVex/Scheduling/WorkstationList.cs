using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>The workstations (work centre steps) of a schedule or route.</summary>
    public class WorkstationList : List<Workstation>
    {
        public WorkstationList CloneMe()
        {
            WorkstationList clone = new WorkstationList();
            clone.AddRange(this);
            return clone;
        }
    }
}
