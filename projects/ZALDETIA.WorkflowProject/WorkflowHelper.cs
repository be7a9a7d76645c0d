/*
 * Gives workflow screens one object that holds the application object, the quote being worked on
 * and an engineering-complete flag, and passes them into the shared workflow routines so callers
 * don't have to. Most methods only forward to those routines, while the rest show the task, link,
 * notification and task-selection dialogs and apply what the user accepts. StartWorkflow sets the
 * current quote, builds or loads the quote's workflow record, starts its active engineering tasks
 * and then saves it. The task-completion calls hand over ViewNotifications and the OrderQuote
 * event as callbacks and pass the engineering flag by reference, so CompleteCustomTask can read
 * back what they set. The first constructor stores an open-quote delegate and leaves the current
 * quote null, while the second stores a quote and leaves the delegate null.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.HelperClasses;
using WeltaRia.ProgrammingPoints;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.User;

namespace ZALDETIA.WorkflowProject
{
    public class WorkflowHelper
    {
        /// <summary>
        /// Source of data access, the signed-in user and configuration. Only Icon checks it for
        /// null; every other member dereferences it directly.
        /// </summary>
        private clsApplicationObject m_oAppObject;
        private clsQuotation m_oCurrentQuote;
        /// <summary>
        /// Starts false and is not reset by this class after construction; only the shared
        /// completion routines can change it, because it is passed to them by reference.
        /// </summary>
        private bool m_bEngineeringComplete;
        /// <summary>
        /// Only the first constructor assigns this, so an instance built with the second
        /// constructor always returns false from DoOpenQuote.
        /// </summary>
        private OpenQuoteDelegate OpenQuote;       

        #region Constructor
        
        public WorkflowHelper(OpenQuoteDelegate openQuote, clsApplicationObject appObj)		
		{
            m_oAppObject = appObj;
            OpenQuote = openQuote;
            m_oCurrentQuote = null;
            m_bEngineeringComplete = false;
		}

        /// <summary>
        /// Used when a quote is already loaded; the open-quote delegate stays null here.
        /// </summary>
        public WorkflowHelper(clsApplicationObject appObj, clsQuotation currentQuote)
        {
            this.m_oAppObject = appObj;
            this.m_oCurrentQuote = currentQuote;
            m_bEngineeringComplete = false;
        }

        #endregion

        #region Properties

        public clsApplicationObject AppObject
        {
            get { return m_oAppObject; }
            set { m_oAppObject = value; }
        }

        /// <summary>
        /// Throws a NullReferenceException if no application object was supplied.
        /// </summary>
        public clsUser User
        {
            get { return m_oAppObject.User; }
        }

        public Icon Icon
        {
            // Every dialog this class opens takes its icon from here, so a null application object
            // gives dialogs no custom icon.
            get { return m_oAppObject == null ? null : m_oAppObject.AppConfig.ApplicationIconActual; }
        }

        private bool UseRDASQL
        {
            get { return WorkflowHelperShared.UseRDASQL(this.m_oAppObject); }
        }

        /// <summary>
        /// The shared completion and cancel routines read this value, and StartWorkflow overwrites
        /// it with the quote it is given.
        /// </summary>
        public clsQuotation CurrentQuote
        {
            get { return m_oCurrentQuote; }
            set { m_oCurrentQuote = value; }
        }


        #endregion

        #region Get Functions

        /// <summary>
        /// Paging and sort values are forwarded unchanged; the start index and page length are
        /// interpreted by the shared routine.
        /// </summary>
        public QuoteWFInfoList GetQuoteWFInfosForUser( int iStartIndex, int iPageLength, QuoteWFInfoSortOptions eOption)
        {
            return WorkflowHelperShared.GetQuoteWFInfosForUser(iStartIndex, iPageLength, eOption, m_oAppObject);
        }

        public QuoteTaskList GetQuoteTasksForUser(int groupID, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, QuoteTaskSortOptions eOption)
        {
            return WorkflowHelperShared.GetQuoteTasksForUser(groupID, bShowInactive, bShowFinished, iStartIndex, iPageLength, eOption, m_oAppObject);
        }

        public NotificationList GetNotificationsForUser()
        {
            return WorkflowHelperShared.GetNotificationsForUser(m_oAppObject);
        }

        public int GetNotificationCountForUser()
        {
            return WorkflowHelperShared.GetNotificationCountForUser(m_oAppObject);  
        }

        public List<DateTime> GetUnavailableDatesForQuote(QuoteWFInfo oQuote)  
        {
           return WorkflowHelperShared.GetUnavailableDatesForQuote(m_oAppObject, oQuote);    
        }

        public QuoteWFInfo GetQuoteWFInfo(Guid quoteID)
        {
            return WorkflowHelperShared.GetQuoteWFInfo(quoteID, m_oAppObject);                       
        }

        #endregion

        #region Save Functions

        public void SaveQuoteWFInfo(QuoteWFInfo oQuote)
        {
            WorkflowHelperShared.SaveQuoteWFInfo(oQuote, m_oAppObject);
        }

        #endregion

        #region Remove Functions

        public bool RemoveQuoteFromWorkflow(Guid quoteID)
        {
            return WorkflowHelperShared.RemoveQuoteFromWorkflow(quoteID, m_oAppObject);
        }

        #endregion

        #region Workflow Functions

        public clsQuotation LoadQuote(Guid quoteId)
        {
            return WorkflowHelperShared.LoadQuote(quoteId, m_oAppObject);
        }


        public WorkflowTaskList GetCustomProcessTasksForUser()
        {
            return WorkflowHelperShared.GetCustomProcessTasksForUser(this.m_oAppObject);
        }

        public QuoteTaskList GetCustomProcessQuoteTasksForUser(List<int> brandIDs, List<int> salesTerritories)
        {
            return WorkflowHelperShared.GetCustomProcessQuoteTasksForUser(brandIDs, salesTerritories, m_oAppObject);
            
        }

        /// <summary>
        /// The three ref values are filled in by the shared routine, so callers should initialise
        /// them before the call, as ViewTaskInfo does.
        /// </summary>
        public void GetLineItemInfo(QuoteTask oQuoteTask, ref string sLineItemNumber, ref string sLineItemDesc, ref bool isLineItemChildLine)
        {
            WorkflowHelperShared.GetLineItemInfo(oQuoteTask, ref sLineItemNumber, ref sLineItemDesc, ref isLineItemChildLine, m_oAppObject);
        }

        /// <summary>
        /// This method starts the workflow process for the passed in quote.  This method figures out the workflow that should be
        /// started, calculates the dates based on that, and then stores whether certain tasks are active, inactive or completed.
        /// </summary>
        /// <param name="quote">The quote which to start a workflow for</param>
        /// <returns>Returns a message when the workflow could not be started, otherwise null</returns>
        public string StartWorkflow(clsQuotation quote, AProgrammingPoints programmingPoint)
        {
            // Must run first because StartEngineeringTask and CompleteTask below read
            // m_oCurrentQuote rather than the quote parameter.
            this.CurrentQuote = quote;
            String sMessage;
            // Returns the quote's existing workflow record or a new one, so starting twice reuses
            // the same record.
            QuoteWFInfo oQuoteWFInfo = WorkflowHelperShared.GetOrCreateWFInfo(this.m_oAppObject, quote);
            // A non-null message means no workflow could be set up; the method returns it before
            // any task is started or anything is saved.
            sMessage = WorkflowHelperShared.SetupQuoteWorkflow(oQuoteWFInfo, this.m_oAppObject, quote, programmingPoint);
            if (sMessage != null)
                return sMessage;

            // Only tasks that setup left Active and of engineering type are handled here; every
            // other task keeps the status that setup gave it.
            foreach (QuoteTask oQuoteTask in oQuoteWFInfo.Tasks)
            {
                if (oQuoteTask.Status == QuoteTaskStatuses.Active &&
                    oQuoteTask.Type == TaskTypes.Engineering)
                {
                    // When the engineering task cannot be started it is completed straight away so
                    // the workflow can move past it. When it starts but leaves a message, the
                    // method returns that message and the workflow record is not saved.
                    if (!WorkflowHelperShared.StartEngineeringTask(oQuoteWFInfo, oQuoteTask, ref sMessage, m_oCurrentQuote, m_oAppObject))
                        this.CompleteTask(oQuoteWFInfo, oQuoteTask, false);
                    else
                    {
                        if (!String.IsNullOrEmpty(sMessage))
                            return sMessage;
                    }
                }
            }

            // Runs after the engineering pass, so dates are recalculated with every task
            // completion above already applied.
            WorkflowHelperShared.UpdateQuoteWorkflow(this.m_oAppObject, oQuoteWFInfo, true, false);
            oQuoteWFInfo.HistoryEntries.Add(WorkflowHelperShared.CreateQuoteHistoryEntry(oQuoteWFInfo.QuoteID, HistoryAction.WorkflowStarted, this.m_oAppObject.User, "Workflow started"));
            // The history entry is added before this save, so it is stored together with the
            // workflow.
            WorkflowHelperShared.SaveQuoteWFInfo(oQuoteWFInfo, m_oAppObject);
            // A null return tells the caller the workflow started.
            WorkflowHelperShared.UpdateQuoteObjectAfterStartWorkflow(quote, oQuoteWFInfo);
            return null;
        }

        /// <summary>
        /// As a side effect, a successful call leaves the quote exclusively locked for the current
        /// user, so the caller must later call UnlockQuote. userName is written only when the lock
        /// fails.
        /// </summary>
        public bool CheckQuoteLock(Guid quoteID, ref string userName)
        {
            // try to lock quote
            // if can lock, return false, quote locked
            // if can't return true
            if (!this.m_oAppObject.DataAccess.LockQuoteExclusive(quoteID, this.m_oAppObject.User.UserID))
            {
                userName = this.m_oAppObject.DataAccess.GetLockUserName(quoteID);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true whatever the data layer does, so the result carries no information.
        /// </summary>
        public bool UnlockQuote(Guid quoteID)
        {
            this.m_oAppObject.DataAccess.UnlockQuote(quoteID, this.m_oAppObject.User.UserID);
            return true;
        }

        /// <summary>
        /// Returns the delegate's answer, or false when the helper was built without one.
        /// </summary>
        public bool DoOpenQuote(Guid quoteID)
        {           
            if (OpenQuote != null)
                return OpenQuote(quoteID);
            return false;
        }

        /// <summary>
        /// <para>This method fills in the WorkflowGroupList object with a group of WorkflowGroup objects.</para>
        /// <para>Each WorkflowGroup object represents a group that has been defined in the database.</para>
        /// </summary>
        /// <returns>Returns a WorkflowGroupList object</returns>
        public WorkflowGroupList GetAllWorkflowGroups()
        {
           // Reads the groups straight from the data layer, so each call fetches a fresh list.
           return this.m_oAppObject.DataAccess.GetAllWorkflowGroups();
        }
        
        /// <summary>
        /// ViewNotifications is passed so that the shared code can show or silently apply follow-on
        /// notifications. The engineering flag may be set through the reference.
        /// </summary>
        public StartTaskResult CompleteTask(QuoteWFInfo oQuoteWFInfo, QuoteTask oTask, bool startingWF)
        {
            return WorkflowHelperShared.CompleteTask(oQuoteWFInfo, oTask, startingWF,
                                              ref m_bEngineeringComplete, m_oCurrentQuote, m_oAppObject,
                                              ViewNotifications, this.OrderQuote);
        }

        /// <summary>
        /// Uses the same callbacks and shared flag as CompleteTask, applied to every on-order task
        /// of the workflow.
        /// </summary>
        public StartTaskResult CompleteAllOnOrderTasks(QuoteWFInfo quoteWorkflow)
        {
            return WorkflowHelperShared.CompleteAllOnOrderTasks(quoteWorkflow, ref m_bEngineeringComplete,
                m_oCurrentQuote, m_oAppObject, ViewNotifications, this.OrderQuote);
        }

        /// <summary>
        /// Finishes a task with the status given in eResult, using the same callbacks and shared
        /// state as CompleteTask.
        /// </summary>
        public void FinishCompletingOrDismissingTask(QuoteWFInfo oQuote, QuoteTask oTask, bool startingWF, 
                                                     QuoteTaskStatuses eResult)
        {
            WorkflowHelperShared.FinishCompletingOrDismissingTask(oQuote, oTask, startingWF, eResult, ref m_bEngineeringComplete,
                                              m_oCurrentQuote, m_oAppObject, ViewNotifications, this.OrderQuote);
        }

        public bool ViewTaskInfo(QuoteWFInfo oQuote, QuoteTask oTask, bool bReadOnly)
        {
            bool bRetValue = false;

            // The full group list is loaded both to check security here and to pass to the edit
            // form.
            WorkflowGroupList workflowGroups = m_oAppObject.DataAccess.GetAllWorkflowGroups();
            WorkflowGroup oGroup = workflowGroups[oTask.GroupID];
            // Read-only is forced when the task's group exists and the user has neither that
            // group's security setting nor workflow-admin rights. If the group is not found, this
            // check is skipped.
            if (oGroup != null && !m_oAppObject.User.ValidateSecurity(oGroup.SecuritySetting)
                && !m_oAppObject.User.ValidateSecurity("WorkflowAdmin"))
                bReadOnly = true;

            // This check is separate from the admin check above, so even a workflow admin without
            // quote-modify rights gets a read-only form.
            if (!m_oAppObject.User.ValidateSecurity("WorkflowCanModifyQuote"))
                bReadOnly = true;

            string sLineItemNumber = "";
            string sLineItemDesc = "";
            bool isLineItemChildLine = false;
            // The child-line flag is filled in but only the line number is given to the form.
            GetLineItemInfo(oTask, ref sLineItemNumber, ref sLineItemDesc, ref isLineItemChildLine);
            FormEditWorkflowTask oEditTask = new FormEditWorkflowTask(oTask, oQuote, workflowGroups, oTask.IsAdHoc, bReadOnly, GetUnavailableDatesForQuote(oQuote), sLineItemNumber);
            oEditTask.Icon = this.Icon;
            // Lets the form ask for a preview of a change's knock-on notifications. The handler is
            // removed before Dispose so the form keeps no reference to this helper.
            oEditTask.PreviewTaskChange += this.PreviewNotifications;
            DialogResult ret = oEditTask.ShowDialog();
            // Yes means the form collected task changes to apply through the shared change
            // routine, using the task's silent setting. OK means the task was edited in place. Any
            // other result returns false.
            if (ret == DialogResult.Yes)
            {
                // apply task to dates
                WorkflowHelperShared.CompleteTaskChanges(oQuote, oEditTask.TaskChanges, false, this.m_oAppObject,
                                                  ViewNotifications, oTask.IsSilentProcess);
                bRetValue = true;
            }
            else if (ret == DialogResult.OK)
            {
                bRetValue = true;
                if (oTask.IsAdHoc)
                {
                    // the end date has changed and also applied to quote - recalculate others
                    if (oTask.EndDate.Subtract(oQuote.CompletionDate).Days > 0)
                    {
                        
                        // Dates are recalculated only when an ad hoc task now ends at least one
                        // whole day after the completion date. For example, an end date two days
                        // after the completion date gives Days of 2, while a difference of half a
                        // day truncates to 0 and nothing is recalculated.
                        WorkflowHelperShared.UpdateQuoteWorkflow(oQuote, GetUnavailableDatesForQuote(oQuote));
                    }                    
                }
            }
            oEditTask.PreviewTaskChange -= this.PreviewNotifications;
            oEditTask.Dispose();
            return bRetValue;
        } 

        public void DoCompleteNotification(QuoteWFInfo oQuote, Notification oNote)
        {
            WorkflowHelperShared.DoCompleteNotification(oQuote, oNote, m_oAppObject);
        }

        public bool ViewNotifications(QuoteWFInfo oQuote, NotificationList alNotes, bool readOnly, bool isSilent)
        {
            bool bRetValue = false;
            // An empty list returns false at once and shows no form.
            if (alNotes.Count > 0)
            {
                // Silent mode applies every notification without asking. It then drops them from
                // the quote and keeps only the remaining notifications that still have triggered
                // children; for example, of three left, one with an empty child list is removed.
                if (isSilent)
                {
                    CompleteNotifications(oQuote, alNotes);
                    foreach (Notification oNote in alNotes)
                        oQuote.Notifications.RemoveNotification(oNote);
                    alNotes = new NotificationList();
                    foreach (Notification oNote in oQuote.Notifications)
                    {
                        if (oNote.NotificationList.Count > 0)
                            alNotes.Add(oNote);
                    }
                    oQuote.Notifications = alNotes;
                    bRetValue = true;
                }
                else
                {
                    // The form's Accept event applies the notifications through
                    // CompleteNotifications while the form is still open.
                    FormViewNotifications oEditNotes = new FormViewNotifications(oQuote, alNotes, readOnly);
                    oEditNotes.Icon = this.Icon;
                    oEditNotes.Accept += this.CompleteNotifications;
                    // Only an OK result removes the notifications the form reports as handled and
                    // prunes childless ones, in the same way as the silent path.
                    if (oEditNotes.ShowDialog() == DialogResult.OK)
                    {
                        foreach (Notification oNote in oEditNotes.RemovedNotifications)
                            oQuote.Notifications.RemoveNotification(oNote);
                        alNotes = new NotificationList();
                        foreach (Notification oNote in oQuote.Notifications)
                        {
                            if (oNote.NotificationList.Count > 0)
                                alNotes.Add(oNote);
                        }
                        oQuote.Notifications = alNotes;
                        bRetValue = true;
                    }
                    // The handler is removed before Dispose, as in ViewTaskInfo.
                    oEditNotes.Accept -= this.CompleteNotifications;
                    oEditNotes.Dispose();
                }
            }
            return bRetValue;    
        }

        public bool AddAdHocTask(QuoteWFInfo oQuote, DateTime suggestedDate, int suggestedRow)
        {
            // add new task
            bool bResult;
            bool bRetValue = false;
            // The loop shows the task picker again whenever the user cancels the edit form.
            // Cancelling the picker itself leaves bResult true and ends the loop with false.
            do
            {
                bResult = true;
                FormSelectTask oSelectTask = new FormSelectTask(m_oAppObject, oQuote.Tasks);
                oSelectTask.Icon = this.Icon;
                if (oSelectTask.ShowDialog() == DialogResult.OK)
                {
                    Task oTask = oSelectTask.SelectedTask;
                    QuoteTask oQuoteTask = new QuoteTask(oQuote.QuoteID, oQuote.QuoteNumber,
                        new WorkflowTask(oTask));

                    oQuoteTask.StartDate = suggestedDate;
                    // Day offset from the workflow start in whole days; a suggested date three
                    // days after the quote's start gives StartDay 3.
                    oQuoteTask.StartDay = suggestedDate.Subtract(oQuote.StartDate).Days;
                    // Sets the deadline to the last day index of the workflow, so a workflow of 10
                    // total days gives DeadlineDay 9.
                    oQuoteTask.DeadlineDay = oQuote.TotalDays - 1;
                    oQuoteTask.Length = 1;
                   
                    oQuoteTask.Row = suggestedRow;
                    oQuoteTask.IsAdHoc = true;
                    oQuoteTask.Status = QuoteTaskStatuses.Active;
                    
                    WorkflowGroupList workflowGroups = m_oAppObject.DataAccess.GetAllWorkflowGroups();
                    // The new task opens editable and flagged as ad hoc. It has not been added to
                    // the quote yet, so cancelling leaves the quote unchanged.
                    FormEditWorkflowTask oEditTask = new FormEditWorkflowTask(oQuoteTask, oQuote, workflowGroups, true, false, GetUnavailableDatesForQuote(oQuote));
                    oEditTask.Icon = this.Icon;
                    if (oEditTask.ShowDialog() == DialogResult.OK)
                    {
                        // The task is added only after the edit is accepted, and its deadline is
                        // then recalculated against the quote's total days.
                        oQuote.Tasks.Add(oQuoteTask);
                        oQuote.Tasks.CalculateDeadline(oQuoteTask, oQuote.TotalDays);
                       
                        // Dates are recalculated with the new task in place before the history
                        // entry is recorded.
                        WorkflowHelperShared.UpdateQuoteWorkflow(oQuote, GetUnavailableDatesForQuote(oQuote));
                        bRetValue = true;
                        oQuote.HistoryEntries.Add(WorkflowHelperShared.CreateQuoteHistoryEntry(oQuote.QuoteID, HistoryAction.TaskAdded, m_oAppObject.User, "Ad hoc task '" + oQuoteTask.Name + "' add to workflow"));
                    }
                    else
                        bResult = false;
                    oEditTask.Dispose();
                }
                oSelectTask.Dispose();
            } while (!bResult);

            return bRetValue;       
        }

        public bool AddAdHocLink(QuoteWFInfo oQuote, QuoteTask oParent, QuoteTask oChild)
        {
            FormEditWorkflowLink oEditLink = new FormEditWorkflowLink(oParent, oChild);
            oEditLink.Icon = this.Icon;
            if (oEditLink.ShowDialog() == DialogResult.OK)
            {
                QuoteWFLink oQuoteLink = new QuoteWFLink();
                oQuoteLink.ParentTask = oParent;
                oQuoteLink.ChildTask = oChild;
                oQuoteLink.Type = oEditLink.SelectedType;
                oQuoteLink.SameDayAllowed = oEditLink.SameDayAllowed;
                oQuoteLink.IsAdHoc = true;

                // The link is stored on the quote and also on both tasks as each other's parent or
                // child ID, so both views of the relationship stay in step.
                oQuote.TaskLinks.Add(oQuoteLink);

                oParent.ChildTasks.Add(oChild.TaskID);
                oChild.ParentTasks.Add(oParent.TaskID);
                // Both deadlines are recalculated because the new link constrains each task.
                oQuote.Tasks.CalculateDeadline(oParent, oQuote.TotalDays);
                oQuote.Tasks.CalculateDeadline(oChild, oQuote.TotalDays);

                NotificationList alNotes = new NotificationList();
                // The move notification depends on the link. For an ad hoc parent, the parent is
                // 'moved' to its own start date. Otherwise the child moves to the parent's end
                // date when same-day is allowed, or to the next day: a parent ending on day 5
                // moves the child to day 6.
                if (oParent.IsAdHoc)
                {
                    alNotes.Add(new Notification(oQuote.QuoteID, oQuote.QuoteNumber, oParent, oParent.Name, NotificationActions.Move, oParent.StartDate, oParent.StartDate));
                }
                else if (oQuoteLink.SameDayAllowed)
                {
                    alNotes.Add(new Notification(oQuote.QuoteID, oQuote.QuoteNumber, oChild, oChild.Name, NotificationActions.Move, oChild.StartDate, oParent.EndDate));
                }
                else
                {
                    alNotes.Add(new Notification(oQuote.QuoteID, oQuote.QuoteNumber, oChild, oChild.Name, NotificationActions.Move, oChild.StartDate, oParent.EndDate.AddDays(1)));
                }
                // Applies the move and any follow-on notifications through the usual change
                // routine, not in silent mode.
                WorkflowHelperShared.CompleteTaskChanges(oQuote, alNotes, false, this.m_oAppObject, ViewNotifications, false);

                QuoteTaskList oTaskList = new QuoteTaskList();
                oTaskList.Add(oParent);
                oTaskList.Add(oChild);
                // Only the two linked tasks have their statuses rechecked.
                WorkflowHelperShared.CheckTaskStatuses(oQuote, oTaskList);
                return true;
            }
            return false;
        }

        public void CompleteTaskChanges(QuoteWFInfo oQuote, NotificationList alNotes, bool startingWF)
        {
            // Public entry to the shared change routine with this helper's notification viewer and
            // silent mode off.
            WorkflowHelperShared.CompleteTaskChanges(oQuote, alNotes, startingWF, this.m_oAppObject, this.ViewNotifications, false);
        }

        public void CancelLineItemEngineering(QuoteWFInfo oQuoteInfo, QuoteTask oTask, bool fromQuote)
        {
           // Uses the current quote and the order callback held by this helper. The workflow
           // record is saved here only when the cancel did not come from the quote screen.
           WorkflowHelperShared.CancelLineItemEngineering(oQuoteInfo, oTask, m_oCurrentQuote, m_oAppObject, ViewNotifications, OrderQuote);
            if (!fromQuote)
            {
                WorkflowHelperShared.SaveQuoteWFInfo(oQuoteInfo, m_oAppObject);
            }
        }

        /// <summary>
        /// Handler for the notification form's Accept event. Each notification is applied in list
        /// order, then dates are recalculated once against the quote's unavailable dates.
        /// </summary>
        void CompleteNotifications(QuoteWFInfo oQuote, NotificationList alNotes)
        {
            QuoteTaskList oTaskList = new QuoteTaskList();
            foreach (Notification oNote in alNotes)
            {
                WorkflowHelperShared.CompleteNotification(oQuote, oNote, ref oTaskList);
            }
            WorkflowHelperShared.UpdateQuoteWorkflow(oQuote, GetUnavailableDatesForQuote(oQuote));
        }

        void PreviewNotifications(QuoteWFInfo oQuote, NotificationList alNotes)
        {
            // check triggered ones
            int count = 0;
            foreach (Notification oNote in alNotes)
            {
                // Each note's triggered list is cleared before being rebuilt, so repeated previews
                // do not pile up duplicate entries. These lists stay on the notes after the
                // preview.
                oNote.NotificationList.Clear();
                oNote.NotificationList.AddRange(WorkflowHelperShared.GetTriggeredNotifications(oQuote, oNote, GetUnavailableDatesForQuote(oQuote)));
                count += oNote.NotificationList.Count;
            }
            // When no note triggers anything, a message is shown instead of an empty form.
            if (count == 0)
            {
                ZALDETIABox.Show(WorkflowProjectResource.Strings.NoEffectsGenerated, WorkflowProjectResource.Strings.Preview);
                return;
            }
            // The preview form is always read-only, so it cannot apply changes.
            FormViewNotifications oEditNotes = new FormViewNotifications(oQuote, alNotes, true);
            oEditNotes.Icon = this.Icon;
            oEditNotes.ShowDialog();
            oEditNotes.Dispose();
        }

        #endregion

        #region WorkflowEvents

        /// <summary>
        /// Signature used by the first constructor to open a quote by its ID; its bool result is
        /// returned by DoOpenQuote.
        /// </summary>
        public delegate bool OpenQuoteDelegate(Guid quoteID);

        /// <summary>
        /// Passed to the shared completion and cancel routines as their order callback. It is null
        /// when nothing has subscribed.
        /// </summary>
        public event ZALDETIA.HelperClasses.WorkflowHelperShared.OnOrderQuote OrderQuote;

        #endregion

        #region Event handlers for Engineering and Custom Process variations

        /// <summary>
        /// Event handler form of CancelLineItemEngineering; the arguments decide which task is
        /// cancelled and whether the workflow is saved.
        /// </summary>
        public void CancelEngineering(object sender, TormeVex.WorkflowEventArgs args)
        {
            CancelLineItemEngineering(args.QuoteInfo, args.QuoteTask, args.FromQuote);
        }
        public void CompleteCustomTask(object sender, TormeVex.WorkflowEventArgs args)
        {
            StartTaskResult result = CompleteTask(args.QuoteInfo, args.QuoteTask, false);
            // The assignment copies result.Success into args.TaskCompleted and the branch then
            // tests that value.
            if (args.TaskCompleted = result.Success)
            {
                // Read after CompleteTask because the completion may have set the shared flag by
                // reference.
                args.EngineeringCompleted = m_bEngineeringComplete;
                // Saves the workflow record only when the event did not come from the quote
                // screen.
                if (!args.FromQuote)
                    SaveQuoteWFInfo(args.QuoteInfo);
            }
            else
                if (!String.IsNullOrEmpty(result.Message))
                    ZALDETIABox.Show(result.Message, WorkflowProjectResource.Strings.Warning);

        }
        #endregion

    }
}
