/*
 * Lets the user pick a location from a list. Initialize fills the list with the given branches,
 * shown by BranchName. OK, Enter and a double click all call Choose, which stores the selection
 * and closes with OK only when a branch is selected.
 */
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>Picks one of the locations it is handed: OK (or a double click) keeps the chosen one as SelectedBranch.</summary>
    public class SelectBranch : Form
    {
        private readonly ListBox lstBranches = new ListBox { Dock = DockStyle.Fill, DisplayMember = "BranchName" };

        public Branch SelectedBranch { get; private set; }

        public SelectBranch()
        {
            Text = "Select Location";
            ClientSize = new Size(260, 300);
            Button btnOK = new Button { Text = "OK", Dock = DockStyle.Bottom };
            btnOK.Click += delegate { Choose(); };
            lstBranches.DoubleClick += delegate { Choose(); };
            Controls.Add(lstBranches);
            Controls.Add(btnOK);
            AcceptButton = btnOK;
        }

        public void Initialize(BranchList Branches)
        {
            // Clearing first means a second Initialize replaces the list instead of adding
            // duplicates.
            lstBranches.Items.Clear();
            foreach (Branch branch in Branches)
                lstBranches.Items.Add(branch);
        }

        private void Choose()
        {
            // With no selection, the as cast gives null, which also overwrites any earlier
            // SelectedBranch, and the dialog stays open.
            SelectedBranch = lstBranches.SelectedItem as Branch;
            if (SelectedBranch != null)
                DialogResult = DialogResult.OK;
        }
    }
}
