using System.Collections.Generic;
using System;
namespace TormeVex
{
    /// <summary>A task as a workflow template places it: group, step, start day, length and buffer.</summary>
    public class WorkflowTask : Task
    {
        /// <summary>A quote task's status as the server stores it (the values of QuoteTaskStatuses).</summary>
        public enum TaskStatus
        {
            Pending = QuoteTaskStatuses.Active,
            Overdue = QuoteTaskStatuses.Overdue
        }

        /// <summary>The IDs of the tasks that follow this one, and of those it follows.</summary>
        public List<int> ChildTasks { get; } = new List<int>();
        public List<int> ParentTasks { get; } = new List<int>();

        public WorkflowTask()
        {
        }

        /// <summary>Places the task definition in a workflow; placement starts at day 0, one day long.</summary>
        public WorkflowTask(Task task)
        {
            TaskID = task.TaskID;
            Name = task.Name;
            Type = task.Type;
            Description = task.Description;
            Message = task.Message;
            EmailGroup = task.EmailGroup;
            Length = 1;
        }

        public int WorkflowID { get; set; }
        public int GroupID { get; set; }
        public int Step { get; set; }
        public int StartDay { get; set; }
        public int Length { get; set; }
        public int BufferDays { get; set; }
        public int Row { get; set; }
        public string Notes { get; set; }
        public bool Required { get; set; }
    }
}
