using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>The item's cost history, as the data access lists it, in a read-only grid.</summary>
    public class FormCostHistory : Form
    {
        private readonly DataGridView dgvHistory = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };

        public FormCostHistory()
        {
            Text = "Cost History";
            ClientSize = new Size(560, 320);
            Controls.Add(dgvHistory);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }

        public void Initialize(InventoryItem Item, BaseDataAccess DataAccess)
        {
            Text = "Cost History - " + Item.Code;
            dgvHistory.DataSource = DataAccess.GetItemMasterCostHistory(Item.ItemID);
        }
    }
}
