// Written from its caller (ZALDETIA.InventoryManager's MasterControlInventory, an item location's Chart command).
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>An item's quantities at each of its locations, the clicked location selected.</summary>
    public class ChartForm : Form
    {
        /// <summary>
        /// Shows one row per location under the columns that the constructor adds, and full-row
        /// selection highlights the whole row of the chosen location.
        /// </summary>
        private readonly ListView lvLocations = new ListView { Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, FullRowSelect = true };

        public ChartForm(SchedulerConfiguration schedulerConfig)
        {
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(480, 260);
            lvLocations.Columns.Add("Location", 160);
            lvLocations.Columns.Add("On hand", 100);
            lvLocations.Columns.Add("Committed", 100);
            Controls.Add(lvLocations);
        }

        /// <summary>
        /// Call this once, because each call appends rows and never clears the earlier ones.
        /// </summary>
        public void Initialize(string code, int itemID, ItemLocationList locations, string branch)
        {
            Text = "Item " + code;
            // Every location whose Branch equals branch exactly is selected, so a duplicate branch
            // selects more than one row and no match selects none.
            foreach (ItemLocation location in locations)
                lvLocations.Items.Add(new ListViewItem(new[] { location.Branch, location.QuantityOnHand.ToString(), location.CommittedQuantity.ToString() }) { Selected = location.Branch == branch });
        }
    }
}
