/*
 * Repeats how a stored workflow is rebuilt on loading and then runs it through WorkflowHelper.
 * Links restored from row IDs must join their tasks, so completing one task activates the next and
 * the link can still be found by those IDs. Notifications are flattened, rebuilt from reversed
 * rows and pointed at the tasks, and must come back as the same tree. Completing the top
 * notification then moves all three tasks.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.HelperClasses;
using ZALDETIA.User;

namespace ZALDETIA.WorkflowProject.Tests
{
    /// <summary>A workflow as ZALDETIA.RemoteDataAccessSQL's server data access stores and loads it, then run by the engine.</summary>
    public class LoadedWorkflowTests
    {
        /// <summary>
        /// Set once when the class is initialized; every date in these tests is relative to it.
        /// </summary>
        private static readonly DateTime Today = DateTime.Today;

        private static WorkflowHelper Helper()
        {
            Server server = new Server();
            // One Server object serves as both the data access and the remote SQL access, and the
            // user gets a fresh ID.
            return new WorkflowHelper(new clsApplicationObject { User = new clsUser { UserID = Guid.NewGuid() }, DataAccess = server, RemoteDataAccessSQL = server }, null);
        }

        [Fact]
        public void LoadedLinks_JoinTheirTasksByRowIDSoCompletingOneStartsTheNextAndTheSaveFindsThem()
        {
            QuoteWFInfo info = Build.Info(Today, 5);
            QuoteTask measure = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            QuoteTask build = Build.Task(info, 2, Today.AddDays(2), 1, QuoteTaskStatuses.Inactive);
            // Instance is the task's row ID, which the link's ParentID and ChildID refer to.
            measure.Instance = 11;
            build.Instance = 12;
            // GetQuoteTaskLinksForQuote fills only the tasks' row IDs; the load then runs UpdateLinks.
            QuoteWFLink link = new QuoteWFLink { ParentID = 11, ChildID = 12, Type = WorkflowLinkTypes.Always };
            info.TaskLinks.Add(link);
            // UpdateLinks is expected to resolve rows 11 and 12 into the link's parent and child
            // tasks.
            info.UpdateLinks();

            // For a one-day task starting on day 0 of a five-day workflow, the test expects
            // deadline day 1.
            info.Tasks.CalculateDeadline(measure, info.TotalDays);
            Assert.Equal(1, measure.DeadlineDay);
            Assert.True(Helper().CompleteTask(info, measure, false).Success);
            Assert.Equal(QuoteTaskStatuses.Active, build.Status);
            // SaveQuoteTaskLinks matches each stored row by its ParentTaskID and ChildTaskID, the row IDs.
            Assert.Same(link, info.TaskLinks.GetLink(11, 12));
        }

        [Fact]
        public void SavedNotifications_ComeBackUnderTheOnesThatTriggeredThemOnTheirTasks()
        {
            QuoteWFInfo info = Build.Info(Today, 10);
            QuoteTask a = Build.Task(info, 1, Today, 2, QuoteTaskStatuses.Active);
            QuoteTask b = Build.Task(info, 2, Today.AddDays(2), 1, QuoteTaskStatuses.Inactive);
            QuoteTask c = Build.Task(info, 3, Today.AddDays(3), 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, a, b);
            Build.Link(info, b, c);
            // Moves task a from today to three days on. The notifications this triggers for b and
            // c go under it, and an empty list of dates is passed.
            Notification move = new Notification(info.QuoteID, info.QuoteNumber, a, a.Name, NotificationActions.Move, Today, Today.AddDays(3));
            move.NotificationList.AddRange(WorkflowHelperShared.GetTriggeredNotifications(info, move, new List<DateTime>()));
            info.Notifications.Add(move);

            // SaveQuoteNotifications flattens the tree and writes a row per notification; GetNotificationsForQuote
            // reads the rows back, builds the tree, and GetQuoteWFInfo points them at the loaded tasks.
            NotificationList saved = new NotificationList();
            saved.AddRange(info.Notifications);
            saved.UnbuildTree();
            NotificationList loaded = new NotificationList(Guid.Empty);
            // Copies only the stored fields into new notifications, reversed so that children come
            // before their parents and BuildTree cannot rely on row order.
            loaded.AddRange(saved.Select(n => new Notification { NotificationID = n.NotificationID, ParentID = n.ParentID, AffectedTaskID = n.AffectedTaskID, TriggeringTaskID = n.TriggeringTaskID, Action = n.Action, TargetDate = n.TargetDate }).Reverse());
            loaded.BuildTree();
            foreach (Notification n in loaded)
                n.UpdateTaskReferences(info.Tasks);

            Notification top = loaded.Single(), second = top.NotificationList.Single(), third = second.NotificationList.Single();
            // Each level's TriggeringTaskID is the task one level up: 1 for b and 2 for c.
            Assert.Equal(new object[] { a, b, 1, c, 2 }, new object[] { top.Task, second.Task, second.TriggeringTaskID, third.Task, third.TriggeringTaskID });
            info.Notifications = loaded;
            Helper().DoCompleteNotification(info, top);
            // a moves to day 3 and lasts two days, so b starts on day 5; b lasts one day, so c
            // starts on day 6.
            Assert.Equal(new[] { Today.AddDays(3), Today.AddDays(5), Today.AddDays(6) }, new[] { a.StartDate, b.StartDate, c.StartDate });
        }
    }
}
