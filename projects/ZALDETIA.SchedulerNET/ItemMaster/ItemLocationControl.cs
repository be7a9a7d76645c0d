/*
 * Shows and edits one location of an inventory item. Initialize copies the location's settings
 * into text boxes, check boxes and combo boxes and shows its quantities. ValidateInput checks the
 * six numeric boxes, and SaveInput writes everything back into the same ItemLocation object the
 * caller passed in. IsEditable is read by Initialize and the manufacturing flag by
 * PopulateComboBoxes, so each takes effect only when it is set before that call. The Journal and
 * Chart buttons and the default tick pass ItemLocationObj out through events.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Written from its callers (AddEditItemMaster): the tab of one of the item's locations.
    /// It shows the location's quantities, edits its bin, account, reorder and kanban settings and its
    /// request method, and hands them back through ItemLocationObj once SaveInput has taken them.
    /// </summary>
    public class ItemLocationControl : UserControl
    {
        private readonly BaseDataAccess m_oDataAccess;
        private readonly clsApplicationObject m_clsAppObject;
        private readonly ErrorProvider errorProvider = new ErrorProvider();
        private readonly TextBox txtBin = new TextBox(), txtGLAccount = new TextBox(), txtReorderPoint = new TextBox(), txtUsagePerWeek = new TextBox(),
            txtReplenish = new TextBox(), txtKanBanMin = new TextBox(), txtKanBanMax = new TextBox(), txtServiceLevel = new TextBox();
        private readonly CheckBox chkDefault = new CheckBox(), chkAutoReleaseIR = new CheckBox(), chkSkipAllocation = new CheckBox();
        private readonly ComboBox cboRequestMethod = new ComboBox(), cboRequestTrigger = new ComboBox();
        private readonly Label lblQuantities = new Label();
        private InventoryItem m_oItem;
        private bool m_bManufactured;
        /// <summary>
        /// True only while Initialize fills the controls; the default check box's handler returns
        /// at once while it is set.
        /// </summary>
        private bool m_bLoading;

        public event ShowJournalHandler ShowJournal;
        public event ShowChartHandler ShowChart;
        public event DefaultLocationChangedHandler DefaultLocationChanged;

        public ItemLocationControl(BaseDataAccess DataAccess, clsApplicationObject AppObject)
        {
            m_oDataAccess = DataAccess;
            m_clsAppObject = AppObject;
            Size = new Size(520, 260);
            // y moves down 24 pixels a row for ten rows, from 8 to 224. Each label sits at y + 3
            // so its text lines up with the 22-pixel-high input beside it.
            int y = 8;
            foreach (var field in new Tuple<string, Control>[] {
                Tuple.Create("Bin location", (Control)txtBin), Tuple.Create("GL account", (Control)txtGLAccount),
                Tuple.Create("Reorder point", (Control)txtReorderPoint), Tuple.Create("Usage per week", (Control)txtUsagePerWeek),
                Tuple.Create("Replenish amount", (Control)txtReplenish), Tuple.Create("Kanban minimum", (Control)txtKanBanMin),
                Tuple.Create("Kanban maximum", (Control)txtKanBanMax), Tuple.Create("Service level", (Control)txtServiceLevel),
                Tuple.Create("Request method", (Control)cboRequestMethod), Tuple.Create("Request trigger", (Control)cboRequestTrigger) })
            {
                Controls.Add(new Label { Text = field.Item1, Bounds = new Rectangle(8, y + 3, 110, 15) });
                field.Item2.Bounds = new Rectangle(120, y, 140, 22);
                Controls.Add(field.Item2);
                y += 24;
            }
            // DropDownList allows no typed text, so SelectedItem is one of the listed enum values
            // or null.
            cboRequestMethod.DropDownStyle = cboRequestTrigger.DropDownStyle = ComboBoxStyle.DropDownList;
            chkDefault.Text = "Default location";
            chkAutoReleaseIR.Text = "Release requests automatically";
            chkSkipAllocation.Text = "Skip allocation on transfer";
            chkDefault.Bounds = new Rectangle(280, 8, 220, 20);
            chkAutoReleaseIR.Bounds = new Rectangle(280, 32, 220, 20);
            chkSkipAllocation.Bounds = new Rectangle(280, 56, 220, 20);
            lblQuantities.Bounds = new Rectangle(280, 84, 230, 90);
            Button btnJournal = new Button { Text = "Journal", Bounds = new Rectangle(280, 180, 80, 24) };
            Button btnChart = new Button { Text = "Chart", Bounds = new Rectangle(370, 180, 80, 24) };
            // Each event is raised only when it has a subscriber, and it passes the location being
            // shown.
            btnJournal.Click += (s, e) => { if (ShowJournal != null) ShowJournal(this, ItemLocationObj); };
            btnChart.Click += (s, e) => { if (ShowChart != null) ShowChart(this, ItemLocationObj); };
            // Ticking the box writes DefaultLocation into ItemLocationObj at once, before any
            // SaveInput, so a DefaultLocationChanged handler sees the new value.
            chkDefault.CheckedChanged += (s, e) =>
            {
                if (m_bLoading) return;
                ItemLocationObj.DefaultLocation = chkDefault.Checked;
                if (DefaultLocationChanged != null) DefaultLocationChanged(this, ItemLocationObj);
            };
            Controls.AddRange(new Control[] { chkDefault, chkAutoReleaseIR, chkSkipAllocation, lblQuantities, btnJournal, btnChart });
        }

        /// <summary>The location shown; SaveInput writes the edits into it.</summary>
        public ItemLocation ItemLocationObj { get; private set; }

        /// <summary>Whether the user may change the location (the editor's save right).</summary>
        public bool IsEditable { get; set; }

        /// <summary>Whether the location is ticked as the item's default.</summary>
        public bool DefaultLocationStatus
        {
            get { return chkDefault.Checked; }
        }

        /// <summary>Shows the location of the item (an existing location, or the placeholder built from the item's own quantities).</summary>
        public void Initialize(ItemLocation Location, bool ExistingLocation, InventoryItem Item)
        {
            // The caller's object is kept, not a copy, so SaveInput and the default tick change it
            // in place.
            ItemLocationObj = Location;
            m_oItem = Item;
            // Set before chkDefault.Checked is assigned below, so loading the value does not raise
            // DefaultLocationChanged; it is cleared at the end of this method.
            m_bLoading = true;
            txtBin.Text = Location.BinLocation;
            txtGLAccount.Text = Location.GLAccountNumber;
            txtReorderPoint.Text = Location.ReorderPoint.ToString();
            txtUsagePerWeek.Text = Location.UsagePerWeek.ToString();
            txtReplenish.Text = Location.ReplenishAmount.ToString();
            txtKanBanMin.Text = Location.KanBanMinQuantity.ToString();
            txtKanBanMax.Text = Location.KanBanMaxQuantity.ToString();
            txtServiceLevel.Text = Location.ServiceLevel.ToString();
            chkDefault.Checked = Location.DefaultLocation;
            chkAutoReleaseIR.Checked = Location.AutoReleaseIR;
            chkSkipAllocation.Checked = Location.SkipInventoryAllocationOnTransfer;
            // On order and allocated are shown with their default string form; the other three use
            // the location's display-string methods.
            lblQuantities.Text = "On hand: " + Location.QuantityOnHandDisplayString() + "\nOn order: " + Location.QuantityOnOrdered
                + "\nAllocated: " + Location.QuantityAllocated + "\nWIP: " + Location.WIPQuantityDisplayString() + "\nScrap: " + Location.ScrapQuantityDisplayString();
            // Only the control's direct children are walked, which holds every input. Text boxes,
            // combo boxes and check boxes are enabled only when the editor may save and the
            // location already exists, so a placeholder location stays read only; the two buttons
            // stay enabled.
            foreach (Control control in Controls)
            {
                if (control is TextBox || control is ComboBox || control is CheckBox)
                    control.Enabled = IsEditable && ExistingLocation;
            }
            PopulateComboBoxes();
            // Runs after the loop above, so the skip-allocation box gets its own rule, which needs
            // a perpetual item, in place of the state the loop gave it.
            SetSkipInvAllocOnTransferStatus();
            m_bLoading = false;
        }

        /// <summary>The item's manufacturing as the editor shows it: an automatic kanban request is offered only for a manufactured item.</summary>
        public void SetItemMasterManufacturingTypeForAutoKanbanRefresh(bool Manufactured, bool Purchased, ManufacturedType Type)
        {
            // && binds tighter than ||, so this reads (Manufactured && !Purchased) || Type is
            // Manufactured || Type is Internal. Example: Manufactured and Purchased both true give
            // true only when Type is Manufactured or Internal.
            m_bManufactured = Manufactured && !Purchased || Type == ManufacturedType.Manufactured || Type == ManufacturedType.Internal;
        }

        /// <summary>Fills the request method and trigger lists and selects the location's own.</summary>
        public void PopulateComboBoxes()
        {
            // Before Initialize has set a location there is nothing to list or select.
            if (ItemLocationObj == null) return;
            cboRequestMethod.Items.Clear();
            foreach (InventoryRequestMethods method in Enum.GetValues(typeof(InventoryRequestMethods)))
                cboRequestMethod.Items.Add(method);
            cboRequestMethod.SelectedItem = ItemLocationObj.InventoryRequestMethod;
            cboRequestTrigger.Items.Clear();
            foreach (InventoryRequestTrigger trigger in Enum.GetValues(typeof(InventoryRequestTrigger)))
            {
                // AutoKanBan is listed only for a manufactured item, or when the location already
                // uses it, so a location's current trigger can always be shown and saved back
                // unchanged.
                if (trigger != InventoryRequestTrigger.AutoKanBan || m_bManufactured || ItemLocationObj.RequestTrigger == trigger)
                    cboRequestTrigger.Items.Add(trigger);
            }
            cboRequestTrigger.SelectedItem = ItemLocationObj.RequestTrigger;
        }

        /// <summary>Skipping the allocation on a transfer is offered only for a perpetual item.</summary>
        public void SetSkipInvAllocOnTransferStatus()
        {
            // m_oItem is set by Initialize; until then the box stays disabled.
            chkSkipAllocation.Enabled = IsEditable && m_oItem != null && m_oItem.Perpetual;
        }

        /// <summary>Each quantity must be a number, none below zero.</summary>
        public bool ValidateInput()
        {
            // Marks from an earlier call are removed, so only the boxes failing now are marked.
            errorProvider.Clear();
            bool valid = true;
            // The bin and GL account are free text and are not checked. The loop does not stop at
            // the first failure, so every bad box gets its own mark.
            foreach (TextBox box in new[] { txtReorderPoint, txtUsagePerWeek, txtReplenish, txtKanBanMin, txtKanBanMax, txtServiceLevel })
            {
                double value;
                // Blank text fails TryParse and counts as an error. Example: "" and "-1" are
                // marked, "0" and "2.5" pass.
                if (!double.TryParse(box.Text.Trim(), out value) || value < 0)
                {
                    errorProvider.SetError(box, "Enter a number of 0 or more.");
                    valid = false;
                }
            }
            return valid;
        }

        /// <summary>Writes the edits into ItemLocationObj; false (nothing written) when they do not validate.</summary>
        public bool SaveInput()
        {
            // Validation comes first, so the double.Parse calls below read only text that has
            // already parsed.
            if (!ValidateInput()) return false;
            ItemLocation location = ItemLocationObj;
            location.BinLocation = txtBin.Text.Trim();
            location.GLAccountNumber = txtGLAccount.Text.Trim();
            location.ReorderPoint = double.Parse(txtReorderPoint.Text.Trim());
            location.UsagePerWeek = double.Parse(txtUsagePerWeek.Text.Trim());
            location.ReplenishAmount = double.Parse(txtReplenish.Text.Trim());
            location.KanBanMinQuantity = double.Parse(txtKanBanMin.Text.Trim());
            location.KanBanMaxQuantity = double.Parse(txtKanBanMax.Text.Trim());
            location.ServiceLevel = double.Parse(txtServiceLevel.Text.Trim());
            location.DefaultLocation = chkDefault.Checked;
            location.AutoReleaseIR = chkAutoReleaseIR.Checked;
            location.SkipInventoryAllocationOnTransfer = chkSkipAllocation.Checked;
            // A combo box with nothing selected leaves the location's existing method or trigger
            // unchanged.
            if (cboRequestMethod.SelectedItem != null) location.InventoryRequestMethod = (InventoryRequestMethods)cboRequestMethod.SelectedItem;
            if (cboRequestTrigger.SelectedItem != null) location.RequestTrigger = (InventoryRequestTrigger)cboRequestTrigger.SelectedItem;
            return true;
        }

        /// <summary>The tab keeps no layout of its own to remember.</summary>
        public void SavePreferences()
        {
        }
    }
}
