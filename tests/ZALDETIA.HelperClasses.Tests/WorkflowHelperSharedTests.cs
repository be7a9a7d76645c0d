using System;
using System.Collections.Generic;
using TormeVex;
using Xunit;

namespace ZALDETIA.HelperClasses.Tests
{
    public class WorkflowHelperSharedTests
    {
        /// <summary>
        /// A task listed before the task it follows still starts after that task's end, when only
        /// the unavailable days in the earlier task's span move its end.
        /// </summary>
        [Fact]
        public void UpdateQuoteWorkflow_ATaskListedFirstWaitsForTheEndOfTheTaskItFollows()
        {
            DateTime today = DateTime.Today;
            QuoteWFInfo info = new QuoteWFInfo { QuoteID = Guid.NewGuid(), StartDate = today, TotalDays = 10 };
            QuoteTask child = new QuoteTask { TaskID = 2, StartDate = today.AddDays(2), StartDay = 2, Length = 1, Status = QuoteTaskStatuses.Inactive };
            QuoteTask parent = new QuoteTask { TaskID = 1, StartDate = today, StartDay = 0, Length = 2, Status = QuoteTaskStatuses.Active };
            info.Tasks.Add(child);
            info.Tasks.Add(parent);
            info.TaskLinks.Add(new QuoteWFLink { ParentTask = parent, ChildTask = child, Type = WorkflowLinkTypes.Always });
            parent.ChildTasks.Add(child.TaskID);
            child.ParentTasks.Add(parent.TaskID);

            // Day 1 is unavailable, so the parent works days 0 and 2 and the child starts on day 3.
            WorkflowHelperShared.UpdateQuoteWorkflow(info, new List<DateTime> { today.AddDays(1) });

            Assert.Equal(today.AddDays(2), parent.EndDate);
            Assert.Equal(today.AddDays(3), child.StartDate);
        }
    }
}
