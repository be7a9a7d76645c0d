/*
 * Drives WorkflowHelper as a screen would, through a clsApplicationObject wired to the in-memory
 * Server, and checks what it saves, moves, raises and shows. xUnit builds a new instance of the
 * class for each test, so every test starts with an empty Server and a fresh user. Tests that open
 * forms answer them through MessageBoxCloser.Answer. Its callback sets controls or picks a
 * DialogResult, and the tests read the list it returns as the titles of the dialogs shown. Day
 * numbers count from each workflow's start date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.WorkflowProject.Tests
{
    /// <summary>The workflow jobs as a screen runs them through WorkflowHelper.</summary>
    public class WorkflowHelperTests
    {
        private static readonly DateTime Today = DateTime.Today;
        private readonly Server m_oServer = new Server();
        private readonly clsApplicationObject m_oApp;

        /// <summary>
        /// The same Server is given as both data access routes, so whichever one the helper uses
        /// ends up in its collections.
        /// </summary>
        public WorkflowHelperTests()
        {
            m_oApp = new clsApplicationObject { User = new clsUser { UserID = Guid.NewGuid() }, DataAccess = m_oServer, RemoteDataAccessSQL = m_oServer,
                AppConfig = new ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration() };
        }

        private WorkflowHelper Helper()
        {
            return new WorkflowHelper(m_oApp, null);
        }

        [Fact]
        public void StartWorkflow_LaysTheTemplateOutAroundUnavailableDatesAndSavesIt()
        {
            // Measure covers template days 0 and 1 and Build covers day 2, in a 3-day workflow.
            m_oServer.Template = new Workflow { WorkflowID = 5, NumberOfDays = 3 };
            m_oServer.Template.Tasks.AddRange(new[] { Build.Template(1, "Measure", 0, 2), Build.Template(2, "Build", 2, 1) });
            m_oServer.Template.TaskLinks.Add(new WorkflowLink { ParentID = 1, ChildID = 2 });
            m_oServer.UnavailableDates.Add(Today.AddDays(1));
            clsQuotation quote = Build.Quote(false);

            // A null result marks success; a later test shows a non-null result when nothing fits.
            Assert.Null(Helper().StartWorkflow(quote, null));

            QuoteWFInfo info = m_oServer.Saved[quote.QuotationID];
            Assert.Same(info, quote.QuoteWFInfo);
            Assert.Equal(5, info.WorkflowID);
            QuoteTask measure = info.Tasks[1], build = info.Tasks[2];
            // Measure spans the unavailable day, so it ends on day 2 and Build follows on day 3.
            Assert.Equal(new object[] { QuoteTaskStatuses.Active, 1, Today.AddDays(2), 2 }, new object[] { measure.Status, measure.UnavailableDays, measure.EndDate, measure.DeadlineDay });
            Assert.Equal(new object[] { QuoteTaskStatuses.Inactive, Today.AddDays(3), 3 }, new object[] { build.Status, build.StartDate, build.StartDay });
            // Build on day 3 lengthens the 3-day template to 4 days.
            Assert.Equal(4, info.TotalDays);
            // Starting the workflow logs one history entry, made under the app's user.
            Assert.Equal(HistoryAction.WorkflowStarted, info.HistoryEntries.Single().HistoryAction);
            Assert.Equal(m_oApp.User.UserID, info.HistoryEntries.Single().UserID);
        }

        [Fact]
        public void StartWorkflow_SavesEachDeadlineAsTheBufferDaysPastTheTasksEnd()
        {
            // There are no unavailable days here, so Build stays on day 2 and the workflow's last
            // day is 4.
            m_oServer.Template = new Workflow { WorkflowID = 5, NumberOfDays = 5 };
            m_oServer.Template.Tasks.AddRange(new[] { Build.Template(1, "Measure", 0, 2), Build.Template(2, "Build", 2, 1) });
            m_oServer.Template.TaskLinks.Add(new WorkflowLink { ParentID = 1, ChildID = 2 });
            clsQuotation quote = Build.Quote(false);

            Assert.Null(Helper().StartWorkflow(quote, null));

            // Build, the last task, is due on the workflow's last day (4), two days past its end;
            // ZALDETIA.RemoteDataAccessSQL saves the deadline as those buffer days.
            QuoteTask build = m_oServer.Saved[quote.QuotationID].Tasks[2];
            Assert.Equal(new[] { 2, 4, 2 }, new[] { build.EndDay, build.DeadlineDay, build.BufferDays });
        }

        [Fact]
        public void StartWorkflow_WithoutAFittingWorkflow_SavesNothing()
        {
            clsQuotation quote = Build.Quote(false);
            // Template is still the default empty Workflow, so a non-null result is expected and
            // nothing is saved or attached to the quote.
            Assert.NotNull(Helper().StartWorkflow(quote, null));
            Assert.Empty(m_oServer.Saved);
            Assert.Null(quote.QuoteWFInfo);
        }

        [Fact]
        public void StartWorkflow_EngineeringStartsOnlyWhereThereAreLinesElseItIsCompletedAtOnce()
        {
            m_oServer.Template = new Workflow { WorkflowID = 5, NumberOfDays = 3 };
            m_oServer.Template.Tasks.AddRange(new[] { Build.Template(1, "Engineer", 0, 1, TaskTypes.Engineering), Build.Template(2, "Review", 1, 1) });
            m_oServer.Template.TaskLinks.Add(new WorkflowLink { ParentID = 1, ChildID = 2 });
            // One quote is built with lines and one without.
            clsQuotation withLines = Build.Quote(true), withoutLines = Build.Quote(false);

            Helper().StartWorkflow(withLines, null);
            Helper().StartWorkflow(withoutLines, null);

            QuoteWFInfo engineered = m_oServer.Saved[withLines.QuotationID];
            // With lines, the engineering task starts in progress and Review waits.
            Assert.Equal(QuoteTaskStatuses.InProgress, engineered.Tasks[1].Status);
            Assert.Equal(QuoteTaskStatuses.Inactive, engineered.Tasks[2].Status);
            QuoteWFInfo skipped = m_oServer.Saved[withoutLines.QuotationID];
            // Without lines, engineering counts as completed at once, so Review becomes active.
            Assert.Equal(QuoteTaskStatuses.Completed, skipped.Tasks[1].Status);
            Assert.Equal(QuoteTaskStatuses.Active, skipped.Tasks[2].Status);
        }

        [Fact]
        public void CheckQuoteLock_TheFirstUserHoldsTheQuoteUntilUnlocking()
        {
            Guid quoteID = Guid.NewGuid();
            WorkflowHelper ann = Helper();
            // Bob's app shares the same Server, so both helpers see one lock table.
            clsApplicationObject otherApp = new clsApplicationObject { User = new clsUser { UserID = Guid.NewGuid() }, DataAccess = m_oServer };
            WorkflowHelper bob = new WorkflowHelper(otherApp, null);
            // Needed because the holder's name is read from UserNames, and that lookup throws for
            // an unknown ID.
            m_oServer.UserNames[m_oApp.User.UserID] = "Ann";
            string userName = null;

            // False means the caller got or already holds the lock; true means someone else holds
            // it, and userName then names them.
            Assert.False(ann.CheckQuoteLock(quoteID, ref userName));
            Assert.True(bob.CheckQuoteLock(quoteID, ref userName));
            Assert.Equal("Ann", userName);
            ann.UnlockQuote(quoteID);
            // Once Ann releases the lock, Bob gets it.
            Assert.False(bob.CheckQuoteLock(quoteID, ref userName));
        }

        [Fact]
        public void CompleteCustomTask_MovesTheWorkflowOnAndTheLastTaskOrdersTheQuote()
        {
            QuoteWFInfo info = Build.Info(Today, 5);
            QuoteTask engineer = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.InProgress);
            engineer.Type = TaskTypes.Engineering;
            QuoteTask review = Build.Task(info, 2, Today.AddDays(1), 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, engineer, review, WorkflowLinkTypes.OnComplete);
            WorkflowHelper helper = Helper();
            List<WorkflowEventArgs> orders = new List<WorkflowEventArgs>();
            // Collects each OrderQuote event so the test can count them.
            helper.OrderQuote += (sender, args) => orders.Add(args);

            WorkflowEventArgs custom = new WorkflowEventArgs { QuoteInfo = info, QuoteTask = engineer };
            // Completing the in-progress engineering task through its event args sets both
            // completion flags, saves the same info object and activates Review over the
            // OnComplete link.
            helper.CompleteCustomTask(null, custom);

            Assert.True(custom.TaskCompleted);
            Assert.True(custom.EngineeringCompleted);
            Assert.Same(info, m_oServer.Saved[info.QuoteID]);
            Assert.Equal(QuoteTaskStatuses.Active, review.Status);
            // Review is still open, so the quote is not ordered yet.
            Assert.Empty(orders);

            // Completing the last open task completes the workflow and raises OrderQuote exactly
            // once with this info.
            Assert.True(helper.CompleteTask(info, review, false).Success);
            Assert.True(info.WorkflowCompleted);
            Assert.Same(info, orders.Single().QuoteInfo);
            // Completing an already completed task fails and returns a message.
            StartTaskResult again = helper.CompleteTask(info, review, false);
            Assert.False(again.Success);
            Assert.NotEmpty(again.Message);
        }

        [Fact]
        public void FinishCompletingOrDismissingTask_LateCompletionMovesTheTasksThatFollow()
        {
            // The workflow began five days ago, so today is day 5 and A, set on day 0, is late.
            QuoteWFInfo info = Build.Info(Today.AddDays(-5), 10);
            QuoteTask a = Build.Task(info, 1, Today.AddDays(-5), 1, QuoteTaskStatuses.Overdue);
            QuoteTask b = Build.Task(info, 2, Today.AddDays(-3), 2, QuoteTaskStatuses.Inactive);
            QuoteTask c = Build.Task(info, 3, Today.AddDays(-1), 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, a, b);
            Build.Link(info, b, c, sameDay: true);

            // Completing A on day 5 instead of day 0 shifts the tasks after it; B's two days then
            // run to day 7.
            Helper().FinishCompletingOrDismissingTask(info, a, true, QuoteTaskStatuses.Completed);

            // B starts tomorrow; C may start the day B ends.
            Assert.Equal(Today.AddDays(1), b.StartDate);
            Assert.Equal(Today.AddDays(2), c.StartDate);
            Assert.Equal(QuoteTaskStatuses.Active, b.Status);
            // The moves are applied directly, not left behind as notes.
            Assert.Empty(info.Notifications);
        }

        [Fact]
        public void ViewNotifications_Silent_AppliesTheNotesAndKeepsOnlyOthersWithEffects()
        {
            QuoteWFInfo info = Build.Info(Today, 10);
            QuoteTask a = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            // Applied moves A to day 2 and is the only note passed in.
            Notification applied = new Notification(info.QuoteID, info.QuoteNumber, a, a.Name, NotificationActions.Move, Today, Today.AddDays(2));
            Notification pending = new Notification(info.QuoteID, info.QuoteNumber, a, a.Name, NotificationActions.Move, Today, Today.AddDays(4));
            // Pending has a follow-on note of its own, so it is expected to stay stored; Empty has
            // none and is expected to be removed.
            pending.NotificationList.Add(new Notification());
            Notification empty = new Notification(info.QuoteID, info.QuoteNumber, a, a.Name, NotificationActions.Move, Today, Today.AddDays(5));
            info.Notifications.AddRange(new[] { applied, pending, empty });

            // The call returns true here after applying Applied, and false below when it is given
            // no notes.
            Assert.True(Helper().ViewNotifications(info, new NotificationList { applied }, false, true));

            Assert.Equal(Today.AddDays(2), a.StartDate);
            Assert.Equal(2, a.StartDay);
            Assert.Equal(new[] { pending }, info.Notifications);
            Assert.False(Helper().ViewNotifications(info, new NotificationList(), false, true));
        }

        [Fact]
        public void CompleteTaskChanges_StartingTheWorkflowAppliesAMoveAndWhatItTriggers()
        {
            QuoteWFInfo info = Build.Info(Today, 10);
            QuoteTask a = Build.Task(info, 1, Today, 2, QuoteTaskStatuses.Active);
            QuoteTask b = Build.Task(info, 2, Today.AddDays(2), 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, a, b);
            // Day 5 is unavailable.
            m_oServer.UnavailableDates.Add(Today.AddDays(5));

            // Moves the two-day task A from day 0 to day 3, so it runs on days 3 and 4.
            Helper().CompleteTaskChanges(info, new NotificationList { new Notification(info.QuoteID, info.QuoteNumber, a, a.Name, NotificationActions.Move, Today, Today.AddDays(3)) }, true);

            // A now ends on day 4, and day 5 is unavailable, so B moves to day 6.
            Assert.Equal(Today.AddDays(3), a.StartDate);
            Assert.Equal(Today.AddDays(6), b.StartDate);
            // A's deadline becomes day 5, the day before B now starts.
            Assert.Equal(5, a.DeadlineDay);
        }

        [Fact]
        public void CancelEngineering_DismissesTheTaskSkipsWhatOnlyFollowsCompletionAndSaves()
        {
            QuoteWFInfo info = Build.Info(Today, 5);
            QuoteTask engineer = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.InProgress);
            QuoteTask release = Build.Task(info, 2, Today.AddDays(1), 1, QuoteTaskStatuses.Inactive);
            QuoteTask ship = Build.Task(info, 3, Today.AddDays(2), 1, QuoteTaskStatuses.Inactive);
            // Release follows Engineer only on completion, and Ship follows Release.
            Build.Link(info, engineer, release, WorkflowLinkTypes.OnComplete);
            Build.Link(info, release, ship);

            // Cancelling dismisses Engineer. Release, which needs Engineer's completion, is
            // expected to be skipped, and so is Ship, which follows only Release. That ends the
            // workflow, and the info is saved.
            Helper().CancelEngineering(null, new WorkflowEventArgs { QuoteInfo = info, QuoteTask = engineer });

            Assert.Equal(new[] { QuoteTaskStatuses.Dismissed, QuoteTaskStatuses.Skipped, QuoteTaskStatuses.Skipped }, info.Tasks.Select(task => task.Status).ToArray());
            Assert.True(info.WorkflowCompleted);
            Assert.Same(info, m_oServer.Saved[info.QuoteID]);
        }

        [Fact]
        public void DoCompleteNotification_AppliesOneStoredNoteAndTakesItOff()
        {
            QuoteWFInfo info = Build.Info(Today, 3);
            QuoteTask a = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            // Moves the one-day task A to day 4, beyond the end of the 3-day workflow.
            Notification note = new Notification(info.QuoteID, info.QuoteNumber, a, a.Name, NotificationActions.Move, Today, Today.AddDays(4));
            info.Notifications.Add(note);

            Helper().DoCompleteNotification(info, note);

            Assert.Equal(Today.AddDays(4), a.StartDate);
            Assert.Empty(info.Notifications);
            // Running to day 4 grows the workflow to 5 days, covering days 0 to 4.
            Assert.Equal(5, info.TotalDays);
        }

        [Fact]
        public void GetQuoteTasksForUser_AllGroupsMeansTheGroupsTheUserMaySee()
        {
            // Each group names the security right that lets a user see it.
            m_oServer.Groups.AddRange(new[] { new WorkflowGroup { GroupID = 1, SecuritySetting = "Sales" }, new WorkflowGroup { GroupID = 2, SecuritySetting = "Shop" } });
            // The user holds only the Shop right, given as an element with value 1.
            m_oApp.User.SecurityXML = "<ZALDETIASecurity><Shop value=\"1\" /></ZALDETIASecurity>";

            // Group ID 0 asks for all groups, which the helper narrows to the groups whose right
            // the user holds: here only group 2.
            Helper().GetQuoteTasksForUser(0, false, false, 0, 10, QuoteTaskSortOptions.Deadline);
            Assert.Equal(new[] { 2 }, m_oServer.LastGroupIDs);
            // A specific group ID is passed through as it is, even though the user lacks the Sales
            // right.
            Helper().GetQuoteTasksForUser(1, false, false, 0, 10, QuoteTaskSortOptions.Deadline);
            Assert.Equal(new[] { 1 }, m_oServer.LastGroupIDs);
        }

        [Fact]
        public void ViewTaskInfo_IsReadOnlyUnlessTheUserHoldsTheGroupsRightAndMayModifyQuotes()
        {
            m_oServer.Groups.Add(new WorkflowGroup { GroupID = 1, SecuritySetting = "Shop" });
            QuoteWFInfo info = Build.Info(Today, 5);
            QuoteTask task = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            task.GroupID = 1;
            // Sets the user's rights, opens the task and cancels whatever dialog appears, then
            // returns the dialog titles.
            Func<string, List<string>> titles = rights =>
            {
                m_oApp.User.SecurityXML = "<ZALDETIASecurity>" + rights + "</ZALDETIASecurity>";
                return MessageBoxCloser.Answer(() => Helper().ViewTaskInfo(info, task, false), dialog => DialogResult.Cancel);
            };

            // Either right alone gives the read-only view; both together give the edit form.
            Assert.Equal(new[] { "View Task Info" }, titles("<WorkflowCanModifyQuote value=\"1\" />"));
            Assert.Equal(new[] { "View Task Info" }, titles("<Shop value=\"1\" />"));
            Assert.Equal(new[] { "Edit Task" }, titles("<Shop value=\"1\" /><WorkflowCanModifyQuote value=\"1\" />"));
        }

        [Fact]
        public void ViewTaskInfo_ANewStartAcceptedMovesTheTaskAndTheTaskThatFollowsIt()
        {
            // With the admin and modify rights, ViewTaskInfo opens the editable form.
            m_oApp.User.SecurityXML = "<ZALDETIASecurity><WorkflowAdmin value=\"1\" /><WorkflowCanModifyQuote value=\"1\" /></ZALDETIASecurity>";
            QuoteWFInfo info = Build.Info(Today, 10);
            QuoteTask a = Build.Task(info, 1, Today, 2, QuoteTaskStatuses.Active);
            QuoteTask b = Build.Task(info, 2, Today.AddDays(2), 1, QuoteTaskStatuses.Inactive);
            Build.Link(info, a, b);
            bool changed = false;

            List<string> dialogs = MessageBoxCloser.Answer(() => changed = Helper().ViewTaskInfo(info, a, false), dialog =>
            {
                // Each date picker on each dialog shown is set to day 3; then OK is clicked and
                // the dialog's own result is returned.
                foreach (DateTimePicker start in Controls(dialog).OfType<DateTimePicker>())
                    start.Value = Today.AddDays(3);
                Controls(dialog).OfType<Button>().First(button => button.Text == "OK").PerformClick();
                return dialog.DialogResult;
            });

            Assert.True(changed);
            // Two dialogs are shown in turn, and each is answered the same way.
            Assert.Equal(2, dialogs.Count);
            // A now runs on days 3 and 4, so B, which follows it, moves to day 5.
            Assert.Equal(new object[] { Today.AddDays(3), 3, Today.AddDays(5), 5 }, new object[] { a.StartDate, a.StartDay, b.StartDate, b.StartDay });
            // Accepting applies the moves directly and leaves no stored notes.
            Assert.Empty(info.Notifications);
        }

        [Fact]
        public void ViewTaskInfo_AnAdHocTaskMovedOverAnUnavailableDayWorksPastItAndLengthensTheWorkflow()
        {
            m_oApp.User.SecurityXML = "<ZALDETIASecurity><WorkflowAdmin value=\"1\" /><WorkflowCanModifyQuote value=\"1\" /></ZALDETIASecurity>";
            QuoteWFInfo info = Build.Info(Today, 10);
            QuoteTask task = Build.Task(info, 1, Today, 1, QuoteTaskStatuses.Active);
            // An ad-hoc task; the unavailable day 9 is the last day of the 10-day workflow, which
            // runs from day 0 to day 9.
            task.IsAdHoc = true;
            m_oServer.UnavailableDates.Add(Today.AddDays(9));

            List<string> dialogs = MessageBoxCloser.Answer(() => Assert.True(Helper().ViewTaskInfo(info, task, false)), dialog =>
            {
                // Any other dialog, such as the question OK asks, is answered Yes.
                if (!(dialog is FormEditWorkflowTask))
                    return DialogResult.Yes;
                // Starts the task on day 8 and runs it for two working days.
                Controls(dialog).OfType<DateTimePicker>().Single().Value = Today.AddDays(8);
                Controls(dialog).OfType<NumericUpDown>().Single().Value = 2;
                // Clicked once this answer returns: OK asks its own question.
                Button ok = Controls(dialog).OfType<Button>().First(button => button.Text == "OK");
                dialog.BeginInvoke(new Action(ok.PerformClick));
                return DialogResult.None;
            });

            // Two working days from day 8 over the unavailable day 9 end on day 10, past the workflow's last day.
            Assert.Equal(2, dialogs.Count);
            // TotalDays grows from 10 to 11 so that the workflow reaches day 10.
            Assert.Equal(new object[] { 1, Today.AddDays(10), 11 }, new object[] { task.UnavailableDays, task.EndDate, info.TotalDays });
        }

        /// <summary>
        /// Walks the control tree depth first, each parent before its children, because a form's
        /// Controls lists only its direct children and the pickers and buttons may sit inside
        /// containers.
        /// </summary>
        private static IEnumerable<Control> Controls(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (Control grandChild in Controls(child))
                    yield return grandChild;
            }
        }

        [Fact]
        public void AddAdHocLink_AsksToMoveTheChildToTheDayAfterTheParentEndsAndHoldsItBack()
        {
            QuoteWFInfo info = Build.Info(Today, 10);
            // Parent runs from day 0 to day 2; Child sits on day 0, alongside it.
            QuoteTask parent = Build.Task(info, 1, Today, 3, QuoteTaskStatuses.Active);
            QuoteTask child = Build.Task(info, 2, Today, 1, QuoteTaskStatuses.Active);

            // The link form is accepted and any other dialog is cancelled; two dialogs are
            // expected.
            List<string> dialogs = MessageBoxCloser.Answer(() => Assert.True(Helper().AddAdHocLink(info, parent, child)),
                dialog => dialog is FormEditWorkflowLink ? DialogResult.OK : DialogResult.Cancel);

            Assert.Equal(2, dialogs.Count);
            // The move to day 3, the day after Parent ends, is stored as a note and not applied.
            Notification move = info.Notifications.Single();
            Assert.Equal(new object[] { child, Today.AddDays(3) }, new object[] { move.Task, move.TargetDate });
            Assert.True(info.TaskLinks.Single().IsAdHoc);
            // The new link holds Child back, so it drops to Inactive, and Parent lists Child's ID
            // among its children.
            Assert.Equal(QuoteTaskStatuses.Inactive, child.Status);
            Assert.Equal(new[] { 2 }, parent.ChildTasks);
        }

        [Fact]
        public void GetLineItemInfo_NamesTheTasksChildLineByItsMasterNumber()
        {
            clsQuotation quote = Build.Quote(true);
            clsLineItem child = new clsLineItem { Number = 2, Description = "Transom" };
            // The child line, numbered 2, hangs under the first master's first line.
            quote.LineItemMasters[0].LineItems[0].LineItems.Add(child);
            // Stored so the helper can load the quote from its ID.
            m_oServer.Quotes[quote.QuotationID] = quote;
            string number = "", description = "";
            bool isChild = false;

            Helper().GetLineItemInfo(new QuoteTask { QuoteID = quote.QuotationID, LineItemID = child.LineItemID }, ref number, ref description, ref isChild);

            // The expected number joins the master's number and the child's own number, 2, with a
            // dot, and the child flag is expected to be set.
            Assert.Equal(new object[] { "3.2", "Transom", true }, new object[] { number, description, isChild });
        }
    }
}
