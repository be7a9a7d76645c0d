using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>Written from its callers, the schedules screen (MainSchedulesControl), AllControl and PendingControl.</summary>
    public delegate void ViewEditWorkOrderEventHandler(IViewTag Tag);

    /// <summary>Written from its caller, PendingControl (the model of the list's status).</summary>
    public delegate void ShowModelEventHandler(AssemblyStatus Status);

    /// <summary>
    /// Written from its callers (AllControl and PendingControl, the WIP and complete lists, and the schedules screen,
    /// which sets m_oMainSchedulesControl). The schedule list the list controls derive from: a list view of the
    /// view the screen fills (RefreshListView), chosen from the stored views of the list's type; the user's sort (a column
    /// header click, or the screen's sort dialog through SaveUserPreferences) is put on the view the screen fills next;
    /// the selected items handed back and set; Move Up/Down move the selected items one place in the list's sequence;
    /// its menu raises the list's events, or calls the screen, for the selected items.
    /// </summary>
    public class BaseListViewControl : UserControl
    {
        internal MainSchedulesControl m_oMainSchedulesControl;

        private readonly ListView lvSchedule = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, FullRowSelect = true, HideSelection = false, Name = "lvSchedule" };
        private readonly ContextMenuStrip menu = new ContextMenuStrip { Name = "menu" };
        private readonly ToolStripDropDownButton btnViews = new ToolStripDropDownButton("Views") { Name = "btnViews" };
        private readonly ToolStripLabel lblProgress = new ToolStripLabel { Name = "lblProgress" };
        private BaseDataAccess m_oDataAccess;
        private ArrayList m_alViews;
        private IView m_oCurrentView;
        private IView m_oView;
        private ArrayList m_alSorterObjects = new ArrayList();

        public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;
        public event ChangeLocationEventHandler ChangeLocation;
        public event ViewPurchasedPartsEventHandler ViewPurchasedParts;
        public event OnAddItemEventHandler AddItem;
        public event LoadBalanceEventHandler LoadBalance;
        public event MarkAsBackOrderEventHandler MarkAsBackOrder;
        public event CancelEventHandler ContextMenuScriptOpen;

        public BaseListViewControl()
        {
            lvSchedule.DoubleClick += (s, e) =>
            {
                List<IViewTag> items = GetSelectedItems();
                if (items.Count > 0 && ViewEditWorkOrder != null)
                    ViewEditWorkOrder(items[0]);
            };
            lvSchedule.ColumnClick += (s, e) => SortByColumn(e.Column);
            menu.Opening += (s, e) => { if (ContextMenuScriptOpen != null) ContextMenuScriptOpen(this, e); };
            Item("View/Edit Work Order...", items => { if (ViewEditWorkOrder != null) ViewEditWorkOrder(items[0]); });
            Item("Change Start Date...", items => m_oMainSchedulesControl.OnChangeStart(items, items[0].StartDate, items[0].ShiftID));
            Item("Change Plan Completion Date...", items => m_oMainSchedulesControl.OnChangeCompletion(items, DateTime.MinValue));
            Item("Change Plan Ship Date...", items => m_oMainSchedulesControl.OnChangePlanShipDate(items, DateTime.MinValue));
            Item("Change Load Date...", items => m_oMainSchedulesControl.OnChangeLoadDate(items, DateTime.MinValue));
            Item("Change Location...", items => { if (ChangeLocation != null) ChangeLocation(items); });
            Item("Set Bin Location...", items => m_oMainSchedulesControl.OnSetBinLocation(items));
            Item("Hold", items => m_oMainSchedulesControl.OnChangeToHold(items, true));
            Item("Remove Hold", items => m_oMainSchedulesControl.OnChangeToHold(items, false));
            Item("Mark as Rush", items => m_oMainSchedulesControl.OnMarkViewItemsAsRushOrRemoveRush(items, true));
            Item("Remove Rush", items => m_oMainSchedulesControl.OnMarkViewItemsAsRushOrRemoveRush(items, false));
            Item("Mark as Back Order...", items => { if (MarkAsBackOrder != null) MarkAsBackOrder(items); });
            Item("View Purchased Parts...", items => { if (ViewPurchasedParts != null) ViewPurchasedParts(items); });
            Item("Add Item...", items => { if (AddItem != null) AddItem(items); });
            Item("Load Balance...", items => { if (LoadBalance != null) LoadBalance(items); });
            Item("Release to Pending", items => m_oMainSchedulesControl.OnReleaseToPending(items));
            Item("Release to Complete", items => m_oMainSchedulesControl.OnReleaseToComplete(items));
            Item("Move to Schedule...", items => m_oMainSchedulesControl.OnMoveItem(items));
            Item("Remove from Schedule", items => m_oMainSchedulesControl.OnRemoveItem(items));
            menu.Items.Add(new ToolStripSeparator());
            menu.Items.Add("Sort...", null, (s, e) => m_oMainSchedulesControl.OnSort());
            menu.Items.Add("Remove Overridden Sort", null, (s, e) => m_oMainSchedulesControl.OnRemoveOverridenSort());
            Controls.Add(lvSchedule);
        }

        /// <summary>A menu entry for the selected items (none selected: nothing).</summary>
        private void Item(string Text, Action<List<IViewTag>> Run)
        {
            menu.Items.Add(Text, null, (s, e) =>
            {
                List<IViewTag> items = GetSelectedItems();
                if (items.Count > 0)
                    Run(items);
            });
        }

        /// <summary>The status (the screen's tab) and configuration name what the screen fills; the list reads the stored views of its type.</summary>
        public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, AssemblyStatus Status, ViewTypes ViewType, SchedulerConfiguration oConfig)
        {
            m_oDataAccess = oDataAccess;
            this.ViewType = ViewType;
        }

        /// <summary>The list's view type (the schedule's): another type reads its own stored views.</summary>
        public ViewTypes ViewType
        {
            get { return m_eViewType; }
            set
            {
                if (value != m_eViewType)
                {
                    m_alViews = null;
                    m_oCurrentView = null;
                }
                m_eViewType = value;
            }
        }
        private ViewTypes m_eViewType;

        /// <summary>The view the list shows; before its first fill, the default view of its type (the screen reads it on a tab change).</summary>
        public IView View { get { return m_oView ?? (ViewType == ViewTypes.Assembly ? AssemblyView.GenerateDefaultView() : WorkOrderView.GenerateDefaultView()); } }

        /// <summary>Whether the list shows the held items (set by its screen); PendingControl's release reads it.</summary>
        public bool StatusHold { get; set; }

        /// <summary>The user's sort columns (ISortByViewColumn); empty: the view's own sort.</summary>
        public ArrayList SorterObjects { get { return m_alSorterObjects; } }

        /// <summary>The view to fill for the schedule: the current stored view of the list's type (the default, else the first,
        /// until another is chosen), copied, with the user's sort. With no stored view the view is not ready.
        /// Status (the release views or all) and the schedule name the list's preference; the stored views are the same for both.</summary>
        public IView GetViewPreference(int ScheduleID, bool Status)
        {
            if (m_alViews == null)
                LoadViews();
            if (m_oCurrentView == null)
                m_oCurrentView = m_alViews.Cast<IView>().FirstOrDefault(v => v.Default) ?? m_alViews.Cast<IView>().FirstOrDefault();
            if (m_oCurrentView == null)
                throw new ViewNotReadyException("There is no view set up for this list.");
            IView view = m_oCurrentView.CloneMe();
            if (m_alSorterObjects.Count > 0)
            {
                view.ClearSortColumns();
                view.AddSortColumns(new ArrayList(m_alSorterObjects));
            }
            return view;
        }

        /// <summary>The view for a related schedule: the same preference, leaving the list's own view as it is.</summary>
        public IView GetViewPreferenceRelatedSchedule(int ScheduleID, bool Status)
        {
            return GetViewPreference(ScheduleID, Status);
        }

        private void LoadViews()
        {
            m_alViews = m_oDataAccess.GetAllViews(ViewType) ?? new ArrayList();
            btnViews.DropDownItems.Clear();
            foreach (IView view in m_alViews)
            {
                IView chosen = view;
                btnViews.DropDownItems.Add(view.Name, null, (s, e) =>
                {
                    SetCurrentView(chosen.Name);
                    if (m_oMainSchedulesControl != null)
                        m_oMainSchedulesControl.OnChangeView(chosen);
                });
            }
        }

        /// <summary>Makes the stored view of that name the current one.</summary>
        public void SetCurrentView(string currentView)
        {
            if (m_alViews == null)
                LoadViews();
            IView view = m_alViews.Cast<IView>().FirstOrDefault(v => v.Name == currentView);
            if (view != null)
                m_oCurrentView = view;
            btnViews.Text = m_oCurrentView != null ? m_oCurrentView.Name : "Views";
        }

        /// <summary>Keeps the sort columns the user chose (an empty list removes the override).</summary>
        public void SaveUserPreferences(ArrayList alColumns)
        {
            m_alSorterObjects = alColumns == null ? new ArrayList() : new ArrayList(alColumns);
        }

        /// <summary>A header click sorts by that column (again: the other way) and shows the rows in that order.</summary>
        private void SortByColumn(int Column)
        {
            if (m_oView == null || Column >= m_oView.Fields.Count)
                return;
            ISortByViewColumn current = m_alSorterObjects.Count == 1 ? m_alSorterObjects[0] as ISortByViewColumn : null;
            SortOrder order = current != null && current.SortField == Column && current.SortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
            SaveUserPreferences(new ArrayList { new SortByViewColumn(Column, m_oView.Fields[Column].ColumnType, order) });
            m_oView.ClearSortColumns();
            m_oView.AddSortColumns(new ArrayList(m_alSorterObjects));
            FillRows(true);
        }

        /// <summary>The search starts: the list is emptied until the screen hands the filled view back.</summary>
        public void StartSearch()
        {
            lvSchedule.Items.Clear();
            lblProgress.Text = "Searching...";
        }

        /// <summary>Shows the filled view: its fields as columns, its items as rows in the view's sort order.</summary>
        public void RefreshListView(IView oIView, ViewTypes viewType, int scheduleID, int scheduleViewID, bool CreateDummy, int PageNumber)
        {
            ViewType = viewType;
            m_oView = oIView;
            lvSchedule.BeginUpdate();
            lvSchedule.Columns.Clear();
            if (m_oView != null)
                lvSchedule.Columns.AddRange(m_oView.GetColumnHeaders());
            lvSchedule.EndUpdate();
            FillRows(true);
            lblProgress.Text = "";
        }

        private void FillRows(bool Sort)
        {
            lvSchedule.BeginUpdate();
            lvSchedule.Items.Clear();
            if (m_oView != null)
                lvSchedule.Items.AddRange(m_oView.GenerateToListViewItemCollection(false, -1, Sort));
            lvSchedule.EndUpdate();
        }

        public List<IViewTag> GetSelectedItems()
        {
            return lvSchedule.SelectedItems.Cast<ListViewItem>().Select(i => i.Tag as IViewTag).Where(t => t != null).ToList();
        }

        /// <summary>Selects the items of these sequence IDs.</summary>
        public void SetItems(List<int> ItemID)
        {
            foreach (ListViewItem row in lvSchedule.Items)
                row.Selected = row.Tag is IViewTag && ItemID.Contains(((IViewTag)row.Tag).SequenceID);
        }

        public void SetFocusItems()
        {
            lvSchedule.Focus();
            if (lvSchedule.SelectedItems.Count > 0)
                lvSchedule.SelectedItems[0].EnsureVisible();
        }

        public void MoveUp()
        {
            Move(-1);
        }

        public void MoveDown()
        {
            Move(1);
        }

        /// <summary>Moves each selected item one place in the view's sequence (one at the top or bottom stays), keeping them selected.</summary>
        private void Move(int Step)
        {
            if (m_oView == null)
                return;
            List<IViewTag> selected = GetSelectedItems();
            ViewItemCollection items = m_oView.ViewItems;
            List<int> indexes = Enumerable.Range(0, items.Count).Where(i => selected.Contains(items[i].Tag)).ToList();
            if (Step > 0)
                indexes.Reverse();
            foreach (int i in indexes)
            {
                int j = i + Step;
                if (j >= 0 && j < items.Count && !selected.Contains(items[j].Tag))
                    m_oView.SwapItemPosition(items[i].Tag, items[j].Tag);
            }
            FillRows(false);
            SetItems(selected.Select(t => t.SequenceID).ToList());
        }

        public void ProgressBar(string Value)
        {
            lblProgress.Text = Value;
        }

        public void EnableMenu()
        {
            lvSchedule.ContextMenuStrip = menu;
        }

        /// <summary>What the list puts on its tool bar: the stored views to choose from, and its progress.</summary>
        public ToolStripItem[] GetToolStripItems()
        {
            return new ToolStripItem[] { btnViews, lblProgress };
        }
    }
}
