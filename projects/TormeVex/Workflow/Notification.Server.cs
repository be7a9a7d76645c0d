using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class Notification
    {
        /// <summary>Points Task, and those of the notifications it triggers, at the quote's task with the affected task's ID (null when none has it).</summary>
        public void UpdateTaskReferences(QuoteTaskList tasks)
        {
            Task = tasks.Find(t => t.TaskID == AffectedTaskID);
            foreach (Notification triggered in NotificationList)
                triggered.UpdateTaskReferences(tasks);
        }

        private int m_iAffectedTaskID;

        /// <summary>The TaskID of the notification's task; the stored one while it has none.</summary>
        public int AffectedTaskID
        {
            get { return Task != null ? Task.TaskID : m_iAffectedTaskID; }
            set { m_iAffectedTaskID = value; }
        }

        /// <summary>The TaskID of the task of the notification that triggered this one (set as UnbuildTree flattens them).</summary>
        public int TriggeringTaskID { get; set; }
        public Guid ParentID { get; set; }
        public int UnavailableDays { get; set; }
    }
}
