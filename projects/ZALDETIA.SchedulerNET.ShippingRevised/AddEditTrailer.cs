/*
 * Edits a trailer's values in a fixed dialog. The constructor lays out labelled fields in a
 * two-column table with OK and Cancel below. Initialize copies the trailer's values into the
 * fields and binds the branch list. OK's handler parses both capacities, writes every field back
 * into the trailer held from Initialize, and closes with OK. Initialize must therefore run before
 * OK is clicked. Capacities are shown and parsed in the current culture.
 */
using System;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The trailer screen's add/edit dialog, written from its callers: the trailer's name, VIN and plate numbers, size,
    /// type, weight and area capacities and branch. OK writes them into the trailer handed in (the screen
    /// saves it); a capacity that is not a number is refused.
    /// </summary>
    public class AddEditTrailer : Form
    {
        private readonly TableLayoutPanel panelFields = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true };
        private readonly TextBox txtName = new TextBox { Name = "txtName", Width = 200 };
        private readonly TextBox txtVinNumber = new TextBox { Name = "txtVinNumber", Width = 200 };
        private readonly TextBox txtPlateNumber = new TextBox { Name = "txtPlateNumber", Width = 200 };
        private readonly TextBox txtSize = new TextBox { Name = "txtSize", Width = 200 };
        private readonly TextBox txtType = new TextBox { Name = "txtType", Width = 200 };
        private readonly TextBox txtCapacity = new TextBox { Name = "txtCapacity", Width = 200 };
        private readonly TextBox txtAreaCapacity = new TextBox { Name = "txtAreaCapacity", Width = 200 };
        private readonly ComboBox cboBranch = new ComboBox { Name = "cboBranch", Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
        /// <summary>
        /// OK has no DialogResult of its own, so a failed parse keeps the dialog open. The handler
        /// sets OK itself only after the values are written.
        /// </summary>
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK" };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel };
        /// <summary>
        /// Set only by Initialize. Clicking OK before Initialize runs dereferences a null field.
        /// </summary>
        private Truck m_oTruck;

        public AddEditTrailer()
        {
            Size = new Size(360, 330);
            StartPosition = FormStartPosition.CenterParent;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            AddField("Name", txtName);
            AddField("VIN Number", txtVinNumber);
            AddField("Plate Number", txtPlateNumber);
            AddField("Size", txtSize);
            AddField("Type", txtType);
            AddField("Capacity", txtCapacity);
            AddField("Area Capacity", txtAreaCapacity);
            AddField("Branch", cboBranch);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 35 };
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            Controls.Add(panelFields);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            btnOK.Click += new EventHandler(btnOK_Click);
        }

        /// <summary>
        /// In the two-column table each call fills one row, label on the left and field on the
        /// right. The order of the calls is the order of the rows.
        /// </summary>
        private void AddField(string Label, Control Field)
        {
            panelFields.Controls.Add(new Label { Text = Label, AutoSize = true, Anchor = AnchorStyles.Left });
            panelFields.Controls.Add(Field);
        }

        /// <summary>Shows the trailer; Branches' first table (Name, BranchID) fills the branch list, on the trailer's branch when editing, else on DefaultBranchID.</summary>
        public void Initialize(Truck Truck, bool IsEdit, DataSet Branches, int DefaultBranchID)
        {
            m_oTruck = Truck;
            Text = IsEdit ? "Edit Trailer" : "Add Trailer";
            txtName.Text = Truck.Name;
            txtVinNumber.Text = Truck.VinNumber;
            txtPlateNumber.Text = Truck.PlateNumber;
            txtSize.Text = Truck.Size;
            txtType.Text = Truck.Type;
            txtCapacity.Text = Truck.Capacity.ToString(CultureInfo.CurrentCulture);
            txtAreaCapacity.Text = Truck.AreaCapacity.ToString(CultureInfo.CurrentCulture);
            // Branches must hold at least one table, with Name and BranchID columns.
            cboBranch.DataSource = Branches.Tables[0];
            cboBranch.DisplayMember = "Name";
            cboBranch.ValueMember = "BranchID";
            // Creating the combo's handle here makes the bound rows exist before SelectedValue is
            // set below, while the form is not yet shown.
            cboBranch.CreateControl();
            int branchID = IsEdit ? Truck.BranchID : DefaultBranchID;
            // An ID of 0 or below leaves the combo on whatever row the binding selected.
            if (branchID > 0)
                cboBranch.SelectedValue = branchID;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            double capacity, areaCapacity;
            // Both values are parsed before anything is written, so a refusal leaves the trailer
            // unchanged. NumberStyles.Float allows a sign, a decimal point and an exponent but no
            // group separators. In en-US, "12.5" and "1e3" parse, but "1,200" is refused.
            if (!double.TryParse(txtCapacity.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out capacity)
                || !double.TryParse(txtAreaCapacity.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out areaCapacity))
            {
                ZALDETIABox.Show("The capacity and the area capacity must be numbers.", "Trailer", MessageBoxButtons.OK);
                return;
            }
            m_oTruck.Name = txtName.Text;
            m_oTruck.VinNumber = txtVinNumber.Text;
            m_oTruck.PlateNumber = txtPlateNumber.Text;
            m_oTruck.Size = txtSize.Text;
            m_oTruck.Type = txtType.Text;
            m_oTruck.Capacity = capacity;
            m_oTruck.AreaCapacity = areaCapacity;
            // With no branch selected, the trailer keeps its earlier branch ID and name.
            if (cboBranch.SelectedValue != null)
            {
                m_oTruck.BranchID = Convert.ToInt32(cboBranch.SelectedValue);
                m_oTruck.BranchName = cboBranch.Text;
            }
            // Setting DialogResult closes the dialog when it is shown modally.
            DialogResult = DialogResult.OK;
        }
    }
}
