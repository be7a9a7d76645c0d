/*
 * Collects one entry name in a small fixed-size dialog. The two subclasses only set the title text
 * and expose the name under their own property. The base constructor adds a text box and OK and
 * Cancel buttons, wired as the accept and cancel buttons, so Enter or Escape closes the dialog
 * with that button's result. StatusForm chooses "Add" or "Edit" for the title, and the name is
 * read back trimmed.
 */
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// The name dialog of the purchasing list forms (FormFreeOnBoard, FormPOShippingMethod),
    /// which the given code lacks: a new entry's name, or with StatusForm 1 the edited entry's.
    /// </summary>
    public class FormAddListEntry : Form
    {
        private readonly string m_sEntry;
        private int m_iStatusForm;
        private readonly TextBox txtName = new TextBox { Name = "txtName", Location = new Point(12, 12), Width = 260 };

        public FormAddListEntry(string Entry)
        {
            m_sEntry = Entry;
            // The buttons carry their own DialogResult, so a click closes the dialog with no
            // handler, and nothing checks the name before it closes.
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(116, 44) };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(197, 44) };
            Controls.AddRange(new Control[] { txtName, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            ClientSize = new Size(284, 79);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            // This goes through the setter so the title reads "Add " plus the entry from the
            // start; it depends on m_sEntry being assigned above.
            StatusForm = 0;
        }

        /// <summary>0 to add an entry, 1 to edit one.</summary>
        public int StatusForm
        {
            get { return m_iStatusForm; }
            set
            {
                m_iStatusForm = value;
                // Any value other than 1 gives "Add", so 1 shows "Edit Free On Board" while 0 or 2
                // shows "Add Free On Board".
                Text = (value == 1 ? "Edit " : "Add ") + m_sEntry;
            }
        }

        protected string EntryName
        {
            // Only the getter trims, so a name set with surrounding spaces reads back without
            // them.
            get { return txtName.Text.Trim(); }
            set { txtName.Text = value; }
        }
    }

    public class FormAddFreeOnBoard : FormAddListEntry
    {
        public FormAddFreeOnBoard() : base("Free On Board") { }

        public string NameFOB
        {
            get { return EntryName; }
            set { EntryName = value; }
        }
    }

    public class FormAddPOShippingMethod : FormAddListEntry
    {
        public FormAddPOShippingMethod() : base("PO Shipping Method") { }

        public string NameShipMethod
        {
            get { return EntryName; }
            set { EntryName = value; }
        }
    }
}
