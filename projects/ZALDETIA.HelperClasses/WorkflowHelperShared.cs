using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.HelperClasses
{
    /// <summary>
    /// The workflow engine the workflow screens share (ZALDETIA.WorkflowProject's WorkflowHelper
    /// wraps it per session). It sets a quote's workflow up from the template that fits the quote,
    /// schedules its tasks (start days, lengths, links, unavailable dates, deadlines), turns task
    /// changes into notifications with the changes they trigger on the tasks that follow, and moves
    /// the workflow on as tasks are completed or dismissed. Workflow data is read and saved through
    /// the app object's server data access.
    /// </summary>
    public static class WorkflowHelperShared
    {
        /// <summary>Shows (or, when silent, applies) notifications; true when they were accepted.</summary>
        public delegate bool OnViewNotifications(QuoteWFInfo oQuote, NotificationList alNotes, bool readOnly, bool isSilent);

        /// <summary>Raised when completing a task finishes the quote's workflow, so the host orders the quote.</summary>
        public delegate void OnOrderQuote(object sender, WorkflowEventArgs args);

        #region Data

        /// <summary>Whether the app object talks to the server database directly.</summary>
        public static bool UseRDASQL(clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL != null;
        }

        public static QuoteWFInfoList GetQuoteWFInfosForUser(int iStartIndex, int iPageLength, QuoteWFInfoSortOptions eOption, clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.GetQuoteWFInfosForUser(appObject.User.UserID, appObject.User.Manufacturer, iStartIndex, iPageLength, eOption);
        }

        /// <summary>Group 0 stands for every group the user may see.</summary>
        public static QuoteTaskList GetQuoteTasksForUser(int groupID, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, QuoteTaskSortOptions eOption, clsApplicationObject appObject)
        {
            List<int> groupIDs = groupID == 0 ? GetGroupIDsForUser(appObject) : new List<int> { groupID };
            return appObject.RemoteDataAccessSQL.GetQuoteTasksForUser(appObject.User.UserID, appObject.User.Manufacturer, groupIDs, bShowInactive, bShowFinished, iStartIndex, iPageLength, eOption);
        }

        public static NotificationList GetNotificationsForUser(clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.GetNotificationsForUser(appObject.User.UserID, appObject.User.Manufacturer);
        }

        public static int GetNotificationCountForUser(clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.GetNotificationsCountForUser(appObject.User.UserID, appObject.User.Manufacturer);
        }

        /// <summary>The unavailable dates of the licence the quote's client holds.</summary>
        public static List<DateTime> GetUnavailableDatesForQuote(clsApplicationObject appObject, QuoteWFInfo oQuote)
        {
            int licenseID = appObject.RemoteDataAccessSQL.GetLicenseIDForClient(oQuote.Client, LicensedModules.Quotes.ToString());
            return appObject.RemoteDataAccessSQL.GetWorkflowUnavailableDates(licenseID);
        }

        public static QuoteWFInfo GetQuoteWFInfo(Guid quoteID, clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.GetQuoteWFInfo(quoteID);
        }

        public static void SaveQuoteWFInfo(QuoteWFInfo oQuote, clsApplicationObject appObject)
        {
            appObject.RemoteDataAccessSQL.SaveQuoteWFInfo(oQuote);
        }

        public static bool RemoveQuoteFromWorkflow(Guid quoteID, clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.DeleteQuoteWFInfo(quoteID);
        }

        /// <summary>The quote, or null when the data access can't load it.</summary>
        public static clsQuotation LoadQuote(Guid quoteId, clsApplicationObject appObject)
        {
            clsQuotation quote = new clsQuotation { QuotationID = quoteId };
            return appObject.DataAccess.LoadQuote(ref quote) ? quote : null;
        }

        public static WorkflowTaskList GetCustomProcessTasksForUser(clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.GetCustomProcessTasksForUser(appObject.User.UserID, appObject.User.Manufacturer, GetGroupIDsForUser(appObject));
        }

        public static QuoteTaskList GetCustomProcessQuoteTasksForUser(List<int> brandIDs, List<int> salesTerritories, clsApplicationObject appObject)
        {
            return appObject.RemoteDataAccessSQL.GetCustomProcessQuoteTasksForUser(appObject.User.UserID, appObject.User.Manufacturer, GetGroupIDsForUser(appObject), brandIDs, salesTerritories);
        }

        /// <summary>
        /// The number and description of the line the task is for: "3" for a line of line master 3,
        /// "3.2" for its child line 2. Left unchanged when the task is for no line or the line is gone.
        /// </summary>
        public static void GetLineItemInfo(QuoteTask oQuoteTask, ref string sLineItemNumber, ref string sLineItemDesc, ref bool isLineItemChildLine, clsApplicationObject appObject)
        {
            if (oQuoteTask.LineItemID == Guid.Empty)
                return;
            clsQuotation quote = LoadQuote(oQuoteTask.QuoteID, appObject);
            if (quote == null)
                return;
            foreach (clsLineItemMaster master in quote.LineItemMasters)
            {
                foreach (clsLineItem item in master.LineItems)
                {
                    if (item.LineItemID == oQuoteTask.LineItemID)
                    {
                        sLineItemNumber = master.Number.ToString();
                        sLineItemDesc = item.Description;
                        isLineItemChildLine = false;
                        return;
                    }
                    foreach (clsLineItem child in item.LineItems)
                    {
                        if (child.LineItemID == oQuoteTask.LineItemID)
                        {
                            sLineItemNumber = master.Number + "." + child.Number;
                            sLineItemDesc = child.Description;
                            isLineItemChildLine = true;
                            return;
                        }
                    }
                }
            }
        }

        /// <summary>The groups whose security setting the user holds; a workflow admin sees all.</summary>
        private static List<int> GetGroupIDsForUser(clsApplicationObject appObject)
        {
            List<int> groupIDs = new List<int>();
            bool admin = appObject.User.ValidateSecurity("WorkflowAdmin");
            foreach (WorkflowGroup group in appObject.DataAccess.GetAllWorkflowGroups())
            {
                if (admin || appObject.User.ValidateSecurity(group.SecuritySetting))
                    groupIDs.Add(group.GroupID);
            }
            return groupIDs;
        }

        #endregion

        #region Starting a workflow

        /// <summary>The quote's saved workflow, or a new one for the quote when it has none.</summary>
        public static QuoteWFInfo GetOrCreateWFInfo(clsApplicationObject appObject, clsQuotation quote)
        {
            QuoteWFInfo oQuote = GetQuoteWFInfo(quote.QuotationID, appObject);
            if (oQuote == null || oQuote.WorkflowID <= 0)
            {
                oQuote = new QuoteWFInfo { QuoteID = quote.QuotationID, QuoteNumber = quote.QuoteNumber, Client = quote.ClientID, OriginalUser = appObject.User.UserID };
            }
            return oQuote;
        }

        /// <summary>
        /// Lays the workflow template that fits the quote out from today: each task starts its
        /// StartDay days in, the links become the quote's links, the tasks that follow no other are
        /// active and the rest inactive, then the dates are fitted around links and unavailable
        /// dates. Returns a message when no workflow fits the quote, otherwise null.
        /// </summary>
        public static string SetupQuoteWorkflow(QuoteWFInfo oQuote, clsApplicationObject appObject, clsQuotation quote, AProgrammingPoints programmingPoint)
        {
            Workflow oWorkflow = appObject.RemoteDataAccessSQL.FindWorkflow(oQuote);
            if (oWorkflow == null || oWorkflow.WorkflowID <= 0)
                return "No workflow fits quote " + quote.QuoteNumber + ".";

            oQuote.WorkflowID = oWorkflow.WorkflowID;
            oQuote.StartDate = DateTime.Today;
            oQuote.TotalDays = oWorkflow.NumberOfDays;
            oQuote.WorkflowCompleted = false;
            oQuote.Tasks = new QuoteTaskList();
            oQuote.TaskLinks = new QuoteWFLinkList();
            oQuote.Notifications = new NotificationList();
            foreach (WorkflowTask oTask in oWorkflow.Tasks)
            {
                QuoteTask oQuoteTask = new QuoteTask(oQuote.QuoteID, oQuote.QuoteNumber, oTask);
                oQuoteTask.StartDate = oQuote.StartDate.AddDays(oQuoteTask.StartDay);
                oQuote.Tasks.Add(oQuoteTask);
            }
            foreach (WorkflowLink oLink in oWorkflow.TaskLinks)
            {
                QuoteTask oParent = oQuote.Tasks[oLink.ParentID];
                QuoteTask oChild = oQuote.Tasks[oLink.ChildID];
                if (oParent == null || oChild == null)
                    continue;
                oQuote.TaskLinks.Add(new QuoteWFLink { ParentTask = oParent, ChildTask = oChild, Type = oLink.Type, SameDayAllowed = oLink.SameDayAllowed });
                oParent.ChildTasks.Add(oChild.TaskID);
                oChild.ParentTasks.Add(oParent.TaskID);
            }
            foreach (QuoteTask oQuoteTask in oQuote.Tasks)
            {
                if (oQuoteTask.ParentTasks.Count == 0)
                    oQuoteTask.Status = QuoteTaskStatuses.Active;
            }
            UpdateQuoteWorkflow(oQuote, GetUnavailableDatesForQuote(appObject, oQuote));
            return null;
        }

        /// <summary>
        /// Puts an engineering task in progress when the quote has the lines it is for (its own line,
        /// or any line when it names none); false when there is nothing to engineer.
        /// </summary>
        public static bool StartEngineeringTask(QuoteWFInfo oQuote, QuoteTask oTask, ref string sMessage, clsQuotation quote, clsApplicationObject appObject)
        {
            if (quote == null)
                return false;
            bool hasLines = false;
            foreach (clsLineItemMaster master in quote.LineItemMasters)
            {
                if (oTask.LineItemID == Guid.Empty || master.LineItems.Exists(item => item.LineItemID == oTask.LineItemID
                        || item.LineItems.Exists(child => child.LineItemID == oTask.LineItemID)))
                    hasLines = true;
            }
            if (!hasLines)
                return false;
            oTask.Status = QuoteTaskStatuses.InProgress;
            return true;
        }

        public static void UpdateQuoteObjectAfterStartWorkflow(clsQuotation quote, QuoteWFInfo oQuote)
        {
            quote.QuoteWFInfo = oQuote;
        }

        public static HistoryEntry CreateQuoteHistoryEntry(Guid quoteID, HistoryAction action, clsUser user, string note)
        {
            return new HistoryEntry { ID = Guid.NewGuid(), QuoteID = quoteID, HistoryAction = action, UserID = user.UserID, Note = note };
        }

        #endregion

        #region Dates

        /// <summary>
        /// Fits the dates of the quote's workflow with its unavailable dates, then checks the
        /// statuses of all its tasks when bCheckStatuses is set, and saves it when bSave is set.
        /// </summary>
        public static void UpdateQuoteWorkflow(clsApplicationObject appObject, QuoteWFInfo oQuote, bool bCheckStatuses, bool bSave)
        {
            UpdateQuoteWorkflow(oQuote, GetUnavailableDatesForQuote(appObject, oQuote));
            if (bCheckStatuses)
                CheckTaskStatuses(oQuote, oQuote.Tasks);
            if (bSave)
                SaveQuoteWFInfo(oQuote, appObject);
        }

        /// <summary>
        /// Fits the dates of every unfinished task: it starts on an available day, no earlier than
        /// the end of each unfinished task it follows (the next day unless the link allows the same
        /// day), and its unavailable days are those its Length of working days spans. The workflow
        /// is lengthened to the last task's end, and each deadline is the day before the earliest
        /// task that follows (the workflow's last day when none does).
        /// </summary>
        public static void UpdateQuoteWorkflow(QuoteWFInfo oQuote, List<DateTime> alUnavailableDates)
        {
            HashSet<DateTime> unavailable = ToDateSet(alUnavailableDates);
            bool moved = true;
            // A task moves only later, so a pass per task is enough for every chain of links.
            for (int pass = 0; moved && pass <= oQuote.Tasks.Count; pass++)
            {
                moved = false;
                foreach (QuoteTask oTask in oQuote.Tasks)
                {
                    if (IsFinished(oTask.Status))
                        continue;
                    DateTime start = oTask.StartDate.Date;
                    foreach (QuoteWFLink oLink in oQuote.TaskLinks)
                    {
                        if (oLink.ChildTask == oTask && !IsFinished(oLink.ParentTask.Status))
                        {
                            DateTime follow = oLink.SameDayAllowed ? oLink.ParentTask.EndDate.Date : oLink.ParentTask.EndDate.Date.AddDays(1);
                            if (follow > start)
                                start = follow;
                        }
                    }
                    start = FirstAvailableDay(start, unavailable);
                    if (start != oTask.StartDate)
                    {
                        oTask.StartDate = start;
                        moved = true;
                    }
                    oTask.StartDay = (oTask.StartDate.Date - oQuote.StartDate.Date).Days;
                    int unavailableDays = CountUnavailableDays(oTask.StartDate.Date, oTask.Length, unavailable);
                    // A changed end moves the tasks that follow, wherever they stand in the list.
                    moved |= unavailableDays != oTask.UnavailableDays;
                    oTask.UnavailableDays = unavailableDays;
                }
            }
            foreach (QuoteTask oTask in oQuote.Tasks)
            {
                if (oTask.EndDay + 1 > oQuote.TotalDays)
                    oQuote.TotalDays = oTask.EndDay + 1;
            }
            foreach (QuoteTask oTask in oQuote.Tasks)
                oQuote.Tasks.CalculateDeadline(oTask, oQuote.TotalDays);
        }

        private static HashSet<DateTime> ToDateSet(List<DateTime> alDates)
        {
            HashSet<DateTime> dates = new HashSet<DateTime>();
            if (alDates != null)
            {
                foreach (DateTime date in alDates)
                    dates.Add(date.Date);
            }
            return dates;
        }

        private static DateTime FirstAvailableDay(DateTime date, HashSet<DateTime> unavailable)
        {
            while (unavailable.Contains(date.Date))
                date = date.AddDays(1);
            return date;
        }

        /// <summary>The unavailable days among the days it takes to work length available days from start.</summary>
        private static int CountUnavailableDays(DateTime start, int length, HashSet<DateTime> unavailable)
        {
            int count = 0;
            for (int worked = 0; worked < length; start = start.AddDays(1))
            {
                if (unavailable.Contains(start))
                    count++;
                else
                    worked++;
            }
            return count;
        }

        #endregion

        #region Task statuses

        private static bool IsOpen(QuoteTaskStatuses eStatus)
        {
            switch (eStatus)
            {
                case QuoteTaskStatuses.Active:
                case QuoteTaskStatuses.Overdue:
                case QuoteTaskStatuses.ReOpened:
                    return true;
            }
            return false;
        }

        private static bool IsFinished(QuoteTaskStatuses eStatus)
        {
            return eStatus == QuoteTaskStatuses.Completed || eStatus == QuoteTaskStatuses.Dismissed || eStatus == QuoteTaskStatuses.Skipped;
        }

        /// <summary>Whether the link lets its child follow the parent's result.</summary>
        private static bool Fires(QuoteWFLink oLink)
        {
            switch (oLink.Type)
            {
                case WorkflowLinkTypes.OnComplete:
                    return oLink.ParentTask.Status == QuoteTaskStatuses.Completed;
                case WorkflowLinkTypes.OnDismissed:
                    return oLink.ParentTask.Status == QuoteTaskStatuses.Dismissed;
                default:
                    return oLink.ParentTask.Status == QuoteTaskStatuses.Completed || oLink.ParentTask.Status == QuoteTaskStatuses.Dismissed;
            }
        }

        /// <summary>
        /// An inactive task whose parent tasks are all finished becomes active when a link from
        /// them follows their result, and is skipped when none does; an active task with an
        /// unfinished parent goes back to inactive; an active or in-progress task past its deadline
        /// is overdue.
        /// </summary>
        public static void CheckTaskStatuses(QuoteWFInfo oQuote, QuoteTaskList alTasks)
        {
            foreach (QuoteTask oTask in alTasks)
            {
                bool hasParents = false, parentsFinished = true, fired = false;
                foreach (QuoteWFLink oLink in oQuote.TaskLinks)
                {
                    if (oLink.ChildTask != oTask)
                        continue;
                    hasParents = true;
                    parentsFinished &= IsFinished(oLink.ParentTask.Status);
                    fired |= Fires(oLink);
                }
                switch (oTask.Status)
                {
                    case QuoteTaskStatuses.Inactive:
                        if (hasParents && parentsFinished)
                            oTask.Status = fired ? QuoteTaskStatuses.Active : QuoteTaskStatuses.Skipped;
                        break;
                    case QuoteTaskStatuses.Active:
                        if (oTask.Status == QuoteTaskStatuses.Active && !parentsFinished)
                            oTask.Status = QuoteTaskStatuses.Inactive;
                        else if (DateTime.Today > oTask.DeadlineDate.Date)
                            oTask.Status = QuoteTaskStatuses.Overdue;
                        break;
                }
            }
        }

        /// <summary>Checks the tasks that follow the task; those skipped pass the check on to theirs.</summary>
        private static void MoveOn(QuoteWFInfo oQuote, QuoteTask oTask, QuoteTaskList alActivated)
        {
            foreach (QuoteWFLink oLink in oQuote.TaskLinks.FindAll(link => link.ParentTask == oTask))
            {
                QuoteTask oChild = oLink.ChildTask;
                if (oChild.Status != QuoteTaskStatuses.Inactive)
                    continue;
                CheckTaskStatuses(oQuote, new QuoteTaskList { oChild });
                if (oChild.Status == QuoteTaskStatuses.Active)
                    alActivated.Add(oChild);
                else if (oChild.Status == QuoteTaskStatuses.Skipped)
                    MoveOn(oQuote, oChild, alActivated);
            }
        }

        #endregion

        #region Completing tasks

        /// <summary>Completes an open task; a task that is not open can't be completed.</summary>
        public static StartTaskResult CompleteTask(QuoteWFInfo oQuote, QuoteTask oTask, bool startingWF, ref bool bEngineeringComplete,
            clsQuotation quote, clsApplicationObject appObject, OnViewNotifications viewNotifications, OnOrderQuote orderQuote)
        {
            if (!IsOpen(oTask.Status))
                return new StartTaskResult(false, "This task is not currently active or is already complete.");
            FinishCompletingOrDismissingTask(oQuote, oTask, startingWF, QuoteTaskStatuses.Completed, ref bEngineeringComplete, quote, appObject, viewNotifications, orderQuote);
            return new StartTaskResult(true, string.Empty);
        }

        /// <summary>The quote was ordered: completes each task that was open; the result is the last failure, or success.</summary>
        public static StartTaskResult CompleteAllOnOrderTasks(QuoteWFInfo oQuote, ref bool bEngineeringComplete, clsQuotation quote,
            clsApplicationObject appObject, OnViewNotifications viewNotifications, OnOrderQuote orderQuote)
        {
            StartTaskResult result = new StartTaskResult(true, string.Empty);
            foreach (QuoteTask oTask in oQuote.Tasks.FindAll(task => IsOpen(task.Status)))
            {
                StartTaskResult taskResult = CompleteTask(oQuote, oTask, false, ref bEngineeringComplete, quote, appObject, viewNotifications, orderQuote);
                if (!taskResult.Success)
                    result = taskResult;
            }
            return result;
        }

        /// <summary>
        /// Records the task's result (Completed or Dismissed) and moves the workflow on: the tasks
        /// that follow are activated or skipped by their links, and those that should already have
        /// started move to today (tomorrow unless the link allows the same day) through
        /// notifications, shown unless silent. bEngineeringComplete is set once an engineering task
        /// leaves no engineering task unfinished. When no task is left unfinished the workflow is
        /// complete and orderQuote is raised.
        /// </summary>
        public static void FinishCompletingOrDismissingTask(QuoteWFInfo oQuote, QuoteTask oTask, bool startingWF, QuoteTaskStatuses eResult,
            ref bool bEngineeringComplete, clsQuotation quote, clsApplicationObject appObject, OnViewNotifications viewNotifications, OnOrderQuote orderQuote)
        {
            oTask.Status = eResult;
            oTask.CompletedDate = DateTime.Now;
            if (eResult == QuoteTaskStatuses.Completed)
                oTask.PercentComplete = 100;
            if (oTask.Type == TaskTypes.Engineering)
                bEngineeringComplete = !oQuote.Tasks.Exists(task => task.Type == TaskTypes.Engineering && !IsFinished(task.Status));

            QuoteTaskList alActivated = new QuoteTaskList();
            MoveOn(oQuote, oTask, alActivated);

            NotificationList alNotes = new NotificationList();
            foreach (QuoteWFLink oLink in oQuote.TaskLinks)
            {
                if (!alActivated.Contains(oLink.ChildTask) || !IsFinished(oLink.ParentTask.Status))
                    continue;
                DateTime earliest = oLink.SameDayAllowed ? DateTime.Today : DateTime.Today.AddDays(1);
                QuoteTask oChild = oLink.ChildTask;
                if (oChild.StartDate.Date < earliest && !alNotes.Exists(note => note.Task == oChild))
                    alNotes.Add(new Notification(oQuote.QuoteID, oQuote.QuoteNumber, oChild, oChild.Name, NotificationActions.Move, oChild.StartDate, earliest));
            }
            if (alNotes.Count > 0)
                CompleteTaskChanges(oQuote, alNotes, startingWF, appObject, viewNotifications, startingWF || oTask.IsSilentProcess);

            bool wasCompleted = oQuote.WorkflowCompleted;
            oQuote.WorkflowCompleted = !oQuote.Tasks.Exists(task => !IsFinished(task.Status));
            if (oQuote.WorkflowCompleted && !wasCompleted && orderQuote != null)
                orderQuote(null, new WorkflowEventArgs { QuoteInfo = oQuote, QuoteTask = oTask, FromQuote = quote != null, TaskCompleted = eResult == QuoteTaskStatuses.Completed });
        }

        /// <summary>Dismisses the engineering task of a line whose engineering was cancelled.</summary>
        public static void CancelLineItemEngineering(QuoteWFInfo oQuote, QuoteTask oTask, clsQuotation quote, clsApplicationObject appObject,
            OnViewNotifications viewNotifications, OnOrderQuote orderQuote)
        {
            if (!IsOpen(oTask.Status))
                return;
            bool bEngineeringComplete = false;
            FinishCompletingOrDismissingTask(oQuote, oTask, false, QuoteTaskStatuses.Dismissed, ref bEngineeringComplete, quote, appObject, viewNotifications, orderQuote);
        }

        #endregion

        #region Notifications

        /// <summary>
        /// Gives each change the changes it triggers, keeps them on the quote as its notifications
        /// and hands them to viewNotifications, which applies them when accepted (at once when
        /// silent or starting the workflow).
        /// </summary>
        public static void CompleteTaskChanges(QuoteWFInfo oQuote, NotificationList alNotes, bool startingWF, clsApplicationObject appObject,
            OnViewNotifications viewNotifications, bool isSilent)
        {
            List<DateTime> alUnavailableDates = GetUnavailableDatesForQuote(appObject, oQuote);
            foreach (Notification oNote in alNotes)
            {
                oNote.NotificationList.Clear();
                oNote.NotificationList.AddRange(GetTriggeredNotifications(oQuote, oNote, alUnavailableDates));
                if (!oQuote.Notifications.Contains(oNote))
                    oQuote.Notifications.Add(oNote);
            }
            viewNotifications(oQuote, alNotes, false, isSilent || startingWF);
        }

        /// <summary>
        /// The moves a move triggers: the task's new span (from the first available day of the
        /// target, over its length and the unavailable days in it) pushes each unfinished task that
        /// follows it and starts earlier than its end (the next available day unless the link allows
        /// the same day), and each of those moves triggers its own.
        /// </summary>
        public static NotificationList GetTriggeredNotifications(QuoteWFInfo oQuote, Notification oNote, List<DateTime> alUnavailableDates)
        {
            NotificationList alTriggered = new NotificationList();
            if (oNote.Action != NotificationActions.Move || oNote.Task == null)
                return alTriggered;
            HashSet<DateTime> unavailable = ToDateSet(alUnavailableDates);
            DateTime start = FirstAvailableDay(oNote.TargetDate.Date, unavailable);
            DateTime end = start.AddDays(oNote.Task.Length + CountUnavailableDays(start, oNote.Task.Length, unavailable) - 1);
            foreach (QuoteWFLink oLink in oQuote.TaskLinks)
            {
                QuoteTask oChild = oLink.ChildTask;
                if (oLink.ParentTask != oNote.Task || IsFinished(oChild.Status))
                    continue;
                DateTime follow = FirstAvailableDay(oLink.SameDayAllowed ? end : end.AddDays(1), unavailable);
                if (oChild.StartDate.Date < follow)
                {
                    Notification oTriggered = new Notification(oQuote.QuoteID, oQuote.QuoteNumber, oChild, oChild.Name, NotificationActions.Move, oChild.StartDate, follow);
                    oTriggered.NotificationList.AddRange(GetTriggeredNotifications(oQuote, oTriggered, alUnavailableDates));
                    alTriggered.Add(oTriggered);
                }
            }
            return alTriggered;
        }

        /// <summary>Applies the notification and those it triggers; each task changed is added to alChangedTasks.</summary>
        public static void CompleteNotification(QuoteWFInfo oQuote, Notification oNote, ref QuoteTaskList alChangedTasks)
        {
            if (oNote.Action == NotificationActions.Move && oNote.Task != null)
            {
                oNote.Task.StartDate = oNote.TargetDate;
                oNote.Task.StartDay = (oNote.TargetDate.Date - oQuote.StartDate.Date).Days;
                if (!alChangedTasks.Contains(oNote.Task))
                    alChangedTasks.Add(oNote.Task);
            }
            foreach (Notification oTriggered in oNote.NotificationList)
                CompleteNotification(oQuote, oTriggered, ref alChangedTasks);
        }

        /// <summary>Applies one of the quote's notifications, takes it off the quote and fits the dates again.</summary>
        public static void DoCompleteNotification(QuoteWFInfo oQuote, Notification oNote, clsApplicationObject appObject)
        {
            QuoteTaskList alChangedTasks = new QuoteTaskList();
            CompleteNotification(oQuote, oNote, ref alChangedTasks);
            oQuote.Notifications.RemoveNotification(oNote);
            UpdateQuoteWorkflow(oQuote, GetUnavailableDatesForQuote(appObject, oQuote));
        }

        #endregion
    }
}
