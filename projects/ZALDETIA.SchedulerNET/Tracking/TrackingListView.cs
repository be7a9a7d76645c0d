using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Written for the tracking views: what the tracking display's views share, a title over a
    /// list of the rows handed in (every other row in the alternate colour, each row's item in its Tag) and a context
    /// menu; a double click or Enter on a row opens it (ItemOpened), Up climbs a level (ClimbUpClicked).</summary>
    public abstract class TrackingListView : UserControl
    {
        protected readonly Label lblTitle;
        protected readonly ListView lvItems;
        protected readonly ContextMenuStrip cmItems;
        protected Color m_oAlternateRowColor = SystemColors.Window;

        protected TrackingListView(params string[] Columns)
        {
            lvItems = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, FullRowSelect = true, HideSelection = false, Name = "lvItems" };
            foreach (string column in Columns)
                lvItems.Columns.Add(column, 120);
            lvItems.ItemActivate += (s, e) => { if (lvItems.SelectedItems.Count > 0) ItemOpened(lvItems.SelectedItems[0].Tag); };
            cmItems = new ContextMenuStrip();
            lvItems.ContextMenuStrip = cmItems;
            lblTitle = new Label { Dock = DockStyle.Top, Height = 24, Font = new Font("Tahoma", 10F, FontStyle.Bold), Name = "lblTitle" };
            LinkLabel lnkUp = new LinkLabel { Dock = DockStyle.Top, Height = 18, Text = "Up", Name = "lnkUp" };
            lnkUp.LinkClicked += (s, e) => ClimbUpClicked();
            Controls.Add(lvItems);
            Controls.Add(lnkUp);
            Controls.Add(lblTitle);
        }

        /// <summary>Empties the list and shows the title.</summary>
        protected void Clear(string Title)
        {
            lblTitle.Text = Title;
            lvItems.Items.Clear();
        }

        protected ListViewItem AddRow(object Item, params object[] Cells)
        {
            string[] texts = Array.ConvertAll(Cells, c => Convert.ToString(c));
            ListViewItem row = new ListViewItem(texts) { Tag = Item };
            if (lvItems.Items.Count % 2 == 1)
                row.BackColor = m_oAlternateRowColor;
            lvItems.Items.Add(row);
            return row;
        }

        protected void AddMenu(string Text, Action OnClick)
        {
            cmItems.Items.Add(Text, null, (s, e) => OnClick());
        }

        /// <summary>The items of the selected rows, of the type asked.</summary>
        protected System.Collections.Generic.List<T> Selected<T>()
        {
            System.Collections.Generic.List<T> items = new System.Collections.Generic.List<T>();
            foreach (ListViewItem row in lvItems.SelectedItems)
                if (row.Tag is T)
                    items.Add((T)row.Tag);
            return items;
        }

        /// <summary>Selects and shows the first row whose item matches.</summary>
        protected void SelectRow(Predicate<object> Match)
        {
            foreach (ListViewItem row in lvItems.Items)
            {
                row.Selected = Match(row.Tag);
                if (row.Selected)
                    row.EnsureVisible();
            }
        }

        /// <summary>The work order rows' menu: change status and back order (with their rights), rush and remove rush
        /// (with the right to edit work orders, once the user confirms), each on the chosen work orders.</summary>
        protected void AddWorkOrderMenus(bool ChangeStatusAllowed, bool BackOrderAllowed, bool EditWorkOrderAllowed,
            Action<System.Collections.Generic.List<TormeVex.Scheduling.WorkOrder>> ChangeStatus, Action<int> MarkBackOrder, Action<int, bool> Rush)
        {
            if (ChangeStatusAllowed)
                AddMenu("Change Status...", () => ChangeStatus(Selected<TormeVex.Scheduling.WorkOrder>()));
            if (BackOrderAllowed)
                AddMenu("Mark Back Order...", () => Selected<TormeVex.Scheduling.WorkOrder>().ForEach(wo => MarkBackOrder(wo.WorkOrderID)));
            if (EditWorkOrderAllowed)
                foreach (bool rush in new[] { true, false })
                    AddMenu(rush ? "Mark Rush" : "Remove Rush", () =>
                    {
                        if (ZALDETIA.TrackingShared.TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(rush))
                            Selected<TormeVex.Scheduling.WorkOrder>().ForEach(wo => Rush(wo.WorkOrderID, rush));
                    });
        }

        protected abstract void ItemOpened(object Item);

        protected abstract void ClimbUpClicked();
    }
}
