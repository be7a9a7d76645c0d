using System;
using System.Collections.Generic;
using TormeVex.Quotation;

namespace TormeVex
{
    /// <summary>
    /// A quote's workflow: the workflow it runs, its start and length in days, its tasks and their
    /// links, the notifications waiting on it and the history entries not yet saved.
    /// </summary>
    public partial class QuoteWFInfo
    {
        public QuoteTaskList TasksToDelete { get; set; } = new QuoteTaskList();
        public List<int> GroupIDs { get; set; } = new List<int>();

        /// <summary>
        /// Points each link's tasks at the quote's task objects with the same IDs. A link loaded from the
        /// server holds only its tasks' row IDs (Instance): it is joined to those tasks, and each task
        /// records the other's TaskID, as a link made in the program is.
        /// </summary>
        public void UpdateLinks()
        {
            foreach (QuoteWFLink link in TaskLinks)
            {
                if (link.ParentTask == null && link.ChildTask == null)
                {
                    link.ParentTask = Tasks.GetTaskByInstance(link.ParentID);
                    link.ChildTask = Tasks.GetTaskByInstance(link.ChildID);
                    link.ParentTask.ChildTasks.Add(link.ChildTask.TaskID);
                    link.ChildTask.ParentTasks.Add(link.ParentTask.TaskID);
                }
                if (link.ParentTask != null)
                    link.ParentTask = Tasks.Find(t => t.TaskID == link.ParentTask.TaskID) ?? link.ParentTask;
                if (link.ChildTask != null)
                    link.ChildTask = Tasks.Find(t => t.TaskID == link.ChildTask.TaskID) ?? link.ChildTask;
            }
        }

        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; }
        /// <summary>The quote's client, whose licence holds the unavailable dates.</summary>
        public Guid Client { get; set; }
        public int Segment { get; set; }
        public int OrderType { get; set; }
        /// <summary>0 until a workflow is set up for the quote.</summary>
        public int WorkflowID { get; set; }
        public Guid OriginalUser { get; set; }
        public DateTime StartDate { get; set; }
        public int TotalDays { get; set; }
        public bool WorkflowCompleted { get; set; }

        /// <summary>The workflow's last day, day TotalDays - 1.</summary>
        public DateTime CompletionDate
        {
            get { return StartDate.AddDays(TotalDays - 1); }
        }

        public QuoteTaskList Tasks { get; set; } = new QuoteTaskList();
        public QuoteWFLinkList TaskLinks { get; set; } = new QuoteWFLinkList();
        public NotificationList Notifications { get; set; } = new NotificationList();
        public List<HistoryEntry> HistoryEntries { get; } = new List<HistoryEntry>();
    }
}
