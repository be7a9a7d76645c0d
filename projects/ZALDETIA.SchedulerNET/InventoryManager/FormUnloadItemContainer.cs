/*
 * Single-choice dialog for an unload destination. The constructor lists the given locations and
 * preselects one by branch name, and OK stores the chosen Branch in SelectedBranch.
 */
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.InventoryManager
{
    /// <summary>Asks where the items unloaded from a container go: one of the locations it is handed,
    /// the container's own branch chosen first. OK keeps the choice as SelectedBranch.</summary>
    public class FormUnloadItemContainer : Form
    {
        /// <summary>
        /// Shows each Branch by its BranchName while the items stay Branch objects.
        /// </summary>
        private readonly ComboBox cboLocation = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "BranchName" };

        public Branch SelectedBranch { get; private set; }

        public FormUnloadItemContainer(string ContainerCode, string BranchName, BranchList Locations)
        {
            Text = "Unload " + ContainerCode;
            ClientSize = new Size(300, 100);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Label label = new Label { Text = "Unload to location:", AutoSize = true, Location = new Point(12, 15) };
            cboLocation.SetBounds(130, 12, 158, 22);
            foreach (Branch location in Locations)
            {
                cboLocation.Items.Add(location);
                // Names are compared exactly; if several locations share the name, the last of
                // them stays selected.
                if (location.BranchName == BranchName)
                    cboLocation.SelectedItem = location;
            }
            // Without a match the first location is chosen; with no locations, nothing is.
            if (cboLocation.SelectedIndex < 0 && cboLocation.Items.Count > 0)
                cboLocation.SelectedIndex = 0;
            Button btnOK = new Button { Text = "OK" };
            btnOK.SetBounds(132, 64, 75, 26);
            btnOK.Click += delegate
            {
                SelectedBranch = cboLocation.SelectedItem as Branch;
                // With nothing chosen, OK leaves the form open, since btnOK carries no
                // DialogResult; only Cancel or Escape then closes it.
                if (SelectedBranch != null)
                    DialogResult = DialogResult.OK;
            };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.SetBounds(213, 64, 75, 26);
            Controls.AddRange(new Control[] { label, cboLocation, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }
    }
}
