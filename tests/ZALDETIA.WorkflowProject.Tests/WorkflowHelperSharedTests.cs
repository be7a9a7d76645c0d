/*
 * Checks the static scheduling rules in WorkflowHelperShared, and the deadline rule of the task
 * list, against small workflows put together with Build. Day numbers count from each workflow's
 * start date. Each test sets statuses, links and sometimes deadlines by hand, runs one call, and
 * then compares the days, dates, statuses or notes that result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using Xunit;
using ZALDETIA.HelperClasses;

namespace ZALDETIA.WorkflowProject.Tests
{
    /// <summary>The scheduling and status rules of the workflow engine.</summary>
    public class WorkflowHelperSharedTests
    {
        private static readonly DateTime Today = DateTime.Today;

        [Fact]
        public void CalculateDeadline_IsTheDayBeforeTheEarliestFollowingTaskButNeverBeforeItsEnd()
        {
            // A 30-day workflow, so its last day is day 29.
            QuoteWFInfo info = Build.Info(Today, 30);
            // Parent spans days 2 to 4 and is followed by tasks starting on days 20 and 18; its
            // deadline is expected to be 17, the day before the earlier of the two.
            QuoteTask parent = Build.Task(info, 1, Today.AddDays(2), 3, QuoteTaskStatuses.Active);
            Build.Link(info, parent, Build.Task(info, 2, Today.AddDays(20), 1, QuoteTaskStatuses.Inactive));
            Build.Link(info, parent, Build.Task(info, 3, Today.AddDays(18), 1, QuoteTaskStatuses.Inactive));
            // Last has no followers and ends on day 26, so its deadline is expected to stretch to
            // day 29, the workflow's last day.
            QuoteTask last = Build.Task(info, 4, Today.AddDays(25), 2, QuoteTaskStatuses.Active);
            // TooLong runs from day 27 to day 31, past day 29, so its deadline is expected to stay
            // at its own end, 31.
            QuoteTask tooLong = Build.Task(info, 5, Today.AddDays(27), 5, QuoteTaskStatuses.Active);
            // A DNP task is expected to keep the deadline set by hand, 4.
            QuoteTask blocked = Build.Task(info, 6, Today, 1, QuoteTaskStatuses.DNP);
            blocked.DeadlineDay = 4;

            foreach (QuoteTask task in info.Tasks)
                info.Tasks.CalculateDeadline(task, 30);

            Assert.Equal(new[] { 17, 29, 31, 4 }, new[] { parent.DeadlineDay, last.DeadlineDay, tooLong.DeadlineDay, blocked.DeadlineDay });
        }

        [Fact]
        public void UpdateQuoteWorkflow_TasksStartOnAvailableDaysAndOnlyUnfinishedTasksHoldOthersBack()
        {
            QuoteWFInfo info = Build.Info(Today, 3);
            // Done would cover days 0 to 4, but because it is completed it is not expected to push
            // Next back.
            QuoteTask done = Build.Task(info, 1, Today, 5, QuoteTaskStatuses.Completed);
            QuoteTask next = Build.Task(info, 2, Today.AddDays(1), 2, QuoteTaskStatuses.Active);
            QuoteTask waiting = Build.Task(info, 3, Today, 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, done, next);
            // A same-day link lets Waiting start on the day Next ends instead of the day after.
            Build.Link(info, next, waiting, sameDay: true);

            WorkflowHelperShared.UpdateQuoteWorkflow(info, new List<DateTime> { Today.AddDays(1), Today.AddDays(3) });

            // Day 1 is unavailable, so Next works days 2 and 4 around day 3; Waiting may start the day Next ends.
            Assert.Equal(new object[] { Today.AddDays(2), 2, 1, 4 }, new object[] { next.StartDate, next.StartDay, next.UnavailableDays, next.EndDay });
            Assert.Equal(Today.AddDays(4), waiting.StartDate);
            // Next ends on day 4, so the 3-day workflow is expected to grow to 5 days, covering
            // days 0 to 4.
            Assert.Equal(5, info.TotalDays);
            // A completed task is expected to keep its start date.
            Assert.Equal(Today, done.StartDate);
        }

        [Fact]
        public void CheckTaskStatuses_FollowsLinksAndDeadlines()
        {
            // The workflow started ten days ago, so today is day 10.
            QuoteWFInfo info = Build.Info(Today.AddDays(-10), 20);
            QuoteTask open = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            QuoteTask early = Build.Task(info, 2, Today, 1, QuoteTaskStatuses.Active);
            // Early follows Open, which is still active, so Early is expected to fall back to
            // Inactive.
            Build.Link(info, open, early);
            // Late started on day 7 with its deadline on day 8, which has already passed, so it is
            // expected to turn Overdue.
            QuoteTask late = Build.Task(info, 3, Today.AddDays(-3), 1, QuoteTaskStatuses.InProgress);
            late.DeadlineDay = late.StartDay + 1;
            QuoteTask completed = Build.Task(info, 4, Today, 1, QuoteTaskStatuses.Completed);
            QuoteTask dismissed = Build.Task(info, 5, Today, 1, QuoteTaskStatuses.Dismissed);
            QuoteTask afterCompleted = Build.Task(info, 6, Today, 1, QuoteTaskStatuses.Inactive);
            QuoteTask afterDismissed = Build.Task(info, 7, Today, 1, QuoteTaskStatuses.Inactive);
            // These are OnDismissed links: a completed parent is expected to skip its child, and a
            // dismissed parent to activate its child.
            Build.Link(info, completed, afterCompleted, WorkflowLinkTypes.OnDismissed);
            Build.Link(info, dismissed, afterDismissed, WorkflowLinkTypes.OnDismissed);
            open.DeadlineDay = early.DeadlineDay = open.StartDay;

            // Only the tasks in this list are asserted; the other tasks serve as their parents.
            WorkflowHelperShared.CheckTaskStatuses(info, new QuoteTaskList { early, late, afterCompleted, afterDismissed });

            Assert.Equal(new[] { QuoteTaskStatuses.Inactive, QuoteTaskStatuses.Overdue, QuoteTaskStatuses.Skipped, QuoteTaskStatuses.Active },
                new[] { early.Status, late.Status, afterCompleted.Status, afterDismissed.Status });
        }

        [Fact]
        public void GetTriggeredNotifications_PushOnlyUnfinishedTasksThatWouldStartBeforeTheMovedTaskEnds()
        {
            QuoteWFInfo info = Build.Info(Today, 20);
            QuoteTask moved = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            QuoteTask nextDay = Build.Task(info, 2, Today.AddDays(1), 1, QuoteTaskStatuses.Inactive);
            QuoteTask sameDay = Build.Task(info, 3, Today.AddDays(1), 1, QuoteTaskStatuses.Inactive);
            QuoteTask later = Build.Task(info, 4, Today.AddDays(10), 1, QuoteTaskStatuses.Inactive);
            QuoteTask finished = Build.Task(info, 5, Today, 1, QuoteTaskStatuses.Completed);
            QuoteTask chained = Build.Task(info, 6, Today.AddDays(3), 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, moved, nextDay);
            Build.Link(info, moved, sameDay, sameDay: true);
            Build.Link(info, moved, later);
            Build.Link(info, moved, finished);
            Build.Link(info, nextDay, chained);
            // Moves the one-day task Moved from today to day 2, so it now ends on day 2.
            Notification note = new Notification(info.QuoteID, info.QuoteNumber, moved, moved.Name, NotificationActions.Move, Today, Today.AddDays(2));

            // An empty list means no unavailable day affects the pushes.
            NotificationList triggered = WorkflowHelperShared.GetTriggeredNotifications(info, note, new List<DateTime>());

            // NextDay, on day 1, is pushed to day 3, the day after Moved ends, and SameDay to day
            // 2. Later, on day 10, already starts after Moved ends, and Finished is completed, so
            // neither is expected.
            Assert.Equal(new[] { nextDay, sameDay }, triggered.Select(n => n.Task).ToArray());
            Assert.Equal(new[] { Today.AddDays(3), Today.AddDays(2) }, triggered.Select(n => n.TargetDate).ToArray());
            // The push of NextDay to day 3 carries its own nested note, which moves Chained on
            // from day 3 to day 4.
            Notification pushedOn = triggered[0].NotificationList.Single();
            Assert.Equal(new object[] { chained, Today.AddDays(3), Today.AddDays(4) }, new object[] { pushedOn.Task, pushedOn.OldDate, pushedOn.TargetDate });
            Assert.Empty(triggered[1].NotificationList);
        }
    }
}
