using System;

namespace TormeVex
{
    /// <summary>
    /// A change to a workflow task (its action, from OldDate to TargetDate) and, in
    /// NotificationList, the changes it triggers on other tasks.
    /// </summary>
    public partial class Notification
    {
        public Notification()
        {
            NotificationID = Guid.NewGuid();
        }

        public Notification(Guid quoteID, string quoteNumber, QuoteTask task, string taskName, NotificationActions action, DateTime oldDate, DateTime targetDate)
            : this()
        {
            QuoteID = quoteID;
            QuoteNumber = quoteNumber;
            Task = task;
            TaskName = taskName;
            Action = action;
            OldDate = oldDate;
            TargetDate = targetDate;
        }

        public Guid NotificationID { get; set; }
        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; }
        public QuoteTask Task { get; set; }
        public string TaskName { get; set; }
        public NotificationActions Action { get; set; }
        public DateTime OldDate { get; set; }
        public DateTime TargetDate { get; set; }

        /// <summary>The notifications this one triggers.</summary>
        public NotificationList NotificationList { get; set; } = new NotificationList();
    }
}
