using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>
    /// A workflow task on a quote. Day fields count days from the workflow start; StartDate is the
    /// date of StartDay.
    /// </summary>
    public class QuoteTask
    {
        public QuoteTask()
        {
        }

        /// <summary>The template task placed in the quote's workflow; it starts inactive.</summary>
        public QuoteTask(Guid quoteID, string quoteNumber, WorkflowTask task)
        {
            QuoteID = quoteID;
            QuoteNumber = quoteNumber;
            WorkflowID = task.WorkflowID;
            TaskID = task.TaskID;
            Name = task.Name;
            Type = task.Type;
            Description = task.Description;
            Message = task.Message;
            EmailGroup = task.EmailGroup;
            GroupID = task.GroupID;
            Step = task.Step;
            StartDay = task.StartDay;
            Length = task.Length;
            BufferDays = task.BufferDays;
            Row = task.Row;
            Notes = task.Notes;
            Required = task.Required;
            Status = QuoteTaskStatuses.Inactive;
        }

        /// <summary>The TaskIDs of the tasks this one follows.</summary>
        public List<int> ParentTasks { get; } = new List<int>();
        /// <summary>The TaskIDs of the tasks that follow this one.</summary>
        public List<int> ChildTasks { get; } = new List<int>();

        /// <summary>
        /// Whether changes it causes apply without showing them.
        /// </summary>
        public bool IsSilentProcess { get; set; }

        /// <summary>The inclusive last day: StartDay 10, Length 3 and 1 unavailable day give 13.</summary>
        public int EndDay
        {
            get { return StartDay + Length + UnavailableDays - 1; }
        }

        /// <summary>EndDay as a date, so a one-day task ends on its StartDate.</summary>
        public DateTime EndDate
        {
            get { return StartDate.AddDays(Length + UnavailableDays - 1); }
        }

        /// <summary>DeadlineDay as a date.</summary>
        public DateTime DeadlineDate
        {
            get { return StartDate.AddDays(DeadlineDay - StartDay); }
        }

        public Guid QuoteID { get; set; }
        public string QuoteNumber { get; set; }
        public string QuoteName { get; set; }
        public string ProjectName { get; set; }
        public string ClientName { get; set; }
        public string Brand { get; set; }
        public string Territory { get; set; }
        public int WorkflowID { get; set; }
        public int GroupID { get; set; }
        public int TaskID { get; set; }
        public int Instance { get; set; }
        public int Step { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string Notes { get; set; }
        public string Message { get; set; }
        public string Comments { get; set; }
        public TaskTypes Type { get; set; }
        public QuoteTaskStatuses Status { get; set; }
        public QuoteTaskPriorities Priority { get; set; }
        public int StartDay { get; set; }
        public int Length { get; set; }
        public int UnavailableDays { get; set; }
        public int BufferDays { get; set; }

        /// <summary>The last day the task may take, buffer days included: the server keeps it as BufferDays (PrineDex's quote task).</summary>
        public int DeadlineDay
        {
            get { return EndDay + BufferDays; }
            set { BufferDays = value - EndDay; }
        }
        public int Row { get; set; }
        public bool Required { get; set; }
        public bool EmailGroup { get; set; }
        public bool IsAdHoc { get; set; }
        public float PercentComplete { get; set; }
        public Guid LineItemID { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime CompletedDate { get; set; }
        public DateTime SubmissionDate { get; set; }
        public DateTime OriginalSubmissionDate { get; set; }
    }
}
