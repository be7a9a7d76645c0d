using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using System.Windows.Forms;
using FenveTor;
using GarvaFen;
using PrineDex;
using TenTec.Windows.iGridLib;
using TormeVex;
using WeltaRia.WebCommon;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework.Regions;
using ZALDETIA.User;
using ZALDETIA.WorkflowProject;

namespace TorraTo.Tests
{
    /// <summary>The workflow tasks tab, as the workflow tab loads its tasks region from GarvaFen's custom UI; its tasks come from the vendor's web service, here a test one on this machine.</summary>
    public class WorkflowTaskTests : IClassFixture<WorkflowTaskTests.Service>, IDisposable
    {
        /// <summary>
        /// Single instance mode lets the host serve the fixture's own TaskService object, so tests
        /// read the Query it records. UseSynchronizationContext false keeps calls off the test
        /// thread's context, and Multiple allows calls to arrive concurrently.
        /// </summary>
        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, UseSynchronizationContext = false, ConcurrencyMode = ConcurrencyMode.Multiple)]
        internal class TaskService : IAlveVioWebService
        {
            /// <summary>
            /// Every task query returns this whole list, and tests fill it through the Task helper.
            /// </summary>
            public readonly CALRILINQuoteTaskList Tasks = new CALRILINQuoteTaskList();
            /// <summary>
            /// Holds only the parameters of the latest call; each call overwrites it.
            /// </summary>
            public GetQuoteTasksForUserParameters Query;

            public GetQuoteTasksForUserResponse GetQuoteTasksForUser(GetQuoteTasksForUserParameters param)
            {
                Query = param;
                // Every call succeeds and returns every task, subtasks, inactive, finished and
                // other groups' tasks included, so the leaving out that the assertions expect is
                // done by the tab on its side.
                return new GetQuoteTasksForUserResponse { ServiceReturnCode = ReturnCodes.Success, QuoteTasks = Tasks };
            }

            /// <summary>
            /// The other operations throw, so a call to any of them fails the test that makes it.
            /// </summary>
            public GetDeliveryZoneResponse GetDeliveryZones(GetDeliveryZoneInputParam param) { throw new NotSupportedException(); }
            public SetLastUpdateCheckResponse SetLastUpdateCheck(LastUpdateCheckInputParam param) { throw new NotSupportedException(); }
            public SetLastUpdateCheckResponse SetConfirmedDeliveryDate(SetConfirmedDeliveryDateParameters param) { throw new NotSupportedException(); }
            public GetClientPrepayStatusResponse GetClientPrepayStatus(GetClientPrepayStatusParameters param) { throw new NotSupportedException(); }
            public GetWorkflowResponse GetWorkflow(GetWorkflowParameters param) { throw new NotSupportedException(); }
            public UpdateWFTriggersResponse UpdateWFTriggers(UpdateWFTriggersParameters param) { throw new NotSupportedException(); }
            public InsertIntoProcessQueueResponse InsertIntoProcessQueue(InsertIntoProcessQueueParameters param) { throw new NotSupportedException(); }
            public DeleteProcessQueueResponse DeleteProcessQueue(DeleteProcessQueueParameters param) { throw new NotSupportedException(); }
            public bool IsAlive() { return true; }
        }

        /// <summary>The workflow groups of the server database.</summary>
        private class Groups : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            /// <summary>
            /// SecuritySetting is the name of the element in the user's SecurityXML that grants the
            /// group: a user with only WF_Sales gets GroupIDs {1}.
            /// </summary>
            public override WorkflowGroupList GetAllWorkflowGroups()
            {
                return new WorkflowGroupList { new WorkflowGroup { GroupID = 1, Name = "Sales", SecuritySetting = "WF_Sales" }, new WorkflowGroup { GroupID = 2, Name = "Shop", SecuritySetting = "WF_Shop" } };
            }
        }

        /// <summary>
        /// Built from Application.StartupPath and the helper's file name constant; the constructor
        /// and Dispose both delete it.
        /// </summary>
        private static readonly string PreferenceFile = Path.Combine(Application.StartupPath, WorkFlowTaskPreferenceHelper.WORKFLOW_TASK_PREFERENCE_FILE);
        /// <summary>One service for the class's tests, on the client's binding.</summary>
        public class Service : IDisposable
        {
            internal readonly TaskService Tasks = new TaskService();
            /// <summary>
            /// Random.Next(1000) gives 0 to 999, so the port falls between 18900 and 19899; nothing
            /// checks that it is free before the host opens.
            /// </summary>
            internal readonly int Port = 18900 + new Random().Next(1000);
            private readonly ServiceHost m_oHost;

            public Service()
            {
                m_oHost = new ServiceHost(Tasks, new Uri("http://127.0.0.1:" + Port + "/"));
                // The endpoint sits at the relative address AlveVioWebService.svc under the base
                // address, with a WSHttpBinding and no security.
                m_oHost.AddServiceEndpoint(typeof(IAlveVioWebService), new WSHttpBinding(SecurityMode.None), "AlveVioWebService.svc");
                // Opened in the fixture's constructor, so a failure to bind the port fails every
                // test of the class.
                m_oHost.Open();
            }

            public void Dispose()
            {
                // An InvalidOperationException from Close is swallowed, so disposing the fixture
                // never fails the run.
                try { m_oHost.Close(); } catch (InvalidOperationException) { }
            }
        }

        private readonly TaskService m_oService;
        private readonly clsApplicationObject m_oApp;
        private readonly TabControl m_oWorkflowTabs = new TabControl();

        /// <summary>
        /// xUnit builds a new instance of this class for each test but hands all of them the same
        /// Service, so the shared state is reset here.
        /// </summary>
        public WorkflowTaskTests(Service service)
        {
            // The page calls its service synchronously on this thread, where no message loop runs. Under Mono each new
            // control installs a WinForms synchronization context here, and HttpWebRequest continues a request whose
            // stream it hands out at once on the caller's context: the reply would wait there until the call times out.
            WindowsFormsSynchronizationContext.AutoInstall = false;
            // Besides stopping new controls from installing a context, any context already on this
            // thread is removed.
            SynchronizationContext.SetSynchronizationContext(null);
            m_oService = service.Tasks;
            // The task list and the preference file are shared by every test, so both are cleared
            // before this test adds its own.
            File.Delete(PreferenceFile);
            m_oService.Tasks.Clear();
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(folder);
            // Only RemoteServer1 and QuoteService are written; the server root is the fixture's
            // port on 127.0.0.1.
            File.WriteAllText(Path.Combine(folder, clsApplicationConfiguration.IPConfigFileName), "<config><servers RemoteServer1=\"http://127.0.0.1:" + service.Port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            clsApplicationConfiguration config = new clsApplicationConfiguration(folder);
            // The folder is gone before the config is used, so everything the config needs from it
            // is read while it is constructed.
            Directory.Delete(folder, true);
            // Only WF_Sales is granted, which gives group 1 alone.
            clsUser user = new clsUser { UserID = Guid.NewGuid(), SecurityXML = "<Security><WF_Sales value=\"1\" /></Security>" };
            m_oApp = new clsApplicationObject { AppConfig = config, User = user, DataAccess = new Groups() };
            // The tasks page replaces tpQueue, the first page, and leaves tpQuotes second.
            m_oWorkflowTabs.TabPages.Add("tpQueue", "Queue");
            m_oWorkflowTabs.TabPages.Add("tpQuotes", "Quotes");
        }

        public void Dispose()
        {
            m_oWorkflowTabs.Dispose();
            File.Delete(PreferenceFile);
        }

        /// <summary>
        /// QuoteNumber takes the list's count before the add, so tasks are numbered 1205-0, 1205-1
        /// and onward in the order they are made; the deadline is a day count from today, negative
        /// for a past deadline.
        /// </summary>
        private CALRILINQuoteTask Task(string name, int group, QuoteTaskStatuses status, int deadlineFromToday, TaskTypes type = TaskTypes.Basic)
        {
            CALRILINQuoteTask task = new CALRILINQuoteTask { Name = name, GroupID = group, Status = status, Type = type, QuoteID = Guid.NewGuid(), QuoteNumber = "1205-" + m_oService.Tasks.Count, StartDate = DateTime.Today, DeadlineDay = deadlineFromToday };
            m_oService.Tasks.Add(task);
            return task;
        }

        private IRegionWrapper LoadTasksTab(bool readOnly = false)
        {
            // A fresh bootstrapper on each load, as in the other tests; the WorkflowHelper gets
            // the test's application object and null.
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            var oParameters = new CustomWorkflowTaskParameters { AppObject = m_oApp, ReadOnly = readOnly, WorkflowHelper = new WorkflowHelper(m_oApp, null), WorkflowTabControl = m_oWorkflowTabs };
            return oBootstrapper.LoadCustomRegion(new Panel(), "WorkflowTaskTabPage", oParameters);
        }

        private iGrid Grid
        {
            // Searches the first tab page's nested controls by name; Single throws if the grid is
            // missing or found twice.
            get { return (iGrid)m_oWorkflowTabs.TabPages[0].Controls.Find("iGridTasks", true).Single(); }
        }

        /// <summary>Each row's group text, or its task's name under its group.</summary>
        private string[] Shown()
        {
            // Group rows have a null Tag and show their RowTextCell text; task rows carry their
            // task in Tag. Rows hidden under a collapsed group are skipped.
            return Grid.Rows.Where(r => r.Visible).Select(r => r.Tag == null ? (string)r.RowTextCell.Value : "  " + ((CALRILINQuoteTask)r.Tag).Name).ToArray();
        }

        [Fact]
        public void TheTasksPageReplacesTheFirstWorkflowPageAndListsTheUsersTasksByDeadline()
        {
            // A deadline 9 days out groups this task under "DueNext Week".
            Task("Measure", 1, QuoteTaskStatuses.Activated, 9);
            // Active, as the workflow engine sets it and the task queries list it.
            CALRILINQuoteTask late = Task("Order glass", 1, QuoteTaskStatuses.Active, -2);
            // Group 0 is shown (under DueToday), while the group 2 task below is left out because
            // the user's rights cover group 1 only.
            Task("Call client", 0, QuoteTaskStatuses.Activated, 0);
            Task("Cut", 2, QuoteTaskStatuses.Activated, 0);
            Task("Check", 1, QuoteTaskStatuses.Activated, 0, TaskTypes.SubTask);
            Task("Deliver", 1, QuoteTaskStatuses.Inactive, 20);
            Task("Quote", 1, QuoteTaskStatuses.Completed, 0);

            IRegionWrapper oRegion = LoadTasksTab();

            // The first page is now tpWorkflowTask, in the place of tpQueue.
            Assert.Equal(new[] { "tpWorkflowTask", "tpQuotes" }, m_oWorkflowTabs.TabPages.Cast<TabPage>().Select(p => p.Name));
            // The user may see group 1 only; the task list is asked by deadline, a page of 100 from the first.
            Assert.Equal(new[] { 1 }, m_oService.Query.GroupIDs);
            Assert.Equal(m_oApp.User.UserID, m_oService.Query.UserID);
            Assert.Equal("Deadline", m_oService.Query.SortOption);
            Assert.Equal(100, m_oService.Query.PageLength);
            // Subtasks, inactive and finished tasks and another group's tasks are left out.
            Assert.Equal(new[] { "Late", "  Order glass", "DueToday", "  Call client", "DueNext Week", "  Measure" }, Shown());

            Guid selected = Guid.Empty;
            // Captures the quote ID carried by the selection event that the page raises.
            oRegion.RegionEventAggregator.GetEvent<CustomWorkflowTaskTabQuoteSelectionChangeEvent>().Subscribe(p => selected = p.QuoteID);
            // The iGrid's first child control is a DataGridView; its row 1 is the first task row
            // (Order glass), since row 0 is the "Late" group row.
            var oGridView = (DataGridView)Grid.Controls[0];
            oGridView.Rows[1].Selected = true;
            Assert.Equal(late.QuoteID, selected);
            var oToolStrip = (ToolStrip)m_oWorkflowTabs.TabPages[0].Controls.Find("toolStripTasks", true).Single();
            // With a task selected on a page that is not read-only, both the complete and dismiss
            // buttons are on.
            Assert.True(oToolStrip.Items["btnCompleteTask"].Enabled);
            Assert.True(oToolStrip.Items["btnDismissTask"].Enabled);
        }

        [Fact]
        public void AReadOnlyTasksPageOffersNoTaskChanges()
        {
            Task("Measure", 1, QuoteTaskStatuses.Activated, 0);
            LoadTasksTab(true);

            ((DataGridView)Grid.Controls[0]).Rows[1].Selected = true;
            var oToolStrip = (ToolStrip)m_oWorkflowTabs.TabPages[0].Controls.Find("toolStripTasks", true).Single();
            Assert.False(oToolStrip.Items["btnCompleteTask"].Enabled);
            Assert.False(oToolStrip.Items["btnDismissTask"].Enabled);
        }

        [Fact]
        public void TheGroupFilterListsTheGroupsTheUserMaySeeByName()
        {
            // With both settings granted, both groups are offered after "All", in name order.
            m_oApp.User = new clsUser { UserID = Guid.NewGuid(), SecurityXML = "<Security><WF_Sales value=\"1\" /><WF_Shop value=\"1\" /></Security>" };
            LoadTasksTab();

            var oGroups = (ComboBox)m_oWorkflowTabs.TabPages[0].Controls.Find("cmboGroups", true).Single();
            // GetItemText gives the text the combo box displays for each item, whatever the item's
            // type.
            Assert.Equal(new[] { "All", "Sales", "Shop" }, oGroups.Items.Cast<object>().Select(oGroups.GetItemText));
        }

        [Fact]
        public void ARefreshOfTheTasksPageKeepsTheGroupsTheUserCollapsed()
        {
            Task("Order glass", 1, QuoteTaskStatuses.Activated, -2);
            Task("Call client", 1, QuoteTaskStatuses.Activated, 0);
            IRegionWrapper oRegion = LoadTasksTab();
            // Collapsing row 0, the "Late" group, hides Order glass.
            Grid.Rows[0].Expanded = false;
            Assert.Equal(new[] { "Late", "DueToday", "  Call client" }, Shown());

            // The new task is only on the service; the page sees it after reloading.
            Task("Measure", 1, QuoteTaskStatuses.Activated, -1);
            // Another page's refresh is not this page's.
            oRegion.RegionEventAggregator.GetEvent<CustomWorkflowTabRefreshEvent>().Publish(new CustomWorkflowTabEventParameters { TabName = "tpQuotes" });
            Assert.Equal(new[] { "Late", "DueToday", "  Call client" }, Shown());
            // This tab's own refresh reloads, yet the collapsed Late group stays collapsed.
            oRegion.RegionEventAggregator.GetEvent<CustomWorkflowTabRefreshEvent>().Publish(new CustomWorkflowTabEventParameters { TabName = "tpWorkflowTask" });
            Assert.Equal(new[] { "Late", "DueToday", "  Call client" }, Shown());
            Grid.Rows[0].Expanded = true;
            // Expanding shows the reloaded Measure after Order glass: within a group, a deadline 2
            // days past comes before one a single day past.
            Assert.Equal(new[] { "Late", "  Order glass", "  Measure", "DueToday", "  Call client" }, Shown());
        }

        [Fact]
        public void TheSavedGroupingAndSortAreTakenAtTheNextLoadAndTheChangedOnesSavedWhenThePageCloses()
        {
            // Groups by priority and sorts column 3 in descending order; Columns is present but
            // empty.
            File.WriteAllText(PreferenceFile, "<WorkflowField><GroupTaskBy>Priority</GroupTaskBy><SortOrder>3:Descending</SortOrder><Columns /></WorkflowField>");
            Task("Measure", 1, QuoteTaskStatuses.Activated, 1).Priority = QuoteTaskPriorities.High;
            Task("Order glass", 1, QuoteTaskStatuses.Activated, 2).Priority = QuoteTaskPriorities.Low;
            // Quote numbers run 1205-0, 1205-1, 1205-2, so in the High group Call client (1205-2)
            // comes before Measure (1205-0) under the descending sort.
            Task("Call client", 1, QuoteTaskStatuses.Activated, 3).Priority = QuoteTaskPriorities.High;
            LoadTasksTab();

            Assert.Equal("QuoteNumber", Grid.Cols[3].Key);
            // Grouped by priority (by its arrow; the group row shows the priority), quote numbers descending within.
            Assert.Equal(new[] { "High", "  Call client", "  Measure", "Low", "  Order glass" },
                Grid.Rows.Select(r => r.Tag == null ? r.RowTextCell.Value.ToString() : "  " + ((CALRILINQuoteTask)r.Tag).Name));
            // The saved grouping also sets the sort option sent to the service.
            Assert.Equal("Priority", m_oService.Query.SortOption);

            // Disposing the page's first control writes the preferences, and LoadData reads them
            // back from the file.
            m_oWorkflowTabs.TabPages[0].Controls[0].Dispose();
            WorkFlowTaskPreference saved = WorkFlowTaskPreferenceHelper.LoadData();
            Assert.Equal("Priority", saved.GroupTaskBy);
            Assert.Equal("3:Descending", saved.SortOrder);
            // The column list is written anew, with the Name column's entry first.
            Assert.StartsWith("Name:0,", saved.Columns);
        }

        [Fact]
        public void ASavedColumnThatIsNoLongerConfiguredIsPassedOver()
        {
            // The only saved column, Gone, matches no column of the grid; the page must still load
            // and list the task.
            File.WriteAllText(PreferenceFile, "<WorkflowField><Columns>Gone:0</Columns></WorkflowField>");
            Task("Measure", 1, QuoteTaskStatuses.Activated, 0);
            LoadTasksTab();

            Assert.Equal(new[] { "DueToday", "  Measure" }, Shown());
        }

        [Fact]
        public void TheTasksModuleRefusesMissingParametersAndAMissingApplicationObject()
        {
            var oBootstrapper = new CustomBootstrapper();
            oBootstrapper.Initialize();
            // Null parameters and parameters without an AppObject each have their own message.
            Assert.Equal("The custom workflow task tab parameters cannot be null.",
                Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(new Panel(), "WorkflowTaskTabPage", null)).Message);
            Assert.Equal("The custom workflow task tab parameter Application Object cannot be null.",
                Assert.Throws<Exception>(() => oBootstrapper.LoadCustomRegion(new Panel(), "WorkflowTaskTabPage", new CustomWorkflowTaskParameters())).Message);
        }
    }
}
