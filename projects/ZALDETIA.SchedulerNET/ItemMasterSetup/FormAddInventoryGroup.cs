// Written from its caller (MasterControlInventory, its New > Group command).
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>A new item group's name, saved on OK; an empty name is refused.</summary>
    public class FormAddInventoryGroup : Form
    {
        private BaseDataAccess m_oDA;
        private InventoryItemGroup m_oGroup;
        private readonly TextBox txtName = new TextBox { Left = 90, Top = 12, Width = 180 };

        public FormAddInventoryGroup()
        {
            Text = "Add Inventory Group";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new System.Drawing.Size(284, 80);
            Button btnOK = new Button { Left = 114, Top = 46, Text = "OK" };
            Button btnCancel = new Button { Left = 195, Top = 46, Text = "Cancel", DialogResult = DialogResult.Cancel };
            // OK has no DialogResult of its own, so the form stays open until Save sets one after
            // a valid save.
            btnOK.Click += (s, e) => Save();
            Controls.AddRange(new Control[] { new Label { Left = 12, Top = 15, Width = 70, Height = 15, Text = "Name" }, txtName, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>
        /// Call this before the dialog is shown, because Save uses both the data access and the
        /// group set here.
        /// </summary>
        public void InitializeAdditionalData(BaseDataAccess dataAccess, InventoryItemGroup group, clsApplicationObject appObject)
        {
            m_oDA = dataAccess;
            m_oGroup = group;
            // Fills the box with the group's current name.
            txtName.Text = group.Name;
        }

        private void Save()
        {
            // A name made only of spaces counts as empty; after the message the dialog stays open.
            if (txtName.Text.Trim().Length == 0)
            {
                ZALDETIABox.Show("Please enter the group's name.", Text, MessageBoxButtons.OK);
                return;
            }
            // The caller's group object is changed in place, so it holds the trimmed name from
            // here on, even if the save call then fails.
            m_oGroup.Name = txtName.Text.Trim();
            m_oDA.SaveInventoryItemGroup(m_oGroup);
            // Closes with OK only after SaveInventoryItemGroup has returned.
            DialogResult = DialogResult.OK;
        }
    }
}
