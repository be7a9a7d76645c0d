/*
 * Adds or edits one vendor part at one location. Initialize copies the VendorPart into the inputs
 * and, when editing, locks the item and location; when adding, the typed item code is resolved and
 * its locations loaded when the code box loses focus and again on OK. btnOK_Click checks the item,
 * location, part number and cost in turn and writes the entries back into the same VendorPart. The
 * default-vendor tick, the keep-at-others tick and the ticked template IDs are not written into
 * it; the caller reads them through properties after the dialog closes. The template lists stay
 * hidden unless the configuration turns their feature on.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Adds or edits one vendor part at one location (the vendor set-up opens it; written
    /// from its calls in its plainest form): the item by code, its location, the vendor's part number,
    /// description, cost and lead time, whether it applies to all the item's locations and whether the
    /// vendor is the location's default, and, where the configuration uses them, the vendor's landed cost
    /// and discount templates for the part (those the vendor uses ticked; always-apply ones are not
    /// listed, as the vendor's own lists leave them out of what they save). OK writes the entries into
    /// the vendor part handed in.
    /// </summary>
    public class AddEditVendorPart : Form
    {
        private readonly TextBox txtItemCode = new TextBox { Name = "txtItemCode" };
        private readonly ComboBox cboLocation = new ComboBox { Name = "cboLocation", DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly TextBox txtPartNumber = new TextBox { Name = "txtPartNumber" };
        private readonly TextBox txtDescription = new TextBox { Name = "txtDescription" };
        private readonly TextBox txtCost = new TextBox { Name = "txtCost" };
        /// <summary>
        /// Lead time runs from 0 to 9999 days; Initialize clamps the stored value into that range
        /// because NumericUpDown throws on a Value outside Minimum and Maximum.
        /// </summary>
        private readonly NumericUpDown numLeadTime = new NumericUpDown { Name = "numLeadTime", Maximum = 9999 };
        private readonly CheckBox chkAllLocations = new CheckBox { Name = "chkAllLocations", Text = "Use for all locations", AutoSize = true };
        private readonly CheckBox chkDefault = new CheckBox { Name = "chkDefault", Text = "Default vendor for the location", AutoSize = true };
        /// <summary>
        /// Shown only when editing a part that applies to all locations.
        /// </summary>
        private readonly CheckBox chkKeepOthers = new CheckBox { Name = "chkKeepOthers", Text = "Keep at the other locations", AutoSize = true, Visible = false };
        private readonly CheckedListBox lstLandedCosts = new CheckedListBox { Name = "lstLandedCosts", Height = 60, Visible = false };
        private readonly CheckedListBox lstDiscounts = new CheckedListBox { Name = "lstDiscounts", Height = 60, Visible = false };
        /// <summary>
        /// btnOK has no DialogResult, so the form stays open until btnOK_Click sets OK after its
        /// checks pass.
        /// </summary>
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK" };
        private readonly Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
        private readonly ErrorProvider errorProvider = new ErrorProvider();
        private VendorPart m_oVendorPart;
        private BaseDataAccess m_oDataAccess;

        public AddEditVendorPart()
        {
            Text = "Vendor Part";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            // Two columns: each AddRow adds a label and then its input, which the table places
            // side by side on one row.
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, AutoSize = true, Padding = new Padding(8) };
            AddRow(table, "Item", txtItemCode);
            AddRow(table, "Location", cboLocation);
            AddRow(table, "Vendor part number", txtPartNumber);
            AddRow(table, "Description", txtDescription);
            AddRow(table, "Cost", txtCost);
            AddRow(table, "Lead time (days)", numLeadTime);
            AddRow(table, "", chkAllLocations);
            AddRow(table, "", chkDefault);
            AddRow(table, "", chkKeepOthers);
            AddRow(table, "Landed costs", lstLandedCosts);
            AddRow(table, "Discounts", lstDiscounts);
            FlowLayoutPanel buttons = new FlowLayoutPanel { FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            AddRow(table, "", buttons);
            Controls.Add(table);
            ClientSize = new Size(420, 470);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            // Leaving the code box reloads the locations for the code typed.
            txtItemCode.Leave += (sender, e) => LoadLocations();
            // Keeping the part at other locations means nothing while it applies to all, so that
            // box is disabled then; the handler also runs when Initialize sets the tick.
            chkAllLocations.CheckedChanged += (sender, e) => chkKeepOthers.Enabled = !chkAllLocations.Checked;
            btnOK.Click += btnOK_Click;
        }

        private static void AddRow(TableLayoutPanel Table, string Label, Control Input)
        {
            Table.Controls.Add(new Label { Text = Label, AutoSize = true, Anchor = AnchorStyles.Left });
            // Every input, the button panel included, is made 220 pixels wide.
            Input.Width = 220;
            Table.Controls.Add(Input);
        }

        /// <summary>
        /// Edit: the part's item and location are fixed and the vendor's default shows whether the
        /// location's default vendor is this one; new: item and location are chosen. A part that
        /// applied to all locations may be kept at the others when that is unticked.
        /// </summary>
        public void Initialize(bool Edit, bool FromVendor, VendorPart VendorPart, BaseDataAccess DataAccess, Icon Icon, ItemLocation Location)
        {
            // Kept by reference; OK writes the entries into this same object.
            m_oVendorPart = VendorPart;
            m_oDataAccess = DataAccess;
            if (Icon != null)
                this.Icon = Icon;
            Text = (Edit ? "Edit" : "Add") + " Vendor Part - " + VendorPart.VendorName;
            txtPartNumber.Text = VendorPart.VendorPartNumber;
            txtDescription.Text = VendorPart.VendorPartDescription;
            txtCost.Text = VendorPart.Cost.ToString();
            // Example: a stored lead time of -5 shows as 0 and one of 20000 as 9999.
            numLeadTime.Value = Math.Max(0, Math.Min(numLeadTime.Maximum, VendorPart.LeadTime));
            chkAllLocations.Checked = VendorPart.ApplyToAllLocations;
            // Never shown when adding.
            chkKeepOthers.Visible = Edit && VendorPart.ApplyToAllLocations;
            if (Edit)
            {
                InventoryItem item = DataAccess.GetInventoryItem(VendorPart.ItemID);
                // When no item is found for the ID, the ID itself is shown in place of a code.
                txtItemCode.Text = item == null ? VendorPart.ItemID.ToString() : item.Code;
                txtItemCode.ReadOnly = true;
                // When editing, the only location offered is the part's own, so the combo box
                // holds one entry and is disabled.
                cboLocation.Items.Add(new LocationEntry(VendorPart.BranchID, VendorPart.Branch));
                cboLocation.SelectedIndex = 0;
                cboLocation.Enabled = false;
            }
            // Ticked only when a location is given and its default vendor is this part's vendor; a
            // null location leaves it unticked.
            chkDefault.Checked = Location != null && Location.DefaultVendorID == VendorPart.VendorID;
            if (DataAccess.SchedulerConfiguration.LandedCosts)
                FillTemplates(lstLandedCosts, DataAccess.GetLandedCostTemplatesForVendorSetup(VendorPart.VendorID), "LandedCostTemplateID");
            if (DataAccess.SchedulerConfiguration.VendorDiscounts)
                FillTemplates(lstDiscounts, DataAccess.GetDiscountTemplatesForVendor(VendorPart.VendorID), "VendorDiscountTemplateID");
        }

        private static void FillTemplates(CheckedListBox List, System.Data.DataTable Templates, string IDColumn)
        {
            List.Visible = true;
            foreach (System.Data.DataRow row in Templates.Rows)
            {
                // Templates flagged AlwaysApply are skipped; a null flag counts as false.
                // UseForVendor, also false when null, gives each listed template its first tick.
                if (!row.IsNull("AlwaysApply") && Convert.ToBoolean(row["AlwaysApply"]))
                    continue;
                List.Items.Add(new TemplateEntry(Convert.ToInt32(row[IDColumn]), row["Name"].ToString()),
                    !row.IsNull("UseForVendor") && Convert.ToBoolean(row["UseForVendor"]));
            }
        }

        private static List<int> CheckedIDs(CheckedListBox List)
        {
            // Checked items come in list order; a hidden list has none and gives an empty list.
            return List.CheckedItems.Cast<TemplateEntry>().Select(t => t.ID).ToList();
        }

        /// <summary>The location's default vendor is to be this vendor.</summary>
        public bool IsDefaultForVendor
        {
            get { return chkDefault.Checked; }
        }

        /// <summary>The part stays at the item's other locations when it no longer applies to all.</summary>
        public bool KeepVendorPartAtOtherLocations
        {
            get { return chkKeepOthers.Checked; }
        }

        /// <summary>The landed cost templates ticked, comma separated.</summary>
        public string LandedCostTemplateIDs
        {
            // Example: templates 3 and 7 ticked give "3,7"; none ticked give an empty string.
            get { return string.Join(",", CheckedIDs(lstLandedCosts)); }
        }

        /// <summary>The discount templates ticked.</summary>
        public List<int> VendorDiscountTemplateIDs
        {
            get { return CheckedIDs(lstDiscounts); }
        }

        /// <summary>
        /// The item found for the typed code, or 0 when the code is blank or unknown. Only
        /// LoadLocations sets it, so when editing it stays 0 and is not used.
        /// </summary>
        private int m_iItemID;

        private void LoadLocations()
        {
            // When editing (read-only code) or before Initialize (no data access), the list is
            // left as it is.
            if (txtItemCode.ReadOnly || m_oDataAccess == null)
                return;
            // The location chosen stays chosen when the item's locations are read again (OK reads them too).
            LocationEntry chosen = cboLocation.SelectedItem as LocationEntry;
            // Cleared before the lookup, so an unknown code leaves the combo box empty, which OK
            // then reports.
            cboLocation.Items.Clear();
            // A blank code skips the lookup and gives 0.
            m_iItemID = txtItemCode.Text.Trim().Length == 0 ? 0 : m_oDataAccess.GetInventoryItemIDByCode(txtItemCode.Text.Trim());
            if (m_iItemID == 0)
                return;
            foreach (ItemLocation location in m_oDataAccess.GetItemLocation(m_iItemID))
                cboLocation.Items.Add(new LocationEntry(location.BranchID, location.Branch));
            if (cboLocation.Items.Count > 0)
                cboLocation.SelectedIndex = Math.Max(0, cboLocation.Items.Cast<LocationEntry>().ToList().FindIndex(l => chosen != null && l.BranchID == chosen.BranchID));
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            errorProvider.Clear();
            double cost;
            if (!txtItemCode.ReadOnly)
            {
                // Read again here because the code can be typed and OK pressed with Enter without
                // the box ever losing focus.
                LoadLocations();
                if (m_iItemID == 0)
                {
                    errorProvider.SetError(txtItemCode, "No item has this code.");
                    return;
                }
                if (cboLocation.SelectedItem == null)
                {
                    errorProvider.SetError(cboLocation, "The item is stocked at no location.");
                    return;
                }
            }
            // The checks return at the first failure, so only one error is marked at a time.
            if (txtPartNumber.Text.Trim().Length == 0)
            {
                errorProvider.SetError(txtPartNumber, "Enter the vendor's part number.");
                return;
            }
            // The cost is parsed untrimmed with the current culture. Example: "12.50" gives 12.5;
            // "-1" or "abc" is marked.
            if (!double.TryParse(txtCost.Text, out cost) || cost < 0)
            {
                errorProvider.SetError(txtCost, "Enter a cost of 0 or more.");
                return;
            }
            // When editing, the part keeps its ItemID.
            if (!txtItemCode.ReadOnly)
                m_oVendorPart.ItemID = m_iItemID;
            // When editing, the combo box holds the locked entry; when adding, the checks above
            // ensured a selection.
            LocationEntry entry = (LocationEntry)cboLocation.SelectedItem;
            m_oVendorPart.BranchID = entry.BranchID;
            m_oVendorPart.Branch = entry.Branch;
            m_oVendorPart.VendorPartNumber = txtPartNumber.Text.Trim();
            // The description is stored as typed, while the part number is trimmed.
            m_oVendorPart.VendorPartDescription = txtDescription.Text;
            m_oVendorPart.Cost = cost;
            m_oVendorPart.LeadTime = (int)numLeadTime.Value;
            m_oVendorPart.ApplyToAllLocations = chkAllLocations.Checked;
            // Setting DialogResult closes the modal dialog with OK.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// A template list entry: shows the template's name and carries its ID for the ID
        /// properties.
        /// </summary>
        private class TemplateEntry
        {
            public readonly int ID;
            private readonly string m_sName;

            public TemplateEntry(int ID, string Name)
            {
                this.ID = ID;
                m_sName = Name;
            }

            public override string ToString()
            {
                return m_sName;
            }
        }

        /// <summary>
        /// A location combo entry: shows the branch name and carries the branch ID that OK writes
        /// into the part.
        /// </summary>
        private class LocationEntry
        {
            public readonly int BranchID;
            public readonly string Branch;

            public LocationEntry(int BranchID, string Branch)
            {
                this.BranchID = BranchID;
                this.Branch = Branch;
            }

            public override string ToString()
            {
                return Branch;
            }
        }
    }
}
