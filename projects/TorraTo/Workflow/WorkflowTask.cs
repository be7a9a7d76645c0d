/*
 * Hosts the workflow task panel on a tab that takes the first slot of a supplied TabControl and
 * links the panel to region events. The module sets AppObject, ReadOnly, WorkflowHelper,
 * WorkflowTabControl and Module before calling Initialize, because building the page passes those
 * values to the panel and subscribing reads the aggregator through Module. The panel's quote
 * selection and diagram clicks are republished as region events, and tab change or refresh events
 * reload its queue.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.BraberenQuoteControls.CustomUI;
using ZALDETIA.CustomUIFramework.Events;
using ZALDETIA.CustomUIFramework.Modularity;
using ZALDETIA.CustomUIFramework.Views;
using ZALDETIA.WorkflowProject;
using System;
using System.Windows.Forms;

namespace TorraTo.Workflow
{
    public class WorkflowTask : IWorkflowTaskView
    {
        private Modules.Workflow.WorkflowTaskTabPage m_oWorkflowTask = new Modules.Workflow.WorkflowTaskTabPage();
        private clsApplicationObject m_oAppObject;
        private WorkflowHelper m_oWFHelper;
        private bool m_bReadOnly;
        /// <summary>
        /// Holds the last tab name seen; it starts null, so the first change event always triggers
        /// handling.
        /// </summary>
        private string m_sSelectedTabName;

        private const string WORKFLOW_TASK_TAB_NAME = "tpWorkflowTask";

        public void Initialize()
        {
            ViewName = "CustomWorkflowTaskTabPage";
            AddTabPage();
            SubscribeToEvents();
        }

        private void AddTabPage()
        {
            TabPage customTabPage = new TabPage();
            customTabPage.Name = WORKFLOW_TASK_TAB_NAME;
            customTabPage.Text = "Tasks";
            m_oWorkflowTask.WorkflowHelper = m_oWFHelper;
            m_oWorkflowTask.Initialize(m_bReadOnly, m_oAppObject);

            m_oWorkflowTask.OnSelectQuote += new Modules.Workflow.QuoteSelectionChangeEventHandler(SelectQuote);
            m_oWorkflowTask.OnViewQuoteDiagramClick += new Modules.Workflow.ViewQuoteDiagramClickEventHandler(ViewQuoteDiagramClicked);
            
            m_oWorkflowTask.Dock = DockStyle.Fill;
            customTabPage.Controls.Add(m_oWorkflowTask);
            WorkflowTabControl.Controls.Add(customTabPage);
            // The new page is appended, swapped with the first page, and the original first page
            // is then removed. With tabs A and B, adding gives A, B, T; the swap gives T, B, A;
            // the removal leaves T, B.
            TabPage tpDefault = WorkflowTabControl.TabPages[0];
            SwapTabPages(tpDefault, customTabPage);
            WorkflowTabControl.TabPages.Remove(tpDefault);
        }

        private void SubscribeToEvents()
        {
            Module.RegionEventAggregator.GetEvent<CustomWorkflowTabChangeEvent>().Subscribe(
                (args) =>
                {
                    if (args != null)
                    {
                        string selectedTabName = args.TabName;

                        // Repeated events for the same tab do nothing, so the queue reloads only
                        // when the tab actually changes.
                        if (selectedTabName != m_sSelectedTabName)
                        {
                            SelectedTabChanged(selectedTabName);
                            m_sSelectedTabName = selectedTabName;
                        }
                    }
                });

            Module.RegionEventAggregator.GetEvent<CustomWorkflowTabRefreshEvent>().Subscribe(
                (args) =>
                {
                    // Reacts only to this page's own tab name, and keeps collapsed rows instead of
                    // doing the full RefreshQueue that a tab change uses.
                    if (args != null && args.TabName == WORKFLOW_TASK_TAB_NAME)
                    {
                        m_oWorkflowTask.RefreshQueueKeepCollapsedRows();
                    }
                });
        }

        private void SelectedTabChanged(string tabName)
        {
            if (tabName == WORKFLOW_TASK_TAB_NAME)
            {
                m_oWorkflowTask.RefreshQueue();
            }
        }

        private void SelectQuote(Guid quoteId)
        {
            // Parameters are built and published only when the event has subscribers; otherwise
            // the selection goes nowhere.
            if (Module.RegionEventAggregator.GetEvent<CustomWorkflowTaskTabQuoteSelectionChangeEvent>().HasSubscribers)
            {
                var eventParameters = new CustomWorkflowTaskTabQuoteSelectionChangeEventParameters
                {
                    QuoteID = quoteId,
                };
                Module.RegionEventAggregator.GetEvent<CustomWorkflowTaskTabQuoteSelectionChangeEvent>().Publish(eventParameters);
            }
        }

        private void ViewQuoteDiagramClicked(object sender, EventArgs e)
        {
            if (Module.RegionEventAggregator.GetEvent<CustomWorkflowTaskTabViewDiagramClickEvent>().HasSubscribers)
            {
                // Passes the panel's sender and event args through unchanged.
                var eventParameters = new CustomWorkflowTabViewDiagramClickParameters
                {
                    Sender = sender,
                    Event = e
                };
                Module.RegionEventAggregator.GetEvent<CustomWorkflowTaskTabViewDiagramClickEvent>().Publish(eventParameters);
            }
        }

        private void SwapTabPages(TabPage tp1, TabPage tp2)
        {
            // Both indexes are read before any page moves, so each page lands at the other's
            // original position.
            int index1 = WorkflowTabControl.TabPages.IndexOf(tp1);
            int index2 = WorkflowTabControl.TabPages.IndexOf(tp2);
            // Each page is taken out and put in at the other's place: Mono's TabControl drops the
            // page a page is assigned over, so the two are not assigned across.
            WorkflowTabControl.TabPages.Remove(tp2);
            WorkflowTabControl.TabPages.Insert(index1, tp2);
            WorkflowTabControl.TabPages.Remove(tp1);
            WorkflowTabControl.TabPages.Insert(index2, tp1);
        }

        /// <summary>
        /// Write-only setters. Their values are read only when AddTabPage runs, so setting them
        /// after Initialize does not reach the panel.
        /// </summary>
        public clsApplicationObject AppObject
        {
            set
            {
                m_oAppObject = value;
            }
        }

        public bool ReadOnly
        {
            set
            {
                m_bReadOnly = value;
            }
        }

        public WorkflowHelper WorkflowHelper
        {
            set
            {
                m_oWFHelper = value;
            }
        }

        public TabControl WorkflowTabControl { get; set; }

        public IModule Module { get; set; }

        public string ViewName { get; set; }
    }
}
