/*
 * Lists the container types from the data access and edits one at a time. Choosing a list entry or
 * pressing Add puts a type into m_oType and its text boxes, and Save copies the trimmed text back
 * into that same object before storing it. The list holds the type objects themselves, so the
 * edited instance is the one shown and found again.
 */
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>The container types: each one's name and code prefix are edited in place and saved; Add
    /// starts a new type, which Save adds.</summary>
    public class FormContainerType : Form
    {
        private readonly BaseDataAccess m_oDataAccess;
        private readonly ListBox lstTypes = new ListBox { DisplayMember = "Name" };
        private readonly TextBox txtName = new TextBox();
        private readonly TextBox txtPrefix = new TextBox();
        /// <summary>
        /// The type being edited; null when nothing is selected, and then Save refuses.
        /// </summary>
        private ContainerType m_oType;

        public FormContainerType(Icon Icon, BaseDataAccess DataAccess, ZALDETIA.ApplicationObject.clsApplicationObject AppObject)
        {
            m_oDataAccess = DataAccess;
            this.Icon = Icon;
            Text = "Container Types";
            ClientSize = new Size(420, 260);
            StartPosition = FormStartPosition.CenterParent;
            lstTypes.SetBounds(12, 12, 180, 236);
            lstTypes.SelectedIndexChanged += delegate { ShowType(lstTypes.SelectedItem as ContainerType); };
            Label lblName = new Label { Text = "Name:", AutoSize = true, Location = new Point(204, 15) };
            txtName.SetBounds(260, 12, 148, 22);
            Label lblPrefix = new Label { Text = "Prefix:", AutoSize = true, Location = new Point(204, 45) };
            txtPrefix.SetBounds(260, 42, 148, 22);
            Button btnAdd = new Button { Text = "Add" };
            btnAdd.SetBounds(204, 80, 75, 26);
            btnAdd.Click += delegate { btnAddClick(); };
            Button btnSave = new Button { Text = "Save" };
            btnSave.SetBounds(285, 80, 75, 26);
            btnSave.Click += delegate { Save(); };
            Button btnClose = new Button { Text = "Close", DialogResult = DialogResult.Cancel };
            btnClose.SetBounds(333, 222, 75, 26);
            Controls.AddRange(new Control[] { lstTypes, lblName, txtName, lblPrefix, txtPrefix, btnAdd, btnSave, btnClose });
            CancelButton = btnClose;
            foreach (ContainerType type in m_oDataAccess.GetAllContainerTypes())
                lstTypes.Items.Add(type);
        }

        /// <summary>Starts a new type: its name and prefix are typed, Save adds it.</summary>
        public void btnAddClick()
        {
            // Clearing first matters: it raises SelectedIndexChanged, which calls ShowType(null);
            // done afterwards, it would wipe the new type and Save would refuse.
            lstTypes.ClearSelected();
            ShowType(new ContainerType());
            txtName.Select();
        }

        private void ShowType(ContainerType Type)
        {
            m_oType = Type;
            txtName.Text = Type == null ? string.Empty : Type.Name;
            txtPrefix.Text = Type == null ? string.Empty : Type.Prefix;
        }

        private void Save()
        {
            // A name or prefix that is blank or only spaces is refused, and nothing is saved.
            if (m_oType == null || txtName.Text.Trim().Length == 0 || txtPrefix.Text.Trim().Length == 0)
            {
                MessageBox.Show(this, "Enter the type's name and prefix.", Text);
                return;
            }
            m_oType.Name = txtName.Text.Trim();
            m_oType.Prefix = txtPrefix.Text.Trim();
            m_oDataAccess.SaveContainerType(m_oType);
            // A saved type is set again in its place, so the list shows its new name.
            int index = lstTypes.Items.IndexOf(m_oType);
            // A type from Add is not in the list yet: ContainerType does not override Equals, so
            // IndexOf compares references, returns -1, and the type is appended.
            if (index < 0)
                lstTypes.Items.Add(m_oType);
            else
                lstTypes.Items[index] = m_oType;
            // If the selected index changes, this raises SelectedIndexChanged, which shows the
            // trimmed values again.
            lstTypes.SelectedItem = m_oType;
        }
    }
}
