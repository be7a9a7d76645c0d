using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The scanned part's details on the bar-coding scan forms, written from its callers: its code and
    /// description, or a red panel after a refused scan.
    /// </summary>
    public class ItemMasterDetails : UserControl
    {
        private BaseDataAccess m_oDataAccess;
        private readonly Label lblCode = new Label { Name = "lblCode", Dock = DockStyle.Top, Height = 24 };
        private readonly Label lblDescription = new Label { Name = "lblDescription", Dock = DockStyle.Fill };

        public ItemMasterDetails()
        {
            Controls.Add(lblDescription);
            Controls.Add(lblCode);
        }

        /// <summary>Sets the data access the control reads the item's on-hand quantities with.</summary>
        public void Initialize(BaseDataAccess DataAccess)
        {
            m_oDataAccess = DataAccess;
        }

        /// <summary>Shows the item, with its on-hand quantity at each location when a data access is set.</summary>
        public void SetData(InventoryItem Item)
        {
            BackColor = SystemColors.Control;
            lblCode.Text = Item.Code;
            lblDescription.Text = Item.Description;
            if (m_oDataAccess != null)
                foreach (ItemLocation location in m_oDataAccess.GetItemLocation(Item.ItemID))
                    lblDescription.Text += Environment.NewLine + location.Branch + ": " + location.QuantityOnHand;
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
