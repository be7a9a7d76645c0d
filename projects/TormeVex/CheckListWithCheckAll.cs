/*
 * Builds a user control that pairs a CheckedListBox with a top-docked Check All box; clicking that
 * box gives every current item the box's new state.
 */
using System;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>A checked list with a "Check All" box above it that ticks or clears every item.</summary>
    public class CheckListWithCheckAll : UserControl
    {
        private readonly CheckBox chkCheckAll;

        public CheckListWithCheckAll()
        {
            // CheckOnClick toggles an item on a single click; IntegralHeight off lets the list
            // fill the space exactly.
            CheckedListBox = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true, IntegralHeight = false };
            chkCheckAll = new CheckBox { Dock = DockStyle.Top, Text = "Check All" };
            chkCheckAll.Click += chkCheckAll_Click;
            // The list is added before the checkbox because docking is laid out from the last
            // control added, so the Top box takes the top edge first and Fill takes the rest.
            Controls.Add(CheckedListBox);
            Controls.Add(chkCheckAll);
        }

        public CheckedListBox CheckedListBox { get; private set; }

        public void AddItem(object item)
        {
            CheckedListBox.Items.Add(item);
        }

        /// <summary>
        /// Click fires after the box has toggled, so Checked is already the new state; the box does
        /// not track items checked one by one.
        /// </summary>
        private void chkCheckAll_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < CheckedListBox.Items.Count; i++)
                CheckedListBox.SetItemChecked(i, chkCheckAll.Checked);
        }
    }
}
