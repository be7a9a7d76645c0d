using System;

namespace TormeVex
{
    /// <summary>
    /// A workflow task on a quote. Day fields count days from the workflow start; StartDate is the
    /// date of StartDay.
    /// </summary>
    public class QuoteTask
    {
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
        public int DeadlineDay { get; set; }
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
