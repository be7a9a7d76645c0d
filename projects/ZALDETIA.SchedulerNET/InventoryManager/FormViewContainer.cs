using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>Shows what a container holds (parts, sequences, work orders and containers, with their quantities), read only.</summary>
    public class FormViewContainer : Form
    {
        public FormViewContainer(int ContainerID, BaseDataAccess DataAccess)
        {
            ContainerWithQuantity container = DataAccess.GetContainer(ContainerID);
            Text = "Container " + (container == null ? ContainerID.ToString() : container.ContainerCode);
            ClientSize = new Size(480, 320);
            StartPosition = FormStartPosition.CenterParent;
            ListView lvItems = new ListView { View = System.Windows.Forms.View.Details, FullRowSelect = true, Dock = DockStyle.Fill };
            lvItems.Columns.Add("Code", 140);
            lvItems.Columns.Add("Type", 90);
            lvItems.Columns.Add("Quantity", 80);
            lvItems.Columns.Add("Location", 140);
            foreach (ItemContainer item in DataAccess.GetAllItemsForContainer(ContainerID))
                lvItems.Items.Add(new ListViewItem(new[] { item.Code, item.ItemType.ToString(), item.QtyOnHand.ToString(), item.LocationName }));
            Controls.Add(lvItems);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }
}
