/*
 * Dialog that creates containers in bulk. The constructor fills the type and location lists from
 * the data access. OK codes and saves each container in turn, then saves the type with its
 * advanced number. Cancel, or OK without a type and a location, saves nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Written from its caller, ZALDETIA.SchedulerNET's container list (its "New Batch Container" entry):
    /// makes a number of new, empty containers of a type at a location, coded as the container form
    /// codes a new one (the type's prefix, a dash and its next number, three digits at least), and
    /// keeps the type's last number.
    /// </summary>
    public class FormCreateBatch : Form
    {
        private readonly BaseDataAccess m_oDataAccess;
        private readonly ComboBox cboType = new ComboBox { Name = "cboType", DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox cboLocation = new ComboBox { Name = "cboLocation", DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "BranchName" };
        /// <summary>
        /// From 1 to 1000 containers per batch.
        /// </summary>
        private readonly NumericUpDown nudCount = new NumericUpDown { Name = "nudCount", Minimum = 1, Maximum = 1000, Value = 1 };
        private readonly CheckBox chkInternal = new CheckBox { Name = "chkInternal", Text = "Internal" };

        public FormCreateBatch(BaseDataAccess DataAccess, clsApplicationObject AppObject, SchedulerConfiguration Config)
        {
            m_oDataAccess = DataAccess;
            Text = "Create Batch Containers";
            ClientSize = new Size(300, 170);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            AddRow("Type", cboType, 12);
            AddRow("Location", cboLocation, 42);
            AddRow("Quantity", nudCount, 72);
            chkInternal.SetBounds(90, 100, 190, 22);
            Button btnOK = new Button { Name = "btnOK", Text = "OK" };
            btnOK.SetBounds(124, 135, 75, 25);
            btnOK.Click += btnOK_Click;
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.SetBounds(208, 135, 75, 25);
            Controls.AddRange(new Control[] { chkInternal, btnOK, btnCancel });
            CancelButton = btnCancel;
            cboType.Items.AddRange(DataAccess.GetAllContainerTypes().ToArray());
            cboLocation.Items.AddRange(DataAccess.GetAllLocation(true).ToArray());
        }

        /// <summary>
        /// Places a caption and its input on one row at Top; the label sits 3 pixels lower so its
        /// text lines up with the input's.
        /// </summary>
        private void AddRow(string Caption, Control Input, int Top)
        {
            Label label = new Label { Text = Caption };
            label.SetBounds(12, Top + 3, 75, 20);
            Input.SetBounds(90, Top, 190, 21);
            Controls.Add(label);
            Controls.Add(Input);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Without both choices the warning shows and the form stays open, since btnOK sets no
            // DialogResult of its own.
            if (cboType.SelectedIndex < 0 || cboLocation.SelectedIndex < 0)
            {
                ZALDETIABox.Show("Please choose a container type and a location.", "Warning", MessageBoxButtons.OK);
                return;
            }
            ContainerType type = (ContainerType)cboType.SelectedItem;
            Branch location = (Branch)cboLocation.SelectedItem;
            // Every container gets the name of the location's parent branch, looked up once before
            // the loop, not the location's own name.
            string branchName = m_oDataAccess.GetParentBranch(location.BranchID, false).BranchName;
            for (int i = 0; i < nudCount.Value; i++)
            {
                // Number is raised before coding, so codes continue after the last one used: with
                // prefix BOX, Number 41 and a quantity of 3, the codes are BOX-042, BOX-043 and
                // BOX-044, and Number ends at 44. Past 999 the format just grows, so 1000 gives
                // BOX-1000.
                type.Number++;
                ContainerWithQuantity container = new ContainerWithQuantity();
                container.ContainerCode = type.Prefix + "-" + type.Number.ToString("000");
                container.ContainerTypeID = type.ContainerTypeID;
                container.LocationID = location.BranchID;
                container.BranchName = branchName;
                container.IsActive = true;
                container.Internal = chkInternal.Checked;
                m_oDataAccess.SaveContainer(container);
            }
            // The type is saved once, after all the containers, and stores the last number used.
            m_oDataAccess.SaveContainerType(type);
            // Setting DialogResult closes the modal dialog with OK.
            DialogResult = DialogResult.OK;
        }
    }
}
