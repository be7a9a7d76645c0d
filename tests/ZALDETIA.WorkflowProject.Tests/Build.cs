/*
 * Builds test data for the workflow tests: task templates, quotes with or without one line item,
 * and quote workflow headers. It also adds tasks to a header, with StartDay counted from the
 * header's start, and adds links, recording each one both in the header's link list and in the
 * tasks' parent and child ID lists.
 */
using System;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.WorkflowProject.Tests
{
    /// <summary>Workflow templates, quotes and quote workflows for the tests.</summary>
    internal static class Build
    {
        public static WorkflowTask Template(int id, string name, int startDay, int length, TaskTypes type = TaskTypes.Basic)
        {
            return new WorkflowTask(new Task { TaskID = id, Name = name, Type = type }) { StartDay = startDay, Length = length };
        }

        public static clsQuotation Quote(bool withLine)
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), QuoteNumber = "Q-1", ClientID = Guid.NewGuid() };
            if (withLine)
            {
                clsLineItemMaster master = new clsLineItemMaster { Number = 3 };
                master.LineItems.Add(new clsLineItem());
                quote.LineItemMasters.Add(master);
            }
            return quote;
        }

        public static QuoteWFInfo Info(DateTime start, int totalDays)
        {
            return new QuoteWFInfo { QuoteID = Guid.NewGuid(), QuoteNumber = "Q-9", WorkflowID = 1, StartDate = start, TotalDays = totalDays };
        }

        public static QuoteTask Task(QuoteWFInfo info, int id, DateTime start, int length, QuoteTaskStatuses status)
        {
            // StartDay is whole days from the workflow start: a task starting two days after it
            // gets 2.
            QuoteTask task = new QuoteTask { QuoteID = info.QuoteID, TaskID = id, Name = "T" + id, StartDate = start, StartDay = (start - info.StartDate).Days, Length = length, Status = status };
            info.Tasks.Add(task);
            return task;
        }

        /// <summary>
        /// Records the link and both tasks' IDs, so code that reads either the links or the ID
        /// lists sees the same graph. By default the link is Always and does not allow a same-day
        /// start.
        /// </summary>
        public static void Link(QuoteWFInfo info, QuoteTask parent, QuoteTask child, WorkflowLinkTypes type = WorkflowLinkTypes.Always, bool sameDay = false)
        {
            info.TaskLinks.Add(new QuoteWFLink { ParentTask = parent, ChildTask = child, Type = type, SameDayAllowed = sameDay });
            parent.ChildTasks.Add(child.TaskID);
            child.ParentTasks.Add(parent.TaskID);
        }
    }
}
