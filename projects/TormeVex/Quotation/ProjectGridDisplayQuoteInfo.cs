/*
 * One quote's row in the project grid: its IDs and parent link, status, name and number, error and
 * flag marks, and order and invoice state. OtherDisplayValues has no setter and starts empty;
 * extra columns go in by ProjectTreeFieldType through AddNew, which replaces a field's earlier
 * value.
 */
using System;
using System.Collections.Generic;
namespace TormeVex.Quotation
{
    public partial class ProjectGridDisplayQuoteInfo
    {
        public ProjectTreeFieldValues OtherDisplayValues { get; } = new ProjectTreeFieldValues();

        /// <summary>
        /// Typed as Scheduling.ScheduledStatus, not this namespace's ManufacturingStatus enum of
        /// the same name.
        /// </summary>
        public Scheduling.ScheduledStatus ManufacturingStatus { get; set; }

        public Guid QuoteID { get; set; }
        public Guid ParentQuoteID { get; set; }
        public bool HasChildQuotes { get; set; }
        public QuoteStatus QuoteStatus { get; set; }
        public string QuoteName { get; set; }
        public string ProjectName { get; set; }
        public string QuoteNumber { get; set; }
        public QuoteErrors QuoteError { get; set; }
        public QuoteFlags QuoteFlag { get; set; }
        public bool ReadOnly { get; set; }
        public bool HasLinesThatHaveNotBeenOrdered { get; set; }
        public bool HasNoManufacturerLines { get; set; }
        public ChildQuoteTypes ChildType { get; set; }
        public bool IsInvoiced { get; set; }
        public DateTime EarliestLRD { get; set; }
        public bool AllLinesPastLRD { get; set; }
        public int WorkflowQueueStatus { get; set; }

    }
}
