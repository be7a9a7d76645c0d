using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The scanned part's details on the bar-coding scan forms, which no part holds: its code and
    /// description, or a red panel after a refused scan.
    /// </summary>
    public class ItemMasterDetails : UserControl
    {
        private readonly Label lblCode = new Label { Name = "lblCode", Dock = DockStyle.Top, Height = 24 };
        private readonly Label lblDescription = new Label { Name = "lblDescription", Dock = DockStyle.Fill };

        public ItemMasterDetails()
        {
            Controls.Add(lblDescription);
            Controls.Add(lblCode);
        }

        /// <summary>Shows the item.</summary>
        public void SetData(InventoryItem Item)
        {
            BackColor = SystemColors.Control;
            lblCode.Text = Item.Code;
            lblDescription.Text = Item.Description;
        }

        public void ClearData()
        {
            BackColor = SystemColors.Control;
            lblCode.Text = lblDescription.Text = string.Empty;
        }

        /// <summary>Marks the last scan as refused.</summary>
        public void SetError()
        {
            BackColor = Color.Red;
        }
    }
}
