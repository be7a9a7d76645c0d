using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.GroupGrid;
using ZALDETIA.View;
using ZALDETIA.View.ViewGridAdapter;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Written from its caller, the capacity screen (MainCapacityControl). The capacity list: the capacity view
    /// shown on the group grid through ZALDETIA.View's CapacityViewGridAdapter (group rows with counts and totals, rush/rework icons,
    /// held rows yellow), the stored capacity views to choose from, and a menu on the grid whose entries raise the screen's
    /// events for the selected items.
    /// </summary>
    public class CapacityAllControl : UserControl
    {
        private readonly GroupGridControl grid = new GroupGridControl { Dock = DockStyle.Fill, Name = "grid" };
        private readonly CapacityViewGridAdapter m_oAdapter;
        private readonly ToolStrip toolStrip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Name = "toolStrip" };
        private readonly ToolStripDropDownButton btnViews = new ToolStripDropDownButton("Views") { Name = "btnViews" };
        private readonly ToolStripLabel lblProgress = new ToolStripLabel { Name = "lblProgress" };
        private readonly ContextMenuStrip menu = new ContextMenuStrip { Name = "menu" };
        private BaseDataAccess m_oDataAccess;
        private IView m_oView;
        private ArrayList m_alViews;

        public event ChangeViewEventHandler ChangeView;
        public event DisplayReportsEventHandler DisplayReports;
        public event ExportReportXmlEventHandler ExportReportXml;
        public event OnSortHandler Sort;
        public event OnRemoveOverridenSortHandler RemoveOverridenSort;
        public event EventHandler RefreshControl;
        public event ViewPurchasedPartsEventHandler ViewPurchasedParts;
        public event MarkViewItemsAsRushOrRemoveRush MarkViewItemsAsRushOrRemoveRush;
        public event MarkAsBackOrderEventHandler MarkAsBackOrder;
        public event ChangeDateEventHandler ChangePlanShipDate;
        public event ChangeCompletionEventHandler ChangeCompletion;
        public event ChangeLoadDateEventHandler ChangeLoad;
        public event ChangeStartEventHandler ChangeStart;

        public CapacityAllControl()
        {
            m_oAdapter = new CapacityViewGridAdapter(grid);
            toolStrip.Items.Add(btnViews);
            toolStrip.Items.Add(new ToolStripButton("Refresh", null, (s, e) => RefreshControl?.Invoke(this, EventArgs.Empty)) { Name = "btnRefresh" });
            toolStrip.Items.Add(new ToolStripButton("Reports", null, (s, e) => DisplayReports?.Invoke()) { Name = "btnReports" });
            toolStrip.Items.Add(new ToolStripButton("Report XML", null, (s, e) => ExportReportXml?.Invoke()) { Name = "btnReportXml" });
            toolStrip.Items.Add(lblProgress);
            Item("Change Start Date...", items => ChangeStart?.Invoke(items, items[0].StartDate, items[0].ShiftID));
            Item("Change Plan Completion Date...", items => ChangeCompletion?.Invoke(items, DateTime.MinValue));
            Item("Change Plan Ship Date...", items => ChangePlanShipDate?.Invoke(items, DateTime.MinValue));
            Item("Change Load Date...", items => ChangeLoad?.Invoke(items, DateTime.MinValue));
            Item("Mark as Rush", items => MarkViewItemsAsRushOrRemoveRush?.Invoke(items, true));
            Item("Remove Rush", items => MarkViewItemsAsRushOrRemoveRush?.Invoke(items, false));
            Item("Mark as Back Order...", items => MarkAsBackOrder?.Invoke(items));
            Item("View Purchased Parts...", items => ViewPurchasedParts?.Invoke(items));
            menu.Items.Add(new ToolStripSeparator());
            menu.Items.Add("Sort...", null, (s, e) => Sort?.Invoke());
            menu.Items.Add("Remove Overridden Sort", null, (s, e) => { m_oAdapter.ResetSort(); RemoveOverridenSort?.Invoke(); });
            Controls.Add(grid);
            Controls.Add(toolStrip);
        }

        /// <summary>A menu entry that raises its event for the selected items (none selected: nothing).</summary>
        private void Item(string Text, Action<List<IViewTag>> Raise)
        {
            menu.Items.Add(Text, null, (s, e) =>
            {
                List<IViewTag> items = GetSelectedItems();
                if (items.Count > 0)
                    Raise(items);
            });
        }

        public void Initialize(clsApplicationObject AppObject, BaseDataAccess DataAccess, SchedulerConfiguration Config, bool EditMode, ViewTypes ViewType)
        {
            m_oDataAccess = DataAccess;
            this.ViewType = ViewType;
        }

        public ViewTypes ViewType { get; set; }

        public IView View { get { return m_oView; } }

        /// <summary>The view to fill for the labor pool: the current one, else the default of the stored views of the list's
        /// type (the first when none is marked default), copied. With none stored the view is not ready.</summary>
        public IView GetViewPreference(int LaborPoolID)
        {
            if (m_alViews == null)
            {
                m_alViews = m_oDataAccess.GetAllViews(ViewType);
                btnViews.DropDownItems.Clear();
                foreach (IView view in m_alViews)
                {
                    IView chosen = view;
                    btnViews.DropDownItems.Add(view.Name, null, (s, e) => SetCurrentView(chosen.Name));
                }
            }
            if (m_oView == null)
                m_oView = m_alViews.Cast<IView>().FirstOrDefault(v => v.Default) ?? m_alViews.Cast<IView>().FirstOrDefault();
            if (m_oView == null)
                throw new ViewNotReadyException("There is no capacity view set up.");
            return m_oView.CloneMe();
        }

        /// <summary>Makes the stored view of that name the current one and hands it on (ChangeView).</summary>
        public void SetCurrentView(string Name)
        {
            IView view = m_alViews?.Cast<IView>().FirstOrDefault(v => v.Name == Name);
            if (view == null)
                return;
            m_oView = view;
            ChangeView?.Invoke(view);
        }

        /// <summary>Shows the filled view.</summary>
        public void RefreshListView(IView View, ViewTypes ViewType)
        {
            this.ViewType = ViewType;
            m_oView = View;
            m_oAdapter.LoadData(View);
            lblProgress.Text = "";
        }

        public List<IViewTag> GetSelectedItems()
        {
            return m_oAdapter.GetSelectedItems().Select(i => i.Tag).ToList();
        }

        /// <summary>Selects the items of these sequence IDs.</summary>
        public void SetItems(List<int> SequenceIDs)
        {
            m_oAdapter.ClearSelection();
            m_oAdapter.SelectItems(i => i.Tag != null && SequenceIDs.Contains(i.Tag.SequenceID));
        }

        public void EnableMenuDisplay()
        {
            grid.ContextMenuStrip = menu;
        }

        public void SetFocusItems()
        {
            grid.Focus();
        }

        public void ProgressBar(string Value)
        {
            lblProgress.Text = Value;
        }
    }
}
