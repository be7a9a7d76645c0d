/*
 * Lists the current user's workflow tasks in an iGrid, one page at a time, grouped by a chosen
 * field and filtered by workflow group and by status checkboxes. Initialize must run after the
 * WorkflowHelper setter; it fills both combo boxes, adds the configured custom columns, restores
 * the saved column order and sort, and then calls RefreshQueue. RefreshQueue calls DisplayTaskTab,
 * which fetches a page through GetQuoteTasksForUser by direct SQL or by web service, filters it on
 * the client, and stores each task object in its row's Tag. The toolbar buttons and the context
 * menu share handlers that read that Tag, check the quote lock, act through the helper and reload
 * while keeping collapsed groups. Grouping, sort and column order are saved on Leave and on
 * Dispose, and only when they changed.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.HelperClasses;
using WeltaRia;
using WeltaRia.WebCommon;
using ZALDETIA.WorkflowProject;
using SolvaNor;
using GarbeLia;
using GarvaFen;
using PrineDex;
using LorriTro;
using FenveTor;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;

namespace TorraTo.Modules.Workflow
{
    public partial class WorkflowTaskTabPage : UserControl
    {
        /// <summary>
        /// Raised with the selected task's quote ID when the selection changes, and with Guid.Empty
        /// on every RefreshQueue so listeners can clear their own selection.
        /// </summary>
        public event QuoteSelectionChangeEventHandler OnSelectQuote;
        /// <summary>
        /// Raised by the context menu's view-quote item, passing that item's sender and arguments
        /// through unchanged.
        /// </summary>
        public event ViewQuoteDiagramClickEventHandler OnViewQuoteDiagramClick;

        /// <summary>
        /// Created in Initialize; used for the task query and the process-queue calls whenever
        /// WorkflowHelperShared.UseRDASQL returns false.
        /// </summary>
        private IAlveVioWebService m_oAlveVioWebService;

        /// <summary>
        /// Set through the WorkflowHelper property; Initialize returns at once while this is null,
        /// so the setter has to run first.
        /// </summary>
        private WorkflowHelper m_oWFHelper;
        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// Loaded in Initialize and kept as the baseline that SaveWorkflowTaskPreference compares
        /// against; it stays null if Initialize returned early, and saving is then skipped.
        /// </summary>
        private WorkFlowTaskPreference m_oWorkFlowTaskPreference;

        /// <summary>
        /// Keys of the configured custom fields, sent with every task query so the returned tasks
        /// carry values for these columns.
        /// </summary>
        private List<string> m_oCustomFields = new List<string>();
        /// <summary>
        /// True for the whole of Initialize, so selection and filter events raised while controls
        /// are being filled do not start extra reloads.
        /// </summary>
        bool m_bLoading;
        bool m_bReadOnly;
        /// <summary>
        /// Paging state: m_iIndexTasks is the zero-based offset of the first task on the page,
        /// m_iPageSizeTasks the number of tasks asked for per page.
        /// </summary>
        private int m_iPageSizeTasks;
        private int m_iIndexTasks;

        private const string WORKFLOW_TASK_TAB_NAME = "tpWorkflowTask";
        /// <summary>
        /// Looked up by a task's GroupID in the client-side filter and in the permission checks;
        /// reloaded in Initialize and on every RefreshQueue.
        /// </summary>
        private WorkflowGroupList m_alGroups;

        #region AlvevioCustom

        /// <summary>
        /// Parsed from the application's custom XML; its filter fields become grouping options,
        /// extra grid columns and custom cell values.
        /// </summary>
        private LorriTro.LorriTro m_oAlvevioConfig;
        private const string NOT_AVAILABLE = "N/A";
        private ProgrammingPoints m_oProgrammingPoints = new ProgrammingPoints();
        #endregion

        public WorkflowTaskTabPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// readOnly turns off the actions that change a task and is also passed on to the task info
        /// dialog.
        /// </summary>
        public void Initialize(bool readOnly, clsApplicationObject oAppObject)
        {
            // With no helper nothing is set up, the preference included, so later saves do
            // nothing.
            if (m_oWFHelper == null) return;

            m_oAlveVioWebService = m_oProgrammingPoints.CreateAlveVioCustomCPServicesWCF(oAppObject);

            m_oAlvevioConfig = new LorriTro.LorriTro(oAppObject.AppConfig.CustomXML);

            m_oAppObject = oAppObject;

            m_bLoading = true;
            m_bReadOnly = readOnly;

            #region grouping options

            // The grouping list holds the configured filter fields first, then one entry per
            // QuoteTaskSortOptions value whose display name and filter key are both the enum name.
            WorkflowFieldList aList = new WorkflowFieldList();
            aList.AddRange(m_oAlvevioConfig.WorkFlowFilterFields);


            //Grid fields for workflow
            cmboTaskViews.Items.Clear();

            //Add task views
            foreach (QuoteTaskSortOptions option in Enum.GetValues(typeof(QuoteTaskSortOptions)))
            {
                var value = new WorkflowField();
                value.WorkflowFieldName = value.WorkflowFilterField = option.ToString();
                
                aList.Add(value);
            }

            // The selected WorkflowField's filter key is used in DisplayTaskTab as the grid's
            // group column and as the query's sort option; binding raises SelectedIndexChanged,
            // which m_bLoading keeps from reloading.
            cmboTaskViews.DataSource = aList;
            cmboTaskViews.DisplayMember = "WorkflowFieldName";
            cmboTaskViews.ValueMember = "WorkflowFilterField";
            m_oWorkFlowTaskPreference = WorkFlowTaskPreferenceHelper.LoadData();

            // The saved grouping is restored by matching filter keys; when no entry matches, the
            // selection the binding made is kept.
            if (!string.IsNullOrEmpty(m_oWorkFlowTaskPreference.GroupTaskBy))
            {
                foreach (WorkflowField item in cmboTaskViews.Items)
                {
                    if (item.WorkflowFilterField == m_oWorkFlowTaskPreference.GroupTaskBy)
                    {
                        cmboTaskViews.SelectedItem = item;
                        break;
                    }
                }
            }
            else
            {
                // With no saved grouping the first entry is chosen, then replaced by the entry
                // named "Shipping Branch" if there is one.
                cmboTaskViews.SelectedIndex = 0;

                foreach (WorkflowField item in cmboTaskViews.Items)
                {
                    if (item.WorkflowFieldName == "Shipping Branch")
                    {
                        cmboTaskViews.SelectedItem = item;
                        break;
                    }
                }
            }

            #endregion

            #region groupname filter
            cmboGroups.Items.Clear();

            // Only groups the user passes security for, or all of them for a workflow admin, are
            // offered in the group filter.
            m_alGroups = m_oWFHelper.GetAllWorkflowGroups();
            foreach (WorkflowGroup oGroup in m_alGroups)
                if (m_oWFHelper.User.ValidateSecurity(oGroup.SecuritySetting) || m_oWFHelper.User.ValidateSecurity(Permissions.WorkflowAdmin))
                    cmboGroups.Items.Add(oGroup);
            

            // "All" is inserted at index 0 only when more than one group is listed; DisplayTaskTab
            // reads index 0 as no group filter, so a single listed group at index 0 gives no
            // filter too, and with no groups the combo stays empty and disabled.
            if (cmboGroups.Items.Count > 1)
            {
                cmboGroups.Items.Insert(0, "All");
                cmboGroups.Enabled = true;
            }
            else
            {
                cmboGroups.Enabled = false;
            }
            #endregion

            //Initialize bottom checkboxes
            chbxShowAllTasks.Checked = false;
            // The show-all box is unchecked and hidden here, so the client-side filtering in
            // DisplayTaskTab stays on unless the box is changed from code.
            chbxShowAllTasks.Visible = false;

            if (cmboGroups.Items.Count > 0)
                cmboGroups.SelectedIndex = 0;

            // Paging starts at the first task, using the page size shown in the numeric control
            // (100 from the designer unless resources change it).
            m_iIndexTasks = 0;
            m_iPageSizeTasks = (int)nudPageSizeTasks.Value;

            btnViewTaskHistory.Visible = false;
            btnClaimTask.Visible = false;
            btnUnclaimTask.Visible = false;

            // SelectionChanged and the context menu also check m_bReadOnly before offering
            // complete or dismiss, so these stay off for every selection.
            if (m_bReadOnly)
            {
                btnClaimTask.Enabled = false;
                btnCompleteTask.Enabled = false;
                btnDismissTask.Enabled = false;
                btnUnclaimTask.Enabled = false;

                completeTaskToolStripMenuItem.Visible = false;
                claimTaskToolStripMenuItem.Visible = false;
                unclaimTaskToolStripMenuItem.Visible = false;
            }

            // Create grid columns from configuration
            foreach (WorkflowField column in m_oAlvevioConfig.WorkFlowFilterFields)
            {
                // Field3 is inserted at column index 0 and Field8 at index 1; every other
                // configured field is appended after the designer's columns in configuration
                // order.
                if (column.WorkflowFilterField == "Field3")
                {
                    // First
                    iGridTasks.Cols.Insert(0, column.WorkflowFilterField, column.WorkflowFieldName);
                }
                else if (column.WorkflowFilterField == "Field8")
                {
                    // Second
                    iGridTasks.Cols.Insert(1, column.WorkflowFilterField, column.WorkflowFieldName);

                    // Need to sort the because it's a date column.
                    iGridTasks.Cols["Field8"].SortType = iGSortType.ByAuxValue;
                }
                else
                {
                    iGridTasks.Cols.Add(column.WorkflowFilterField, column.WorkflowFieldName);
                }

                // Default all to wider column size.
                iGridTasks.Cols[column.WorkflowFilterField].MinWidth = 100;
                // The same keys are used to fill custom cells in DisplayTaskTab, so each
                // configured field must have a matching grid column.
                m_oCustomFields.Add(column.WorkflowFilterField);
            }

            #region WorkFlow Group Columns
            // Saved columns are comma-separated "key:order" pairs, e.g. "Name:0,Type:2"; the first
            // pair for a key wins, keys with no grid column are skipped, and a pair without a
            // colon or with a non-numeric order throws.
            Dictionary<string, int> columnOrder = new Dictionary<string, int>();
            if (!string.IsNullOrEmpty(m_oWorkFlowTaskPreference.Columns))
            {
                List<string> columns = new List<string>(m_oWorkFlowTaskPreference.Columns.Split(','));

                foreach (var column in columns)
                {
                    var parts = column.Split(':');
                    if (!columnOrder.ContainsKey(parts[0]))
                    {
                        columnOrder.Add(parts[0], Convert.ToInt32(parts[1]));
                    }
                }

                // Pairs are applied in ascending order of their saved position; e.g.
                // "Type:2,Name:0" sets Name's Order to 0 before Type's to 2.
                Dictionary<string, int> sortedDict = (from entry in columnOrder orderby entry.Value ascending select entry)
            .ToDictionary(pair => pair.Key, pair => pair.Value);

                foreach (var col in sortedDict.Keys)
                {
                    if (iGridTasks.Cols.Cast<iGCol>().Any(c => c.Key == col))
                        iGridTasks.Cols[col].Order = sortedDict[col];
                }
            }
            #endregion

            #region WorkFlow Group Sorting
            // Saved sort is comma-separated "columnIndex:iGSortOrder name" pairs, e.g.
            // "3:Ascending", and replaces the grid's existing sort; the indexes refer to the
            // column collection as it stands after the custom columns were added.
            if (!string.IsNullOrEmpty(m_oWorkFlowTaskPreference.SortOrder))
            {
                iGridTasks.SortObject.Clear();

                // Loop over saved sort order and add into grid sort order
                foreach (string sortemp in new List<string>(m_oWorkFlowTaskPreference.SortOrder.Split(',')))
                {
                    string[] parts = sortemp.Split(':');
                    iGridTasks.SortObject.Add(Convert.ToInt32(parts[0]), (iGSortOrder)Enum.Parse(typeof(iGSortOrder), (parts[1])));
                }
            }
            #endregion

            // The first load runs while m_bLoading is still true, so selection events from filling
            // the grid are ignored; the Leave handler is attached only once setup is done.
            RefreshQueue();
            m_bLoading = false;
            this.Leave += new EventHandler(WorkflowTaskTabPage_Leave);
        }

        /// <summary>
        /// Write-only; RefreshQueue, DisplayTaskTab and every task action read the helper, so it
        /// must be set before Initialize.
        /// </summary>
        public WorkflowHelper WorkflowHelper
        {
            set { m_oWFHelper = value; }
        }

        /// <summary>
        /// Turns off every task action until SelectionChanged enables them again for a newly
        /// selected row, reloads the groups used by the filters, and redraws the current page.
        /// </summary>
        public void RefreshQueue()
        {
            //Clear the buttons
            btnCompleteTask.Enabled = false;
            btnDismissTask.Enabled = false;
            btnViewTaskInfo.Enabled = false;
            btnViewTaskHistory.Enabled = false;
            btnClaimTask.Enabled = false;
            btnUnclaimTask.Enabled = false;

            m_alGroups = m_oWFHelper.GetAllWorkflowGroups();

            DisplayTaskTab();
            if (OnSelectQuote != null)
                OnSelectQuote(Guid.Empty);
        }

        /// <summary>
        /// Remembers the row text of each collapsed top-level row, reloads, then collapses rows
        /// whose text matches again; groups that are new after the reload stay expanded.
        /// </summary>
        public void RefreshQueueKeepCollapsedRows()
        {
            List<string> collapsedRowsGuid = new List<string>();

            foreach (iGRow item in iGridTasks.Rows)
            {
                if (item.Level == 0 && !item.Expanded)
                    collapsedRowsGuid.Add(Convert.ToString(item.RowTextCell.Value));
            }

            RefreshQueue();

            foreach (iGRow item in iGridTasks.Rows)
            {
                if (item.Level == 0 &&
                    collapsedRowsGuid.Contains(Convert.ToString(item.RowTextCell.Value)))
                {
                    item.Expanded = false;
                }
            }

            collapsedRowsGuid.Clear();
        }

        /// <summary>
        /// Rebuilds the grid for the current page: sets grouping by the selected field, fetches the
        /// page, filters and fills rows, updates the paging label and buttons, then sorts and
        /// groups with layout suspended throughout.
        /// </summary>
        private void DisplayTaskTab()
        {
            iGridTasks.SuspendLayout();

            iGridTasks.Rows.Clear();
            CALRILINQuoteTaskList aTasks;
            var nValue = decimal.Zero;

            // Index 0, meaning "All" or the only listed group, and no selection both leave
            // iGroupID at 0, which means no group filter.
            int iGroupID = 0;
            //Get the groupname
            if (cmboGroups.SelectedIndex > 0)
                iGroupID = ((WorkflowGroup)cmboGroups.SelectedItem).GroupID;
            // A grouping entry must be selected; its filter key serves both as the group column
            // and as the query's sort option.
            WorkflowField selItem = (WorkflowField)cmboTaskViews.SelectedItem;

            //Do the first column grouping
            iGridTasks.GroupObject.Clear();

            iGridTasks.GroupObject.Add(selItem.WorkflowFilterField);

            // The wait cursor covers only the fetch, not filling the grid.
            Cursor = Cursors.WaitCursor;

            //Update the list
            aTasks = GetQuoteTasksForUser(iGroupID, chbxShowInactive.Checked, chbxShowFinished.Checked, m_iIndexTasks, m_iPageSizeTasks, selItem.WorkflowFilterField);

            Cursor = Cursors.Default;


            //Create the taskrows for the quote
            foreach (CALRILINQuoteTask oTask in aTasks)
            {
                //Check to see if this task should be in the queue or not
                bool bShow = true;
                // With show-all off, tasks are also dropped on the client: subtasks, deactivated
                // tasks, finished or inactive ones as the boxes say, tasks of another group when
                // one is chosen, and for non-admins with no group chosen, tasks of groups they
                // lack security for. A GroupID of 0 passes both group checks. Dropped tasks still
                // count toward the page, so a page can show fewer rows than its label's range.
                if (!chbxShowAllTasks.Checked)
                {
                    if (oTask.Type == TaskTypes.SubTask)
                        bShow = false;
                    else if (oTask.Status == QuoteTaskStatuses.Deactivated)
                        bShow = false;
                    else if (!chbxShowFinished.Checked && (oTask.Status == QuoteTaskStatuses.Completed || oTask.Status == QuoteTaskStatuses.Dismissed))
                        bShow = false;
                    else if (!chbxShowInactive.Checked && oTask.Status == QuoteTaskStatuses.Inactive)
                        bShow = false;
                    else if (iGroupID > 0 && oTask.GroupID > 0 && oTask.GroupID != iGroupID)
                        bShow = false;
                    else if (!m_oWFHelper.User.ValidateSecurity(Permissions.WorkflowAdmin) && iGroupID == 0 && oTask.GroupID > 0 && !m_oWFHelper.User.ValidateSecurity(m_alGroups[oTask.GroupID].SecuritySetting))	//don't show tasks for groups the user isn't a part of
                        bShow = false;
                }

                if (bShow)
                {
                    //Create the task in the grid
                    iGRow gridRow = iGridTasks.Rows.Add();
                    // Every action handler, CustomGroupValue and AfterAutoGroupRowCreated read the
                    // task back from this Tag.
                    gridRow.Tag = oTask; //This is the entire task object

                    gridRow.Cells["Name"].Value = oTask.Name;
                    gridRow.Cells["Type"].Value = oTask.Type.ToString();
                    // The cell first holds the enum value and then an arrow for Low, Medium or
                    // High; AfterAutoGroupRowCreated puts the enum value back into the group row
                    // text.
                    gridRow.Cells["Priority"].Value = oTask.Priority;
                    
                    if (oTask.Priority == QuoteTaskPriorities.Low) gridRow.Cells["Priority"].Value = "▼";
                    else if (oTask.Priority == QuoteTaskPriorities.Medium) gridRow.Cells["Priority"].Value = "◄";
                    else if (oTask.Priority == QuoteTaskPriorities.High) gridRow.Cells["Priority"].Value = "▲";
                    gridRow.Cells["QuoteNumber"].Value = oTask.QuoteNumber;
                    // Quote numbers sort by a decimal made by turning dashes into dots, e.g.
                    // "1024-3" becomes 1024.3 and sorts above "1024-12" at 1024.12; a number that
                    // does not parse sorts as 0.
                    if (decimal.TryParse(oTask.QuoteNumber.Replace('-', '.'), NumberStyles.Number, CultureInfo.InvariantCulture, out nValue))
                        gridRow.Cells["QuoteNumber"].AuxValue = nValue;
                    else
                        gridRow.Cells["QuoteNumber"].AuxValue = 0;

                    // Both date columns show the short date text but sort by the DateTime in
                    // AuxValue, which matches the ByAuxValue sort type set in the designer.
                    gridRow.Cells["DeadlineDate"].Value = oTask.DeadlineDate.ToShortDateString();
                    gridRow.Cells["DeadlineDate"].AuxValue = oTask.DeadlineDate;
                    gridRow.Cells["StartDate"].Value = oTask.StartDate.ToShortDateString();
                    gridRow.Cells["StartDate"].AuxValue = oTask.StartDate;

                    gridRow.Cells["Status"].Value = oTask.Status.ToString();

                    // These hidden columns use custom grouping; the values stored here are not
                    // used as group labels, which CustomGroupValue computes from the task's dates.
                    gridRow.Cells["Deadline"].Value = oTask.DeadlineDay;
                    gridRow.Cells["StartDay"].Value = oTask.StartDay;
                    gridRow.Cells["ClientName"].Value = oTask.ClientName;
                    gridRow.Cells["QuoteName"].Value = oTask.QuoteName;
                    gridRow.Cells["ProjectName"].Value = oTask.ProjectName;
                    gridRow.Cells["Notes"].Value = oTask.Notes;
                    gridRow.Cells["Triggers"].Value = oTask.Triggers;
                    gridRow.Cells["UserName"].Value = oTask.UserName;
                    gridRow.Cells["PONumber"].Value = oTask.PONumber;       // Custom PG-25
                    gridRow.Cells["WorkflowStartTime"].Value = oTask.WorkflowStartTime;       // Custom PG-25
                    
                    // Populate custom fileds
                    foreach (var column in m_oAlvevioConfig.WorkFlowFilterFields)
                    {
                        // Each configured field is read from CustomFields by key; Field8 is then
                        // shown as a short date with the DateTime as sort value, or keeps its raw
                        // text as sort value when it does not parse.
                        gridRow.Cells[column.WorkflowFilterField].Value = oTask.CustomFields[column.WorkflowFilterField];

                        if (column.WorkflowFilterField == "Field8")
                        {
                            // Convert string to date only.
                            DateTime date;
                            if (DateTime.TryParse(oTask.CustomFields[column.WorkflowFilterField], out date))
                            {
                                gridRow.Cells[column.WorkflowFilterField].Value = date.ToShortDateString();

                                gridRow.Cells[column.WorkflowFilterField].AuxValue = date;
                            }
                            else
                            {
                                gridRow.Cells[column.WorkflowFilterField].AuxValue = oTask.CustomFields[column.WorkflowFilterField];
                            }
                        }
                    }

                }
            }

            //Update the label
            int iEnd = m_iIndexTasks + m_iPageSizeTasks;
            // The range end is capped at the total, e.g. index 200, page size 100 and total 250
            // give "Tasks 201 - 250 of 250"; a total of 0 gives "Tasks 1 - 0 of 0".
            if (iEnd > aTasks.TotalTaskCount)
                iEnd = aTasks.TotalTaskCount;
            lblPageTasks.Text = "Tasks " + (m_iIndexTasks + 1).ToString() + " - " + iEnd.ToString() + " of " + aTasks.TotalTaskCount.ToString();

            //Set the prev / next
            if (m_iIndexTasks == 0)
                btnPrevTasks.Enabled = false;
            else
                btnPrevTasks.Enabled = true;
            // Next stays on only while tasks remain past this page, e.g. index 100, size 100 and
            // total 200 turn it off.
            if (m_iIndexTasks + m_iPageSizeTasks >= aTasks.TotalTaskCount)
                btnNextTasks.Enabled = false;
            else
                btnNextTasks.Enabled = true;

            iGridTasks.Sort();
            iGridTasks.Group();

            iGridTasks.ResumeLayout();
        }

        /// <summary>
        /// Completes the selected task only when it is Activated or ReOpened and CheckQuoteLock
        /// reports no other user. A process-queue entry under a fresh GUID exists while the helper
        /// completes the task; workflow info is saved only on success, after which the quote is
        /// unlocked and the entry deleted. The grid reloads only after a successful completion.
        /// </summary>
        private void btnCompleteTask_Click(object sender, EventArgs e)
        {
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;
                // Starts as failed, so both warning paths skip the reload at the end.
                var result = new StartTaskResult(false, "");
                string strUser = "";
                if (oTask.Status != QuoteTaskStatuses.Activated &&
                    oTask.Status != QuoteTaskStatuses.ReOpened)
                    MessageBox.Show(BraberenQuoteControlsResources.Strings.ThisTaskIsNotCurrentlyActiveOrIsAlreadyComplete, BraberenQuoteControlsResources.Strings.Warning);
                else if (m_oWFHelper.CheckQuoteLock(oTask.QuoteID, ref strUser))
                    MessageBox.Show(BraberenQuoteControlsResources.Strings.TheQuoteIsCurrentlyLockedBy + strUser + ".", BraberenQuoteControlsResources.Strings.CompleteTask);
                else
                {
                    //Lock the quote
                    var oQuoteInfo = m_oWFHelper.GetQuoteWFInfo(oTask.QuoteID);
                    var tmpTask = oQuoteInfo.Tasks.GetTaskByInstance(oTask.Instance);
                    Guid guid = Guid.NewGuid();

                    // Used by ProcessTasks and CheckForNewTasks
                    using (SqlConnection conn = new SqlConnection(m_oAppObject.AppConfig.SQLServerConnectionString))
                    {
                        conn.Open();
                        InsertIntoProcessQueue(guid,  oTask.QuoteID, conn);
                        result = m_oWFHelper.CompleteTask(oQuoteInfo, tmpTask, false);

                        if (result.Success)
                            m_oWFHelper.SaveQuoteWFInfo(oQuoteInfo);

                        m_oWFHelper.UnlockQuote(oTask.QuoteID);
                        DeleteProcessQueue(guid, conn);
                    }
                }

                if (result.Success)
                    RefreshQueueKeepCollapsedRows();
            }
        }

        /// <summary>
        /// Returns true on the direct SQL path once the call returns, and on the web service path
        /// only when the service reports Success.
        /// </summary>
        private bool InsertIntoProcessQueue(Guid id, Guid quoteID, SqlConnection conn)
        {
            bool bSuccess = false;
            if (WorkflowHelperShared.UseRDASQL(m_oAppObject))
            {
                CustomRemoteDataAccess.InsertIntoProcessQueue(id, quoteID, conn);
                bSuccess = true;
            }
            else
            {
                InsertIntoProcessQueueParameters param = new InsertIntoProcessQueueParameters();
                param.ID = id;
                param.QuoteID = quoteID;

                ServiceReturnCodeWrapper response = m_oAlveVioWebService.InsertIntoProcessQueue(param);
                if (response.ServiceReturnCode == ReturnCodes.Success)
                    bSuccess = true;
            }
            
            return bSuccess;
        }

        /// <summary>
        /// Uses the same two paths as InsertIntoProcessQueue and removes the entry by its ID alone.
        /// </summary>
        private bool DeleteProcessQueue(Guid id, SqlConnection conn)
        {
            bool bSuccess = false;
            if (WorkflowHelperShared.UseRDASQL(m_oAppObject))
            {
                CustomRemoteDataAccess.DeleteProcessQueue(id, conn);
                bSuccess = true;
            }
            else
            {
                DeleteProcessQueueParameters param = new DeleteProcessQueueParameters();
                param.ID = id;

                ServiceReturnCodeWrapper response = m_oAlveVioWebService.DeleteProcessQueue(param);
                if (response.ServiceReturnCode == ReturnCodes.Success)
                    bSuccess = true;
            }

            return bSuccess;
        }

        /// <summary>
        /// Dismisses the selected task under the same status and lock checks as completing, then
        /// always reloads, after a warning too.
        /// </summary>
        private void btnDismissTask_Click(object sender, EventArgs e)
        {
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;
                string strUser = "";
                if (oTask.Status != QuoteTaskStatuses.Activated && oTask.Status != QuoteTaskStatuses.ReOpened)
                    MessageBox.Show(BraberenQuoteControlsResources.Strings.ThisTaskIsNotCurrentlyActiveOrIsAlreadyComplete, BraberenQuoteControlsResources.Strings.Warning);
                else if (!m_oWFHelper.CheckQuoteLock(oTask.QuoteID, ref strUser))
                {
                    var oQuoteInfo = m_oWFHelper.GetQuoteWFInfo(oTask.QuoteID);
                    var tmpTask = oQuoteInfo.Tasks.GetTaskByInstance(oTask.Instance);
                    m_oWFHelper.FinishCompletingOrDismissingTask(oQuoteInfo, tmpTask, false, QuoteTaskStatuses.Dismissed);
                    m_oWFHelper.SaveQuoteWFInfo(oQuoteInfo);
                    m_oWFHelper.UnlockQuote(oTask.QuoteID);
                }
                else
                    MessageBox.Show(BraberenQuoteControlsResources.Strings.TheQuoteIsCurrentlyLockedBy + strUser + ".", BraberenQuoteControlsResources.Strings.CompleteTask);
                RefreshQueueKeepCollapsedRows();
            }
        }

        /// <summary>
        /// When no other user holds the lock, opens the task info as editable unless the control is
        /// read-only, saves workflow info if the dialog reports success, and unlocks. Otherwise the
        /// user is warned and the info opens read-only, with no save and no unlock. Double-clicking
        /// the grid runs this as well.
        /// </summary>
        private void btnViewTaskInfo_Click(object sender, EventArgs e)
        {
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;
                bool bSucceed = false;
                string strUser = "";

                if (!m_oWFHelper.CheckQuoteLock(oTask.QuoteID, ref strUser))
                {
                    var oQuoteInfo = m_oWFHelper.GetQuoteWFInfo(oTask.QuoteID);
                    var tmpTask = oQuoteInfo.Tasks.GetTaskByInstance(oTask.Instance);
                    bSucceed = m_oWFHelper.ViewTaskInfo(oQuoteInfo, tmpTask, m_bReadOnly);
                    if (bSucceed)
                        m_oWFHelper.SaveQuoteWFInfo(oQuoteInfo);
                    m_oWFHelper.UnlockQuote(oTask.QuoteID);
                }
                else
                {
                    MessageBox.Show(BraberenQuoteControlsResources.Strings.ThisQuoteIsLockedBy + strUser + BraberenQuoteControlsResources.Strings.AndIsReadOnly, BraberenQuoteControlsResources.Strings.ViewTaskInfo);
                    var oQuoteInfo = m_oWFHelper.GetQuoteWFInfo(oTask.QuoteID);
                    var tmpTask = oQuoteInfo.Tasks.GetTaskByInstance(oTask.Instance);
                    bSucceed = m_oWFHelper.ViewTaskInfo(oQuoteInfo, tmpTask, true);
                }

                // A success from the read-only path also triggers the reload.
                if (bSucceed)
                    RefreshQueueKeepCollapsedRows();
            }
        }

        private void btnViewTaskHistory_Click(object sender, EventArgs e)
        {

        }

        private void btnClaimTask_Click(object sender, EventArgs e)
        {
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;

                //Update everything
                iGridTasks_SelectionChanged(sender, e);
            }
        }

        private void btnUnclaimTask_Click(object sender, EventArgs e)
        {
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;
            }
        }

        /// <summary>
        /// Complete needs a writable control and a non-parent task that is Activated or ReOpened,
        /// in a group the user has security for, or a null group, or the admin permission. Dismiss
        /// also needs a task that is not required and is Basic, IncompleteWork or SubTask. View
        /// info and history turn on for any row holding a task, and listeners get its quote ID.
        /// </summary>
        private void iGridTasks_SelectionChanged(object sender, EventArgs e)
        {
            // Selection events raised while Initialize fills the grid are skipped.
            if (m_bLoading)
                return;

            //Clear the buttons on the selection change
            btnCompleteTask.Enabled = false;
            btnDismissTask.Enabled = false;
            btnViewTaskInfo.Enabled = false;
            btnViewTaskHistory.Enabled = false;
            btnClaimTask.Enabled = false;
            btnUnclaimTask.Enabled = false;

            //Now do the buttons
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;

                //Show / hide buttons
                if (oTask.Type != TaskTypes.ParentTask)
                {
                    if (oTask.Status == QuoteTaskStatuses.Activated || oTask.Status == QuoteTaskStatuses.ReOpened)
                    {
                        // A null group result counts as open to every user.
                        WorkflowGroup oGroup = m_alGroups[oTask.GroupID];
                        if (!m_bReadOnly && ((oGroup == null) ||
                            m_oWFHelper.User.ValidateSecurity(oGroup.SecuritySetting) ||
                            m_oWFHelper.User.ValidateSecurity(Permissions.WorkflowAdmin)))
                        {
                            btnCompleteTask.Enabled = true;
                            btnDismissTask.Enabled = !oTask.Required && (oTask.Type == TaskTypes.Basic || oTask.Type == TaskTypes.IncompleteWork || oTask.Type == TaskTypes.SubTask);
                        }
                    }
                }

                btnViewTaskInfo.Enabled = true;
                btnViewTaskHistory.Enabled = true;

                if (OnSelectQuote != null)
                    OnSelectQuote(oTask.QuoteID);
            }
        }

        /// <summary>
        /// Acts on the selected row, not on the point clicked.
        /// </summary>
        private void iGridTasks_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            btnViewTaskInfo_Click(sender, e);
        }

        /// <summary>
        /// A right-click with a task row selected opens the menu at the pointer, first setting
        /// complete and dismiss visibility by the toolbar's group, read-only and type rules but
        /// without its status check, so complete can appear for a finished task and the handler
        /// then warns.
        /// </summary>
        private void iGridTasks_MouseClick(object sender, MouseEventArgs e)
        {
            if (iGridTasks.SelectedRows.Count > 0 && iGridTasks.SelectedRows[0].Tag != null)
            {
                if (e.Button == MouseButtons.Right)
                {
                    var oTask = (CALRILINQuoteTask)iGridTasks.SelectedRows[0].Tag;
                    WorkflowGroup oGroup = m_alGroups[oTask.GroupID];

                    if (oTask.Type != TaskTypes.ParentTask)
                    {
                        if (!m_bReadOnly && ((oGroup == null) ||
                            m_oWFHelper.User.ValidateSecurity(oGroup.SecuritySetting) ||
                            m_oWFHelper.User.ValidateSecurity(Permissions.WorkflowAdmin)))
                        {
                            completeTaskToolStripMenuItem.Visible = true;
                            dismissTaskToolStripMenuItem.Visible = !oTask.Required && (oTask.Type == TaskTypes.Basic || oTask.Type == TaskTypes.IncompleteWork || oTask.Type == TaskTypes.SubTask);
                        }
                        else
                        {
                            completeTaskToolStripMenuItem.Visible = false;
                            dismissTaskToolStripMenuItem.Visible = false;
                        }
                    }
                    else
                    {
                        completeTaskToolStripMenuItem.Visible = false;
                        dismissTaskToolStripMenuItem.Visible = false;
                    }

                    //Show the menu item
                    menuTasks.Show(iGridTasks, e.X, e.Y);
                }
            }
        }

        /// <summary>
        /// Supplies group values for the Deadline and StartDay columns: completed or dismissed
        /// tasks go to Finished and deactivated ones to Inactive; the rest group by whole days
        /// between the date and today. For StartDay, below -7 is SinceLastWeek and -7 to -1
        /// SinceYesterday; for Deadline any negative day is Late; then 0 is DueToday, 1 to 6
        /// DueThisWeek, 7 to 13 DueNextWeek and 14 or more DueAfterNextWeek. E.g. a deadline 10
        /// days ahead groups as DueNextWeek.
        /// </summary>
        private void iGridTasks_CustomGroupValue(object sender, iGCustomGroupValueEventArgs e)
        {
            iGCell oCell = iGridTasks.Cells[e.RowIndex, e.ColIndex];
            CALRILINQuoteTask oTask = (CALRILINQuoteTask)iGridTasks.Rows[e.RowIndex].Tag;
            int iDay = 0;

            if (oCell.ColKey == "Deadline")
                iDay = oTask.DeadlineDate.Subtract(DateTime.Today).Days;
            else if (oCell.ColKey == "StartDay")
                iDay = oTask.StartDate.Subtract(DateTime.Today).Days;

            //Group later tasks together
            if (oCell.ColKey == "Deadline" || oCell.ColKey == "StartDay")
            {
                if (oTask.Status == QuoteTaskStatuses.Completed || oTask.Status == QuoteTaskStatuses.Dismissed)
                    e.Value = QuoteTaskGroupNames.Finished;
                else if (oTask.Status == QuoteTaskStatuses.Deactivated)
                    e.Value = QuoteTaskGroupNames.Inactive;
                else
                {
                    if (iDay < -7 && oCell.ColKey == "StartDay")
                        e.Value = QuoteTaskGroupNames.SinceLastWeek;
                    else if (iDay < 0 && oCell.ColKey == "StartDay")
                        e.Value = QuoteTaskGroupNames.SinceYesterday;
                    else if (iDay < 0 && oCell.ColKey == "Deadline")
                        e.Value = QuoteTaskGroupNames.Late;
                    else if (iDay == 0)
                        e.Value = QuoteTaskGroupNames.DueToday;
                    else if (iDay < 7)
                        e.Value = QuoteTaskGroupNames.DueThisWeek;
                    else if (iDay < 14)
                        e.Value = QuoteTaskGroupNames.DueNextWeek;
                    else
                        e.Value = QuoteTaskGroupNames.DueAfterNextWeek;
                }
            }
        }

        /// <summary>
        /// Rewrites each automatic group row's text: Priority groups show the enum value instead of
        /// the arrow; Deadline and StartDay groups keep only the text after the first colon, or all
        /// of it when there is none, and put a space before a "Week" that is not at the start, e.g.
        /// "A:LastWeek" becomes "Last Week".
        /// </summary>
        private void iGridTasks_AfterAutoGroupRowCreated(object sender, iGAfterAutoGroupRowCreatedEventArgs e)
        {
            iGCell oCell = iGridTasks.RowTextCol.Cells[e.AutoGroupRowIndex];
            CALRILINQuoteTask oTask = (CALRILINQuoteTask)iGridTasks.Rows[e.GroupedRowIndex].Tag;
            string strColKey = iGridTasks.Cols[e.GroupedColIndex].Key;

            //Fix the programming of the groups
            if (strColKey == "Priority")
                oCell.Value = oTask.Priority;
            else if (strColKey == "Deadline" || strColKey == "StartDay")
            {
                string strValue = (string)oCell.Value;
                strValue = strValue.Substring(strValue.IndexOf(':') + 1);
                if (strValue.IndexOf("Week") > 0)
                    strValue = strValue.Insert(strValue.IndexOf("Week"), " ");
                oCell.Value = strValue;
            }
        }

        /// <summary>
        /// Shared by the finished and inactive boxes and by both combo boxes; the page offset is
        /// not reset, so a filter change reloads at the current offset.
        /// </summary>
        private void TaskFilterChanged(object sender, EventArgs e)
        {
            if (!m_bLoading)
            {
                RefreshQueue();
            }
        }

        /// <summary>
        /// Steps back one page and clamps at 0, e.g. from index 30 with size 100 it goes to 0.
        /// </summary>
        private void btnPrevTasks_Click(object sender, EventArgs e)
        {
            m_iIndexTasks -= m_iPageSizeTasks;
            if (m_iIndexTasks <= 0)
                m_iIndexTasks = 0;
            RefreshQueue();
        }

        /// <summary>
        /// Steps forward one page with no upper check; DisplayTaskTab turns Next off on the last
        /// page.
        /// </summary>
        private void btnNextTasks_Click(object sender, EventArgs e)
        {
            m_iIndexTasks += m_iPageSizeTasks;
            RefreshQueue();
        }

        /// <summary>
        /// Rounds the page size down to a multiple of 10, e.g. 157 becomes 150, and snaps the
        /// offset down to a multiple of the new size, e.g. 250 with size 100 becomes 200. The
        /// designer's minimum of 10 keeps the divisor above zero. Writing back a changed Value
        /// raises this event once more, which then changes nothing; the grid is not reloaded here,
        /// so the new size applies at the next refresh.
        /// </summary>
        private void nudPageSizeTasks_ValueChanged(object sender, EventArgs e)
        {
            m_iPageSizeTasks = ((int)nudPageSizeTasks.Value / 10) * 10;
            nudPageSizeTasks.Value = m_iPageSizeTasks;
            m_iIndexTasks = ((m_iIndexTasks / m_iPageSizeTasks) * m_iPageSizeTasks);
        }

        /// <summary>
        /// Changing the two boxes and the group selection here raises TaskFilterChanged, so the
        /// grid can reload several times before the final DisplayTaskTab; checking also forces
        /// index 0 in the group combo and locks it, and unchecking reenables it only when more than
        /// one entry is listed.
        /// </summary>
        private void chbxShowAllTasks_CheckedChanged(object sender, EventArgs e)
        {
            if (!m_bLoading)
            {
                bool bChecked = chbxShowAllTasks.Checked;

                chbxShowInactive.Checked = bChecked;
                chbxShowFinished.Checked = bChecked;
                if (bChecked)
                {
                    chbxShowInactive.Enabled = false;
                    chbxShowFinished.Enabled = false;

                    cmboGroups.SelectedIndex = 0;
                    cmboGroups.Enabled = false;
                }
                else
                {
                    chbxShowInactive.Enabled = true;
                    chbxShowFinished.Enabled = true;

                    cmboGroups.Enabled = (cmboGroups.Items.Count > 1);
                }

                DisplayTaskTab();
            }
        }

        private void viewQuoteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (OnViewQuoteDiagramClick != null)
                OnViewQuoteDiagramClick(sender, e);
        }

        /// <summary>
        /// Preferences are saved before disposal, whatever the value of disposing.
        /// </summary>
        protected override void Dispose(bool disposing)
        {

            SaveWorkflowTaskPreference();

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds grouping, sort and column order in the formats Initialize reads back and saves
        /// only when one of the three strings differs from the loaded preference. The baseline is
        /// never updated, so a save made on Leave can be made again on Dispose.
        /// </summary>
        private void SaveWorkflowTaskPreference()
        {
            // Nothing was loaded if the control was never initialized
            if (m_oWorkFlowTaskPreference == null)
                return;

            WorkFlowTaskPreference oWorkFlowTaskPreference = new WorkFlowTaskPreference();
            foreach (WorkflowField item in cmboTaskViews.Items)
            {
                // With nothing selected, the "Shipping Branch" entry is selected first so
                // GroupTaskBy gets a value.
                if (cmboTaskViews.SelectedItem == null && item.WorkflowFieldName == "Shipping Branch")
                {
                    cmboTaskViews.SelectedItem = item;
                    break;
                }
            }

            oWorkFlowTaskPreference.GroupTaskBy = ((WorkflowField)cmboTaskViews.SelectedItem).WorkflowFilterField;

            var sortOrder = new List<string>();

            for (int i = 0; i < iGridTasks.SortObject.Count; i++)
            {
                iGSortItem oSortItem = iGridTasks.SortObject[i];
                // Written as the column index and the iGSortOrder name, e.g. "3:Ascending", which
                // Enum.Parse reads back in Initialize.
                sortOrder.Add(string.Format("{0}:{1}", oSortItem.ColIndex, oSortItem.SortOrder));
            }

            oWorkFlowTaskPreference.SortOrder = string.Join(",", sortOrder);

            var columns = new List<string>();
            foreach (iGCol col in iGridTasks.Cols)
            {
                // Every column is written, the configured custom ones included, in the "key:order"
                // form Initialize splits on ':'.
                columns.Add(string.Format("{0}:{1}", col.Key, col.Order));
            }

            oWorkFlowTaskPreference.Columns = string.Join(",", columns);

            // Only save if anything has changed
            if (oWorkFlowTaskPreference.Columns != m_oWorkFlowTaskPreference.Columns || oWorkFlowTaskPreference.GroupTaskBy != m_oWorkFlowTaskPreference.GroupTaskBy
                    || oWorkFlowTaskPreference.SortOrder != m_oWorkFlowTaskPreference.SortOrder)
            {
                WorkFlowTaskPreferenceHelper.SaveData(oWorkFlowTaskPreference);
            }
        }

        /// <summary>
        /// Asks for one page of tasks for the user. With groupID 0 the list holds every group the
        /// user passes security for, all of them for an admin; otherwise only the given group. The
        /// direct SQL path also passes the user's licensed quote clients; on the web service path a
        /// response other than Success leaves the new empty list as the result.
        /// </summary>
        private CALRILINQuoteTaskList GetQuoteTasksForUser(int groupID, bool bShowInactive, bool bShowFinished, int iStartIndex, int iPageLength, string sortOption)
        {
            CALRILINQuoteTaskList list = new CALRILINQuoteTaskList();
            WorkflowGroupList oGroup = m_oAppObject.DataAccess.GetAllWorkflowGroups();

            List<int> groupIDs = new List<int>();
            if (groupID == 0)
            {
                foreach (WorkflowGroup group in oGroup)
                {
                    if (m_oAppObject.User.ValidateSecurity(group.SecuritySetting) ||
                        m_oAppObject.User.ValidateSecurity(TormeVex.Permissions.WorkflowAdmin))
                    {
                        groupIDs.Add(group.GroupID);
                    }
                }
            }
            else
            {
                groupIDs.Add(groupID);
            }


            if (WorkflowHelperShared.UseRDASQL(m_oAppObject))
            {
                var licQuotesClientNumber = SolvaNor.SolvaNor.GetLicensedClientsForUser(m_oAppObject, m_oAppObject.User.UserID, m_oAppObject.User.Manufacturer, LicensedModules.Quotes.ToString());
                list = CustomRemoteDataAccess.GetQuoteTasksForUser(m_oAppObject.User.UserID, m_oAppObject.User.Manufacturer, groupIDs, bShowInactive, bShowFinished, iStartIndex, iPageLength, sortOption.ToString(), licQuotesClientNumber, m_oCustomFields, m_oAppObject.AppConfig.SQLServerConnectionString);
            }
            else
            {
                GetQuoteTasksForUserParameters param = new GetQuoteTasksForUserParameters();
                param.UserID = m_oAppObject.User.UserID;
                param.Manufacturer = m_oAppObject.User.Manufacturer;
                param.GroupIDs = groupIDs;
                param.ShowInactive = bShowInactive;
                param.ShowFinished = bShowFinished;
                param.StartIndex = iStartIndex;
                param.PageLength = iPageLength;
                param.SortOption = sortOption.ToString();
                param.CustomFields = m_oCustomFields;

                GetQuoteTasksForUserResponse response = m_oAlveVioWebService.GetQuoteTasksForUser(param);
                if (response.ServiceReturnCode == ReturnCodes.Success)
                    list = response.QuoteTasks;
            }

            

            return list;
        }

        /// <summary>
        /// Saves the preferences each time focus leaves the control; only changes from the loaded
        /// values are written.
        /// </summary>
        private void WorkflowTaskTabPage_Leave(object sender, EventArgs e)
        {
            SaveWorkflowTaskPreference();
        }

    }
}
