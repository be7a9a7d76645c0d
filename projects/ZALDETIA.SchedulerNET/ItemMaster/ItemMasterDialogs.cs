/*
 * Dialogs the item master editor opens. FormLaborCosting edits the copy that Clone returns and
 * recomputes the total as the user types, handing back the copy or the original depending on how
 * the dialog closed. The list dialogs derive from ItemMasterListForm, a read-only grid over a
 * right-to-left button bar, whose Fill and AddButton run data access calls and show any exception
 * in a message box instead of letting it escape. Each list form that queries the database does so
 * from its Load event, so the query runs when the dialog is shown, not when it is built or
 * initialized.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Written from its callers (AddEditItemMaster): the item's labor costing. The labor cost,
    /// overhead percentage and overhead method are edited on a copy; GetLaborCosting hands back the copy after
    /// OK and the costing handed in otherwise (the editor saves it with the item).
    /// </summary>
    public class FormLaborCosting : Form
    {
        /// <summary>
        /// Handed back unchanged when the dialog closes without OK.
        /// </summary>
        private readonly clsLaborCosting m_oOriginal;
        private readonly clsLaborCosting m_oEdited;
        private readonly TextBox txtLabor = new TextBox(), txtOverhead = new TextBox();
        private readonly ComboBox cboMethod = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Label lblTotal = new Label();

        public FormLaborCosting(int ItemMasterID, clsLaborCosting LaborCosting, BaseDataAccess DataAccess, clsApplicationObject AppObject)
        {
            m_oOriginal = LaborCosting;
            // All edits go to the object Clone returns, so the costing passed in is not written by
            // this form.
            m_oEdited = LaborCosting.Clone();
            Text = "Labor and Overhead Costs";
            ClientSize = new Size(330, 190);
            StartPosition = FormStartPosition.CenterParent;
            // The material cost is shown from the costing passed in and is not editable here.
            Controls.Add(new Label { Text = "Material cost: " + LaborCosting.MaterialCost.ToString("0.00##"), Bounds = new Rectangle(12, 12, 300, 15) });
            AddField("Labor cost", txtLabor, 36);
            AddField("Overhead %", txtOverhead, 64);
            AddField("Overhead on", cboMethod, 92);
            lblTotal.Bounds = new Rectangle(12, 124, 300, 15);
            foreach (OverheadMethod method in Enum.GetValues(typeof(OverheadMethod)))
                cboMethod.Items.Add(method);
            txtLabor.Text = m_oEdited.LaborCost.ToString();
            txtOverhead.Text = m_oEdited.OverheadPercentage.ToString();
            cboMethod.SelectedItem = m_oEdited.OverheadCostMethod;
            Button ok = new Button { Text = "OK", Bounds = new Rectangle(160, 152, 75, 26) };
            Button cancel = new Button { Text = "Cancel", Bounds = new Rectangle(243, 152, 75, 26), DialogResult = DialogResult.Cancel };
            // The OK button has no DialogResult of its own; it sets OK only when the input parses,
            // so a bad number keeps the dialog open.
            ok.Click += (s, e) => { if (TakeInput()) DialogResult = DialogResult.OK; };
            // Every keystroke or method change updates the copy and the total. When a box stops
            // parsing, the copy keeps the last values that did parse.
            txtLabor.TextChanged += (s, e) => TakeInput();
            txtOverhead.TextChanged += (s, e) => TakeInput();
            cboMethod.SelectedIndexChanged += (s, e) => TakeInput();
            Controls.AddRange(new Control[] { lblTotal, ok, cancel });
            CancelButton = cancel;
            // The boxes and the method were filled before the handlers above were attached, so
            // this call is what shows the first total.
            TakeInput();
        }

        private void AddField(string caption, Control box, int y)
        {
            Controls.Add(new Label { Text = caption, Bounds = new Rectangle(12, y + 3, 100, 15) });
            box.Bounds = new Rectangle(120, y, 120, 22);
            Controls.Add(box);
        }

        /// <summary>Takes the boxes into the copy and shows its total; false when a box is not a number.</summary>
        private bool TakeInput()
        {
            double labor, overhead;
            // Parses with the current culture. Example: labor "12.5" and overhead "10" with a
            // method selected are stored and the total recomputed; "abc" in either box leaves the
            // copy as it was and returns false.
            if (!double.TryParse(txtLabor.Text.Trim(), out labor) || !double.TryParse(txtOverhead.Text.Trim(), out overhead) || cboMethod.SelectedItem == null)
            {
                lblTotal.Text = "Enter numbers for the labor cost and overhead.";
                return false;
            }
            m_oEdited.LaborCost = labor;
            m_oEdited.OverheadPercentage = overhead;
            m_oEdited.OverheadCostMethod = (OverheadMethod)cboMethod.SelectedItem;
            // The overhead is recalculated from the new values before GetTotal reads it.
            m_oEdited.CalculateOverheadCost();
            lblTotal.Text = "Total cost: " + m_oEdited.GetTotal().ToString("0.00##");
            return true;
        }

        public clsLaborCosting GetLaborCosting()
        {
            // Any close other than OK, including Cancel or the window's close box, returns the
            // original object.
            return DialogResult == DialogResult.OK ? m_oEdited : m_oOriginal;
        }
    }

    /// <summary>Written from its callers (AddEditItemMaster): a read-only list dialog over a data access call.</summary>
    public class ItemMasterListForm : Form
    {
        /// <summary>
        /// Read-only with single full-row selection, so CurrentRow is the one row a subclass's
        /// button acts on.
        /// </summary>
        protected readonly DataGridView Grid = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false
        };
        /// <summary>
        /// With right-to-left flow, the Close button added first sits at the right and each later
        /// control appears to the left of the one before.
        /// </summary>
        protected readonly FlowLayoutPanel Buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };

        public ItemMasterListForm()
        {
            ClientSize = new Size(560, 360);
            StartPosition = FormStartPosition.CenterParent;
            Button close = new Button { Text = "Close", DialogResult = DialogResult.Cancel };
            Buttons.Controls.Add(close);
            CancelButton = close;
            Controls.Add(Grid);
            Controls.Add(Buttons);
        }

        protected Button AddButton(string Caption, Action OnClick)
        {
            Button button = new Button { Text = Caption, AutoSize = true };
            button.Click += (s, e) =>
            {
                // An exception from the action shows its message under the form's title, and the
                // form stays open.
                try { OnClick(); }
                catch (Exception ex) { MessageBox.Show(this, ex.Message, Text); }
            };
            Buttons.Controls.Add(button);
            return button;
        }

        /// <summary>Shows the rows the call gives, or its error.</summary>
        protected void Fill(Func<object> Rows)
        {
            // Whatever the call returns becomes the grid's data source; when it throws, the rows
            // shown before stay.
            try { Grid.DataSource = Rows(); }
            catch (Exception ex) { MessageBox.Show(this, "The list could not be read: " + ex.Message, Text); }
        }
    }

    /// <summary>Written from its callers (AddEditItemMaster): the item's standard costs through time.</summary>
    public class FormStandardCosting : ItemMasterListForm
    {
        public void Initialize(int ItemMasterID, SchedulerConfiguration Configuration, BaseDataAccess DataAccess)
        {
            Text = "Standard Costs";
            // The standard costs for the item ID are read when the dialog is shown.
            Load += (s, e) => Fill(() => DataAccess.RunQuery("GetItemMasterStandardCosts", "@ItemMasterID", ItemMasterID));
        }
    }

    /// <summary>Written from its callers (AddEditItemMaster): the parts linked to the item.</summary>
    public class FormLinkedParts : ItemMasterListForm
    {
        public void Initialize(int ItemMasterID, string Code, BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon FormIcon)
        {
            Text = "Parts Linked to " + Code;
            if (FormIcon != null) Icon = FormIcon;
            // The linked parts for the item ID are read when the dialog is shown.
            Load += (s, e) => Fill(() => DataAccess.RunQuery("GetLinkedParts", "@ItemMasterID", ItemMasterID));
        }
    }

    /// <summary>
    /// Written from its callers (AddEditItemMaster): the containers that hold the item, where a
    /// container is added by its code or the selected one taken off.
    /// </summary>
    public class FormAddDeleteContainer : ItemMasterListForm
    {
        private readonly TextBox txtCode = new TextBox { Width = 140 };

        public FormAddDeleteContainer(BaseDataAccess DataAccess, int ItemMasterID)
        {
            Text = "Containers of the Item";
            // Re-runs the query after an add or a delete so the grid shows the result.
            Action refresh = () => Fill(() => DataAccess.RunQuery("GetContainersForItem", "@ItemMasterID", ItemMasterID));
            AddButton("Delete", () =>
            {
                if (Grid.CurrentRow == null) return;
                // The selected row's ContainerID cell names the container to remove, so the
                // query's rows must have that column.
                DataAccess.RunExecute("DeleteItemFromContainer", "@ItemMasterID", ItemMasterID, "@ContainerID", Grid.CurrentRow.Cells["ContainerID"].Value);
                refresh();
            });
            AddButton("Add", () =>
            {
                // The trimmed code is looked up; null means no such container, which is reported
                // and nothing is added.
                ZALDETIA.InventoryManager.Container container = DataAccess.GetContainerByCode(txtCode.Text.Trim());
                if (container == null)
                {
                    MessageBox.Show(this, "There is no container " + txtCode.Text.Trim() + ".", Text);
                    return;
                }
                DataAccess.RunExecute("AddItemToContainer", "@ItemMasterID", ItemMasterID, "@ContainerID", container.ContainerID);
                refresh();
            });
            // Added after both buttons, so with right-to-left flow the code box sits leftmost.
            Buttons.Controls.Add(txtCode);
            Load += (s, e) => refresh();
        }
    }

    /// <summary>
    /// Written from its callers (AddEditItemMaster): the vendors of the part, where one is made
    /// the default vendor of the selected location (when the editor may save).
    /// </summary>
    public class PartToVendorsList : ItemMasterListForm
    {
        public void Initialize(InventoryItem Item, BaseDataAccess DataAccess, bool Editable, ItemLocation Location)
        {
            Text = "Vendors of " + Item.Code + (Location == null ? string.Empty : " at " + Location.Branch);
            List<VendorPart> vendors = null;
            // The lambda keeps the list in vendors as well as handing it to the grid, so the
            // button below can map the selected row's index back to a VendorPart.
            Load += (s, e) => Fill(() => vendors = DataAccess.GetVendorsForPart(Item.ItemID));
            // The default-vendor button exists only when the editor may save and a location was
            // given.
            if (Editable && Location != null)
            {
                AddButton("Default for location", () =>
                {
                    // With no row selected, or before the list has loaded, the click does nothing.
                    if (Grid.CurrentRow == null || vendors == null) return;
                    Location.DefaultVendorID = vendors[Grid.CurrentRow.Index].VendorID;
                    // The default vendor is saved straight away through the data access, not when
                    // the item editor saves.
                    DataAccess.SaveItemLocationDefaultVendor(Location);
                });
            }
        }
    }

    /// <summary>
    /// Written from its callers (AddEditItemMaster's part tree button): the item's values the PK
    /// tools' part takes from TrackPoint, shown for the part of the same code.
    /// </summary>
    public class PartSearchForm : ItemMasterListForm
    {
        public PartSearchForm(string PartsConnectionString, string FENMEROConnectionString, Icon FormIcon)
        {
            Text = "Part Tree Info";
            if (FormIcon != null) Icon = FormIcon;
        }

        /// <summary>
        /// Builds a two-column field and value table from the arguments alone; nothing is read from
        /// a database here.
        /// </summary>
        public void InitializeFromTrackPoint(string Code, string Description, float ResellPrice, float UnderstockThreshold, string GasUnit,
            string CutLengthUnit, float? Length, string DiscountName, string ReplacementPartCode, DateTime ObsoleteDate)
        {
            DataTable values = new DataTable();
            values.Columns.Add("Field");
            values.Columns.Add("Value");
            values.Rows.Add("Part", Code);
            values.Rows.Add("Description", Description);
            values.Rows.Add("Resell price", ResellPrice);
            values.Rows.Add("Understock threshold", UnderstockThreshold);
            values.Rows.Add("Gas unit", GasUnit);
            values.Rows.Add("Cut length unit", CutLengthUnit);
            values.Rows.Add("Length", Length);
            values.Rows.Add("Discount", DiscountName);
            values.Rows.Add("Replacement part", ReplacementPartCode);
            // DateTime.MinValue stands for no obsolete date and is shown blank.
            values.Rows.Add("Obsolete", ObsoleteDate == DateTime.MinValue ? string.Empty : ObsoleteDate.ToShortDateString());
            Grid.DataSource = values;
        }
    }
}
