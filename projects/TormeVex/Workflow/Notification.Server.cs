using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class Notification
    {
        /// <summary>Points Task at the quote's task with the affected task's ID (null when none has it).</summary>
        public void UpdateTaskReferences(QuoteTaskList tasks)
        {
            Task = tasks.Find(t => t.TaskID == AffectedTaskID);
        }

        public int AffectedTaskID { get; set; }
        public int TriggeringTaskID { get; set; }
        public Guid ParentID { get; set; }
        public int UnavailableDays { get; set; }
    }
}
