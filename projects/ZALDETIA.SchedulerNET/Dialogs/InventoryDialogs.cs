using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager
{
    /// <summary>An OK/Cancel question with a check box, both set by the caller.</summary>
    public class FormConfirmationDialog : DialogBase
    {
        public readonly Label lblMessage = new Label();
        public readonly CheckBox chkInclude = new CheckBox();

        public FormConfirmationDialog()
        {
            Text = "Confirm";
            lblMessage.AutoSize = true;
            lblMessage.Location = new Point(10, 12);
            chkInclude.AutoSize = true;
            chkInclude.Location = new Point(10, 48);
            Body.Controls.Add(lblMessage);
            Body.Controls.Add(chkInclude);
        }
    }

    /// <summary>The on-hand, on-order and reorder quantities of an item at each of its locations, as a bar chart.</summary>
    public class ChartForm : Form
    {
        private readonly ZedGraph.ZedGraphControl m_oGraph = new ZedGraph.ZedGraphControl();

        public ChartForm(SchedulerConfiguration SchedulerConfig)
        {
            Size = new Size(720, 480);
            StartPosition = FormStartPosition.CenterParent;
            m_oGraph.Dock = DockStyle.Fill;
            Controls.Add(m_oGraph);
        }

        public void Initialize(string Code, int ItemID, ItemLocationList ItemLocations, string Branch)
        {
            Text = "Inventory Chart - " + Code + " (" + Branch + ")";
            ZedGraph.GraphPane pane = m_oGraph.GraphPane;
            pane.Title.Text = Code;
            pane.XAxis.Title.Text = "Location";
            pane.YAxis.Title.Text = "Quantity";
            List<ItemLocation> locations = ItemLocations.OrderBy(l => l.Branch == Branch ? 0 : 1).ToList();
            pane.XAxis.Type = ZedGraph.AxisType.Text;
            pane.XAxis.Scale.TextLabels = locations.Select(l => l.Branch).ToArray();
            pane.AddBar("On Hand", null, locations.Select(l => l.QuantityOnHand).ToArray(), Color.SteelBlue);
            pane.AddBar("On Order", null, locations.Select(l => l.QuantityOnOrdered).ToArray(), Color.SeaGreen);
            pane.AddBar("Reorder Point", null, locations.Select(l => l.ReorderPoint).ToArray(), Color.IndianRed);
            m_oGraph.AxisChange();
        }
    }

    /// <summary>
    /// Chooses an inventory report, the item groups and the locations it covers, and asks for it
    /// to be shown.
    /// </summary>
    public class ChooseReport : DialogBase
    {
        public delegate void OnViewReportHandler(TormeVex.ActiveReport Report, List<InventoryItemGroupLimitedInfo> Groups, List<Branch> SelectedItemLocations);
        public event OnViewReportHandler ViewReport;

        private readonly ComboBox cboReports = new ComboBox();
        private readonly CheckedListBox clbGroups = new CheckedListBox();
        private readonly CheckedListBox clbLocations = new CheckedListBox();
        private readonly BaseDataAccess m_oDA;

        public ChooseReport(BaseDataAccess DA, clsApplicationObject AppObject)
        {
            m_oDA = DA;
            Text = "Inventory Reports";
            ClientSize = new Size(420, 360);
            cboReports.DropDownStyle = ComboBoxStyle.DropDownList;
            AddRow("Report:", cboReports, 0).Width = 260;
            clbGroups.Location = new Point(10, 50);
            clbGroups.Size = new Size(190, 250);
            clbLocations.Location = new Point(210, 50);
            clbLocations.Size = new Size(190, 250);
            clbGroups.CheckOnClick = clbLocations.CheckOnClick = true;
            Body.Controls.Add(clbGroups);
            Body.Controls.Add(clbLocations);
            foreach (TormeVex.ActiveReport report in DA.GetAllActiveReportsInv(ZALDETIA.SchedulerNET.Data.MasterTables.ItemMaster).ToArray())
                cboReports.Items.Add(report);
            if (cboReports.Items.Count > 0)
                cboReports.SelectedIndex = 0;
            foreach (InventoryItemGroup group in DA.GetAllInventoryItemGroupsComboBox())
                clbGroups.Items.Add(group, true);
            foreach (Branch branch in DA.GetAllLocation(0))
                clbLocations.Items.Add(branch, true);
        }

        protected override bool ValidateInput()
        {
            if (cboReports.SelectedItem == null)
                return false;
            List<InventoryItemGroupLimitedInfo> groups = clbGroups.CheckedItems.Cast<InventoryItemGroup>()
                .Select(g => m_oDA.GetInventoryItemGroup(g.GroupID)).ToList();
            List<Branch> locations = clbLocations.CheckedItems.Cast<Branch>().ToList();
            if (ViewReport != null)
                ViewReport((TormeVex.ActiveReport)cboReports.SelectedItem, groups, locations);
            return true;
        }
    }

    /// <summary>The container types: their names, code prefixes and next numbers; edits are saved on OK.</summary>
    public class FormContainerType : DialogBase
    {
        private readonly DataGridView Grid = new DataGridView();
        private readonly BaseDataAccess m_oDA;
        private readonly System.ComponentModel.BindingList<ContainerType> m_blTypes;

        public FormContainerType(Icon Icon, BaseDataAccess DataAccess, clsApplicationObject AppObject)
        {
            this.Icon = Icon;
            m_oDA = DataAccess;
            Text = "Container Types";
            ClientSize = new Size(480, 300);
            Grid.Dock = DockStyle.Fill;
            m_blTypes = new System.ComponentModel.BindingList<ContainerType>(DataAccess.GetAllContainerTypes());
            m_blTypes.AllowNew = true;
            Grid.DataSource = m_blTypes;
            if (Grid.Columns.Contains("ContainerTypeID"))
                Grid.Columns["ContainerTypeID"].Visible = false;
            Body.Controls.Add(Grid);
        }

        /// <summary>Starts a new container type row, ready to be named.</summary>
        public void btnAddClick()
        {
            m_blTypes.AddNew();
            Grid.CurrentCell = Grid.Rows[Grid.Rows.Count - 1].Cells[Grid.Columns.Cast<DataGridViewColumn>().First(c => c.Visible).Index];
        }

        protected override bool ValidateInput()
        {
            Grid.EndEdit();
            foreach (ContainerType type in m_blTypes)
            {
                if (!string.IsNullOrEmpty(type.Name))
                    m_oDA.SaveContainerType(type);
            }
            return true;
        }
    }

    /// <summary>Edits the quantity of an item held in a container.</summary>
    public class FormEditItemContainer : DialogBase
    {
        private readonly NumericUpDown nudQuantity = new NumericUpDown();

        public FormEditItemContainer(ItemContainer Item, string Text)
        {
            this.Text = Text;
            myItem = (ItemContainer)Item.Clone();
            nudQuantity.DecimalPlaces = 4;
            nudQuantity.Maximum = Item.MaxQtyOnHand > 0 ? Convert.ToDecimal(Item.MaxQtyOnHand) : 1000000000m;
            nudQuantity.Value = Math.Min(nudQuantity.Maximum, Convert.ToDecimal(Math.Max(0, Item.QtyOnHand)));
            AddRow("Quantity on hand:", nudQuantity, 0);
        }

        public ItemContainer myItem { get; private set; }

        protected override bool ValidateInput()
        {
            myItem.QtyOnHand = Convert.ToDouble(nudQuantity.Value);
            return true;
        }
    }

    /// <summary>Chooses the location a container is unloaded to.</summary>
    public class FormUnloadItemContainer : DialogBase
    {
        private readonly ComboBox cboBranch = new ComboBox();

        public FormUnloadItemContainer(string ContainerCode, string BranchName, BranchList AllLocations)
        {
            Text = "Unload " + ContainerCode;
            cboBranch.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (Branch branch in AllLocations)
            {
                cboBranch.Items.Add(branch);
                if (branch.BranchName == BranchName)
                    cboBranch.SelectedItem = branch;
            }
            AddRow("Unload to:", cboBranch, 0);
        }

        public Branch SelectedBranch
        {
            get { return (Branch)cboBranch.SelectedItem; }
        }

        protected override bool ValidateInput()
        {
            return cboBranch.SelectedItem != null;
        }
    }

    /// <summary>The containers an item is in, with their locations and quantities.</summary>
    public class FormViewContainer : ChooserDialog
    {
        public FormViewContainer(int ItemID, BaseDataAccess DataAccess)
        {
            Text = "Containers";
            btnOK.Visible = false;
            btnCancel.Text = "Close";
            Show(DataAccess.GetContainerList(ItemID, null, true));
        }
    }

    /// <summary>Chooses containers to put into the current container (not itself, nor one it is in).</summary>
    public class FormSelectContainer : ChooserDialog
    {
        public FormSelectContainer()
        {
            Text = "Select Containers";
            Grid.MultiSelect = true;
        }

        public void Initialize(List<Container> Containers, BaseDataAccess DataAccess, ContainerWithQuantity CurrentContainer)
        {
            List<int> parents = CurrentContainer == null ? new List<int>()
                : DataAccess.GetContainerAndAllParents(CurrentContainer.ContainerID).Select(c => c.ContainerID).ToList();
            Show(Containers.Where(c => !parents.Contains(c.ContainerID)).ToList(), "ContainerID");
        }

        public List<Container> SelectedContainers
        {
            get { return ChosenItems.Cast<Container>().ToList(); }
        }
    }

    /// <summary>Asks for the text to find in the journal.</summary>
    public class FormFindJournal : DialogBase
    {
        public event FindJournalHandler FindJournal;
        private readonly TextBox txtFind = new TextBox();

        public FormFindJournal()
        {
            Text = "Find";
            AddRow("Find:", txtFind, 0);
        }

        protected override bool ValidateInput()
        {
            if (txtFind.Text.Trim().Length == 0)
                return false;
            if (FindJournal != null)
                FindJournal(txtFind.Text.Trim());
            return true;
        }
    }

    /// <summary>The journals of item locations, one tab each.</summary>
    public class TransactionMasterControl : UserControl
    {
        public event EventHandler TabPageClose;
        private readonly TabControl m_oTabs = new TabControl();
        private bool m_bCanClose;

        public TransactionMasterControl()
        {
            m_oTabs.Dock = DockStyle.Fill;
            Controls.Add(m_oTabs);
            m_oTabs.MouseUp += delegate(object sender, MouseEventArgs e)
            {
                if (e.Button == MouseButtons.Middle && m_bCanClose)
                {
                    for (int i = 0; i < m_oTabs.TabPages.Count; i++)
                    {
                        if (m_oTabs.GetTabRect(i).Contains(e.Location) && TabPageClose != null)
                            TabPageClose(m_oTabs.TabPages[i], EventArgs.Empty);
                    }
                }
            };
        }

        /// <summary>Whether tabs may be closed by the user (a middle click on the tab).</summary>
        public void Initialize(bool ReadOnly)
        {
            m_bCanClose = !ReadOnly;
        }

        public void AddTabStripPanelJournal(string Code, int ImageIndex, ZALDETIA.BaseControls.TagObject Tag, UserControl Journal)
        {
            TabPage page = new TabPage(Code + " - " + Convert.ToString(Tag.Object));
            page.Tag = Tag;
            Journal.Dock = DockStyle.Fill;
            page.Controls.Add(Journal);
            m_oTabs.TabPages.Add(page);
            m_oTabs.SelectedTab = page;
            m_bCanClose = true;
        }

        public bool IsPanelJournalLocationExist(int ItemID, string Location, ref int SelectedIndex)
        {
            for (int i = 0; i < m_oTabs.TabPages.Count; i++)
            {
                ZALDETIA.BaseControls.TagObject tag = m_oTabs.TabPages[i].Tag as ZALDETIA.BaseControls.TagObject;
                if (tag != null && tag.ID == ItemID && Convert.ToString(tag.Object) == Location)
                {
                    SelectedIndex = i;
                    return true;
                }
            }
            return false;
        }

        public void CloseTabPageFromIndex(int SelectedIndex)
        {
            TabPage page = m_oTabs.TabPages[SelectedIndex];
            m_oTabs.TabPages.RemoveAt(SelectedIndex);
            foreach (Control control in page.Controls)
                control.Dispose();
            page.Dispose();
        }

        public void CloseTabStripPanelJournal(int ID, string Location)
        {
            int index = -1;
            if (IsPanelJournalLocationExist(ID, Location, ref index))
                CloseTabPageFromIndex(index);
        }
    }
}

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>A kind of item master, as the item type list offers it.</summary>
    public class InventoryItemType
    {
        public int ID { get; set; }
        public string Name { get; set; } = string.Empty;

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>Asks for the name of a free-on-board term; StatusForm 1 edits an existing one.</summary>
    public class FormAddFreeOnBoard : DialogBase
    {
        private readonly TextBox txtName = new TextBox();
        private int m_iStatusForm;

        public FormAddFreeOnBoard()
        {
            Text = "Add Free On Board";
            txtName.MaxLength = 50;
            AddRow("Name:", txtName, 0);
        }

        public int StatusForm
        {
            get { return m_iStatusForm; }
            set { m_iStatusForm = value; Text = value == 1 ? "Edit Free On Board" : "Add Free On Board"; }
        }

        public string NameFOB
        {
            get { return txtName.Text.Trim(); }
            set { txtName.Text = value; }
        }

        protected override bool ValidateInput()
        {
            return NameFOB.Length > 0;
        }
    }

    /// <summary>Asks for the name of a purchase order shipping method; StatusForm 1 edits an existing one.</summary>
    public class FormAddPOShippingMethod : DialogBase
    {
        private readonly TextBox txtName = new TextBox();
        private int m_iStatusForm;

        public FormAddPOShippingMethod()
        {
            Text = "Add Shipping Method";
            txtName.MaxLength = 50;
            AddRow("Name:", txtName, 0);
        }

        public int StatusForm
        {
            get { return m_iStatusForm; }
            set { m_iStatusForm = value; Text = value == 1 ? "Edit Shipping Method" : "Add Shipping Method"; }
        }

        public string NameShipMethod
        {
            get { return txtName.Text.Trim(); }
            set { txtName.Text = value; }
        }

        protected override bool ValidateInput()
        {
            return NameShipMethod.Length > 0;
        }
    }

    /// <summary>Asks for the part number of a copy of an item master, refusing one already in use.</summary>
    public class FormCopyItemMaster : DialogBase
    {
        private readonly BaseDataAccess m_oDA;
        private readonly TextBox txtCode = new TextBox();
        private readonly CheckBox chkLocations = new CheckBox();

        public FormCopyItemMaster(BaseDataAccess DA, string Code)
        {
            m_oDA = DA;
            Text = "Copy " + Code;
            newPartNumber = string.Empty;
            AddRow("New part number:", txtCode, 0);
            chkLocations.Text = "Copy the locations";
            chkLocations.Checked = true;
            AddRow(string.Empty, chkLocations, 1);
        }

        public bool isOK { get; private set; }
        public string newPartNumber { get; private set; }

        public bool CopyLocation
        {
            get { return chkLocations.Checked; }
        }

        protected override bool ValidateInput()
        {
            string code = txtCode.Text.Trim();
            if (code.Length == 0)
                return false;
            if (m_oDA.IsPartCodeExist(code))
            {
                MessageBox.Show(this, "The part number " + code + " is already in use.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            newPartNumber = code;
            isOK = true;
            return true;
        }
    }

    /// <summary>Chooses one location from a list.</summary>
    public class SelectBranch : ChooserDialog
    {
        public SelectBranch()
        {
            Text = "Select Location";
        }

        public void Initialize(BranchList Branches)
        {
            Show(Branches.ToList(), "BranchID", "CompanyID", "CountryID");
        }

        public ZALDETIA.InventoryManager.Branch SelectedBranch
        {
            get { return ChosenItems.FirstOrDefault() as ZALDETIA.InventoryManager.Branch; }
        }
    }

    /// <summary>The dates over which items are classified again by their usage.</summary>
    public class FormUpdateInventoryClassification : DialogBase
    {
        private readonly DateTimePicker dtpStart = new DateTimePicker();
        private readonly DateTimePicker dtpEnd = new DateTimePicker();

        public FormUpdateInventoryClassification()
        {
            Text = "Update Inventory Classification";
            dtpStart.Format = dtpEnd.Format = DateTimePickerFormat.Short;
            dtpStart.Value = DateTime.Today.AddYears(-1);
            dtpEnd.Value = DateTime.Today;
            AddRow("From:", dtpStart, 0);
            AddRow("To:", dtpEnd, 1);
        }

        public DateTime StartDate
        {
            get { return dtpStart.Value.Date; }
        }

        public DateTime EndDate
        {
            get { return dtpEnd.Value.Date; }
        }

        protected override bool ValidateInput()
        {
            return StartDate <= EndDate;
        }
    }

    /// <summary>Names a new inventory item group and saves it.</summary>
    public class FormAddInventoryGroup : DialogBase
    {
        private readonly TextBox txtName = new TextBox();
        private BaseDataAccess m_oDA;
        private InventoryItemGroup m_oGroup;

        public FormAddInventoryGroup()
        {
            Text = "Add Inventory Group";
            AddRow("Name:", txtName, 0);
        }

        public void InitializeAdditionalData(BaseDataAccess DA, InventoryItemGroup ItemGroup, clsApplicationObject AppObject)
        {
            m_oDA = DA;
            m_oGroup = ItemGroup;
            txtName.Text = ItemGroup.Name;
        }

        protected override bool ValidateInput()
        {
            if (txtName.Text.Trim().Length == 0)
                return false;
            m_oGroup.Name = txtName.Text.Trim();
            m_oDA.SaveInventoryItemGroup(m_oGroup);
            return true;
        }
    }

    /// <summary>A read-only table of rows from the scheduler database.</summary>
    public class DataViewDialog : ChooserDialog
    {
        public DataViewDialog()
        {
            btnOK.Visible = false;
            btnCancel.Text = "Close";
        }
    }

    /// <summary>The history of an item master's costs.</summary>
    public class FormCostHistory : DataViewDialog
    {
        public void Initialize(InventoryItem ItemMaster, BaseDataAccess DataAccess)
        {
            Text = "Cost History - " + ItemMaster.Code;
            Show(DataAccess.GetItemMasterCostHistory(ItemMaster.ItemID));
        }
    }

    /// <summary>The standard costs of an item master by location.</summary>
    public class FormStandardCosting : DataViewDialog
    {
        public void Initialize(int ItemID, SchedulerConfiguration SchedulerConfig, BaseDataAccess DataAccess)
        {
            Text = "Standard Costs";
            Grid.AlternatingRowsDefaultCellStyle.BackColor = SchedulerConfig.AlternateRowColor;
            Show(DataAccess.GetStandardCostsForItemMaster(ItemID));
        }
    }

    /// <summary>The parts linked to an item master.</summary>
    public class FormLinkedParts : DataViewDialog
    {
        public void Initialize(int ItemID, string Code, BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon Icon)
        {
            this.Icon = Icon;
            Text = "Linked Parts - " + Code;
            Show(DataAccess.GetLinkedParts(ItemID), "ItemMasterID");
        }
    }

    /// <summary>The vendors that supply an item, at each location.</summary>
    public class PartToVendorsList : DataViewDialog
    {
        public void Initialize(InventoryItem ItemMaster, BaseDataAccess DataAccess, bool Enabled, ItemLocation ItemLoc)
        {
            Text = "Vendors - " + ItemMaster.Code;
            Show(DataAccess.GetVendorPartLocationsForItem(ItemMaster.ItemID, ItemLoc == null ? 0 : ItemLoc.BranchID).ToList(), "VendorID", "ItemID", "BranchID");
        }
    }

    /// <summary>The journal of a container: what was loaded into it and unloaded from it.</summary>
    public class FormContainerJournal : DataViewDialog
    {
        public FormContainerJournal(int ContainerID, BaseDataAccess DataAccess)
        {
            Text = "Container Journal";
            Show(DataAccess.GetContainerJournal(ContainerID));
        }
    }

    /// <summary>The containers an item master may be kept in; containers are added and removed here.</summary>
    public class FormAddDeleteContainer : ChooserDialog
    {
        private readonly BaseDataAccess m_oDA;
        private readonly int m_iItemID;

        public FormAddDeleteContainer(BaseDataAccess DataAccess, int ItemID)
        {
            m_oDA = DataAccess;
            m_iItemID = ItemID;
            Text = "Containers";
            btnOK.Text = "Remove";
            btnCancel.Text = "Close";
            Button btnAdd = new Button();
            btnAdd.Text = "Add...";
            btnAdd.Dock = DockStyle.Top;
            btnAdd.Click += delegate
            {
                using (ZALDETIA.InventoryManager.FormSelectContainer select = new ZALDETIA.InventoryManager.FormSelectContainer())
                {
                    select.Initialize(m_oDA.GetContainerList(null, null, true), m_oDA, null);
                    if (select.ShowDialog(this) == DialogResult.OK)
                    {
                        m_oDA.UpdateAddContainerToItems(select.SelectedContainers, m_iItemID);
                        Reload();
                    }
                }
            };
            Body.Controls.Add(btnAdd);
            Reload();
        }

        private void Reload()
        {
            Show(m_oDA.GetContainerList(m_iItemID, null, true), "ContainerID");
        }

        protected override bool ValidateInput()
        {
            foreach (Container container in ChosenItems.OfType<Container>())
                m_oDA.DeleteContainerItem(container.ContainerID, m_iItemID);
            Reload();
            return false;
        }
    }

    /// <summary>
    /// The labor and overhead of a manufactured item: the material cost is the item's, the labor
    /// cost and overhead are entered; GetLaborCosting hands back the costing shown when closed.
    /// </summary>
    public class FormLaborCosting : DialogBase
    {
        private readonly PropertyGrid pgCosting = new PropertyGrid();
        private readonly clsLaborCosting m_oCosting;
        private readonly clsLaborCosting m_oOriginal;
        private readonly BaseDataAccess m_oDA;
        private readonly int m_iItemID;

        public FormLaborCosting(int ItemID, clsLaborCosting LaborCosting, BaseDataAccess DataAccess, clsApplicationObject AppObject)
        {
            m_iItemID = ItemID;
            m_oDA = DataAccess;
            m_oOriginal = LaborCosting ?? DataAccess.GetLaborCosting(ItemID);
            m_oCosting = m_oOriginal == null ? new clsLaborCosting() : m_oOriginal.Clone();
            Text = "Labor Costing";
            ClientSize = new Size(420, 320);
            pgCosting.Dock = DockStyle.Fill;
            pgCosting.ToolbarVisible = false;
            pgCosting.SelectedObject = m_oCosting;
            Body.Controls.Add(pgCosting);
        }

        public clsLaborCosting GetLaborCosting()
        {
            return DialogResult == DialogResult.OK ? m_oCosting : m_oOriginal;
        }

        protected override bool ValidateInput()
        {
            m_oDA.SaveLaborCosting(m_iItemID, m_oCosting);
            return true;
        }
    }

    /// <summary>The reorder levels, bins, replenishment and default flag of an item master at one location.</summary>
    public class ItemLocationControl : UserControl
    {
        public event ShowJournalHandler ShowJournal;
        public event ShowChartHandler ShowChart;
        public event DefaultLocationChangedHandler DefaultLocationChanged;

        private readonly BaseDataAccess m_oDA;
        private readonly PropertyGrid pgLocation = new PropertyGrid();
        private readonly CheckBox chkDefault = new CheckBox();
        private InventoryItem m_oItemMaster;
        private bool m_bLoading;

        public ItemLocationControl(BaseDataAccess DataAccess, clsApplicationObject AppObject)
        {
            m_oDA = DataAccess;
            pgLocation.Dock = DockStyle.Fill;
            pgLocation.ToolbarVisible = false;
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.Dock = DockStyle.Top;
            buttons.Height = 30;
            chkDefault.Text = "Default location";
            chkDefault.AutoSize = true;
            Button btnJournal = new Button();
            btnJournal.Text = "Journal";
            Button btnChart = new Button();
            btnChart.Text = "Chart";
            buttons.Controls.AddRange(new Control[] { chkDefault, btnJournal, btnChart });
            Controls.Add(pgLocation);
            Controls.Add(buttons);
            btnJournal.Click += delegate { if (ShowJournal != null) ShowJournal(this, ItemLocationObj); };
            btnChart.Click += delegate { if (ShowChart != null) ShowChart(this, ItemLocationObj); };
            chkDefault.CheckedChanged += delegate
            {
                if (m_bLoading)
                    return;
                ItemLocationObj.DefaultLocation = chkDefault.Checked;
                if (DefaultLocationChanged != null)
                    DefaultLocationChanged(this, ItemLocationObj);
            };
        }

        public bool IsEditable { get; set; } = true;
        public ItemLocation ItemLocationObj { get; private set; }
        public bool ManufacturedItem { get; private set; }
        public bool PurchasedItem { get; private set; }
        public ManufacturedType ManufacturedType { get; private set; }

        public bool DefaultLocationStatus
        {
            get { return ItemLocationObj != null && ItemLocationObj.DefaultLocation; }
        }

        /// <summary>Shows a copy of the location; SaveInput accepts what was edited into ItemLocationObj.</summary>
        public void Initialize(ItemLocation ItemLocation, bool IsNew, InventoryItem ItemMaster)
        {
            m_bLoading = true;
            m_oItemMaster = ItemMaster;
            ItemLocationObj = (ItemLocation)ItemLocation.Clone();
            pgLocation.SelectedObject = ItemLocationObj;
            pgLocation.Enabled = IsEditable;
            chkDefault.Enabled = IsEditable;
            chkDefault.Checked = ItemLocationObj.DefaultLocation;
            SetSkipInvAllocOnTransferStatus();
            m_bLoading = false;
        }

        /// <summary>Remembers how the item is made, which decides whether kanban replenishment applies.</summary>
        public void SetItemMasterManufacturingTypeForAutoKanbanRefresh(bool Manufactured, bool Purchased, ManufacturedType Type)
        {
            ManufacturedItem = Manufactured;
            PurchasedItem = Purchased;
            ManufacturedType = Type;
        }

        public void PopulateComboBoxes()
        {
            pgLocation.Refresh();
        }

        /// <summary>Skipping inventory allocation on transfer is offered only where the configuration allows transfers.</summary>
        public void SetSkipInvAllocOnTransferStatus()
        {
            if (ItemLocationObj != null && !m_oDA.SchedulerConfiguration.InventoryTransferRequests)
                ItemLocationObj.SkipInventoryAllocationOnTransfer = false;
            pgLocation.Refresh();
        }

        public bool ValidateInput()
        {
            if (ItemLocationObj.ReorderPoint < 0 || ItemLocationObj.UsagePerWeek < 0 || ItemLocationObj.KanBanMinQuantity > ItemLocationObj.KanBanMaxQuantity && ItemLocationObj.KanBanMaxQuantity > 0)
            {
                MessageBox.Show(this, "The reorder point and usage may not be negative, and the kanban minimum may not exceed its maximum (" + ItemLocationObj.Branch + ").",
                    "Item Location", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            return true;
        }

        public bool SaveInput()
        {
            pgLocation.Refresh();
            return ValidateInput();
        }

        /// <summary>Keeps how the location's fields are sorted for the next time.</summary>
        public void SavePreferences()
        {
            ScanPreferencesList preferences = new ScanPreferencesList();
            preferences.ScanPreferencesEnum = ScanPreferencesEnum.ItemMaster;
            ScanPreferences preference = new ScanPreferences();
            preference.Name = "ItemLocationPropertySort";
            preference.Value = pgLocation.PropertySort.ToString();
            preferences.Add(preference);
            m_oDA.SavePreferencesScanning(preferences, m_oDA.SchedulerConfiguration.ApplicationPath);
        }
    }

    /// <summary>A dashboard page of the web dashboard site.</summary>
    public class Dashboard : UserControl
    {
        private readonly WebBrowser m_oBrowser = new WebBrowser();

        public Dashboard()
        {
            m_oBrowser.Dock = DockStyle.Fill;
            m_oBrowser.ScriptErrorsSuppressed = true;
            Controls.Add(m_oBrowser);
        }

        public void Initialize(clsApplicationObject AppObject, string DashboardVirtualPath, string Page, string Options)
        {
            if (!string.IsNullOrEmpty(DashboardVirtualPath))
                m_oBrowser.Navigate(DashboardVirtualPath.TrimEnd('/') + "/" + Page + "?" + Options);
        }
    }

    /// <summary>The weekly on-hand and used quantities of an item, week by week.</summary>
    public class CtrlWeeklyUsage : UserControl
    {
        private readonly DataGridView Grid = new DataGridView();
        private readonly TextBox txtCode = new TextBox();
        private BaseDataAccess m_oDA;

        public CtrlWeeklyUsage(SchedulerConfiguration SchedulerConfig)
        {
            Grid.Dock = DockStyle.Fill;
            Grid.ReadOnly = true;
            Grid.AllowUserToAddRows = false;
            Grid.AlternatingRowsDefaultCellStyle.BackColor = SchedulerConfig.AlternateRowColor;
            FlowLayoutPanel top = new FlowLayoutPanel();
            top.Dock = DockStyle.Top;
            top.Height = 30;
            Label label = new Label();
            label.Text = "Part:";
            label.AutoSize = true;
            Button btnShow = new Button();
            btnShow.Text = "Show";
            btnShow.Click += delegate
            {
                if (m_oDA != null && txtCode.Text.Trim().Length > 0)
                    Grid.DataSource = m_oDA.GetWeeklyUsage(txtCode.Text.Trim());
            };
            top.Controls.AddRange(new Control[] { label, txtCode, btnShow });
            Controls.Add(Grid);
            Controls.Add(top);
        }

        public BaseDataAccess DataAccess
        {
            get { return m_oDA; }
            set { m_oDA = value; }
        }
    }

    /// <summary>The open inventory transfer requests.</summary>
    public class CtrlInventoryTransferRequest : UserControl
    {
        private readonly DataGridView Grid = new DataGridView();

        public CtrlInventoryTransferRequest()
        {
            Grid.Dock = DockStyle.Fill;
            Grid.ReadOnly = true;
            Grid.AllowUserToAddRows = false;
            Controls.Add(Grid);
        }

        public void Initialize(BaseDataAccess DA, clsApplicationObject AppObject)
        {
            Grid.AlternatingRowsDefaultCellStyle.BackColor = DA.SchedulerConfiguration.AlternateRowColor;
            Grid.DataSource = DA.GetOpenInventoryTransferRequests();
        }
    }

    /// <summary>
    /// The items to reorder: those whose quantity at a location is below its reorder point. An
    /// item can be opened, and purchase orders started for the items chosen.
    /// </summary>
    public class ItemMasterReorderSummary : UserControl
    {
        public delegate void OpenItemMaster(List<InventoryItem> InventoryItems);
        public event OpenItemMaster OnOpenItemMaster;
        public event DisplayPurchaseOrderHandler DisplayPurchaseOrderEvent;

        private readonly BaseDataAccess m_oDA;
        private readonly DataGridView Grid = new DataGridView();
        private System.ComponentModel.BackgroundWorker m_oLoader;

        public ItemMasterReorderSummary(clsApplicationObject AppObject, SchedulerConfiguration SchedulerConfig, BaseDataAccess DA)
        {
            m_oDA = DA;
            Grid.Dock = DockStyle.Fill;
            Grid.ReadOnly = true;
            Grid.AllowUserToAddRows = false;
            Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            Grid.AlternatingRowsDefaultCellStyle.BackColor = SchedulerConfig.AlternateRowColor;
            FlowLayoutPanel top = new FlowLayoutPanel();
            top.Dock = DockStyle.Top;
            top.Height = 30;
            Button btnRefresh = new Button();
            btnRefresh.Text = "Refresh";
            btnRefresh.Click += delegate { Initialize(); };
            Button btnOpen = new Button();
            btnOpen.Text = "Open Item";
            btnOpen.Click += delegate
            {
                if (OnOpenItemMaster != null)
                    OnOpenItemMaster(SelectedItems());
            };
            Button btnOrder = new Button();
            btnOrder.Text = "Purchase";
            btnOrder.Click += delegate { CreatePurchaseOrder(); };
            top.Controls.AddRange(new Control[] { btnRefresh, btnOpen, btnOrder });
            Controls.Add(Grid);
            Controls.Add(top);
        }

        /// <summary>Loads the items below their reorder point in the background.</summary>
        public void Initialize()
        {
            CancelBackgroundTasks();
            m_oLoader = new System.ComponentModel.BackgroundWorker();
            m_oLoader.WorkerSupportsCancellation = true;
            m_oLoader.DoWork += delegate(object sender, System.ComponentModel.DoWorkEventArgs e) { e.Result = m_oDA.GetItemsBelowReorderPoint(); };
            m_oLoader.RunWorkerCompleted += delegate(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
            {
                if (!e.Cancelled && e.Error == null && !IsDisposed)
                    Grid.DataSource = e.Result;
            };
            m_oLoader.RunWorkerAsync();
        }

        public void CancelBackgroundTasks()
        {
            if (m_oLoader != null && m_oLoader.IsBusy)
                m_oLoader.CancelAsync();
        }

        private List<InventoryItem> SelectedItems()
        {
            return Grid.SelectedRows.Cast<DataGridViewRow>()
                .Select(r => ((DataRowView)r.DataBoundItem).Row)
                .Select(r => m_oDA.GetInventoryItem(Convert.ToInt32(r["ItemID"])))
                .Where(i => i != null).ToList();
        }

        private void CreatePurchaseOrder()
        {
            List<InventoryItem> items = SelectedItems();
            if (items.Count == 0 || DisplayPurchaseOrderEvent == null)
                return;
            List<TormeVex.Purchasing.PurchasedPartsGroup> groups = m_oDA.CreatePurchasedPartsGroupsFromInventoryItem(items, false, (string)null);
            DisplayPurchaseOrderEvent(new TormeVex.Purchasing.DisplayPurchaseOrderEventInfo(0, true, false, null, null, groups, new System.Collections.ArrayList(items)));
        }
    }
}

namespace ZALDETIA.TransactionControl
{
    /// <summary>Which locations' journal entries are shown.</summary>
    public enum JournalLocationFilter
    {
        All,
        CurrentLocation,
        OtherLocations
    }

    /// <summary>Changes the journal's filter: the period, and texts the entries must match.</summary>
    public class FormFilterJournal : ZALDETIA.SchedulerNET.DialogBase
    {
        private readonly ComboBox cboRange = new ComboBox();
        private readonly DateTimePicker dtpFrom = new DateTimePicker();
        private readonly DateTimePicker dtpTo = new DateTimePicker();
        private readonly TextBox txtDocument = new TextBox();
        private readonly TextBox txtReason = new TextBox();
        private readonly TextBox txtSubLocation = new TextBox();
        private readonly TextBox txtUser = new TextBox();
        private readonly TextBox txtLot = new TextBox();
        private readonly ComboBox cboLocation = new ComboBox();
        private readonly JournalPreferences m_oCurrent;

        public FormFilterJournal(JournalPreferences CurrentJournalPreferences)
        {
            m_oCurrent = CurrentJournalPreferences;
            Text = "Journal Filter";
            ClientSize = new Size(360, 330);
            cboRange.DropDownStyle = cboLocation.DropDownStyle = ComboBoxStyle.DropDownList;
            cboRange.Items.AddRange(new object[] { "All", "Last 30 days", "Last 90 days", "Between" });
            foreach (JournalLocationFilter filter in Enum.GetValues(typeof(JournalLocationFilter)))
                cboLocation.Items.Add(filter);
            dtpFrom.Format = dtpTo.Format = DateTimePickerFormat.Short;
            AddRow("Period:", cboRange, 0);
            AddRow("From:", dtpFrom, 1);
            AddRow("To:", dtpTo, 2);
            AddRow("Document:", txtDocument, 3);
            AddRow("Reason:", txtReason, 4);
            AddRow("Sub-location:", txtSubLocation, 5);
            AddRow("User:", txtUser, 6);
            AddRow("Lot:", txtLot, 7);
            AddRow("Locations:", cboLocation, 8);
            cboRange.SelectedIndex = Math.Max(0, Math.Min(3, CurrentJournalPreferences.Range));
            dtpFrom.Value = CurrentJournalPreferences.FromDate ?? DateTime.Today.AddMonths(-1);
            dtpTo.Value = CurrentJournalPreferences.ToDate ?? DateTime.Today;
            txtDocument.Text = CurrentJournalPreferences.DocumentNumber;
            txtReason.Text = CurrentJournalPreferences.Reason;
            txtSubLocation.Text = CurrentJournalPreferences.SubLocation;
            txtUser.Text = CurrentJournalPreferences.UserName;
            txtLot.Text = CurrentJournalPreferences.LotNumber;
            cboLocation.SelectedItem = CurrentJournalPreferences.LocationFilter;
        }

        public JournalPreferences NewJournalPreferences { get; private set; }

        protected override bool ValidateInput()
        {
            if (cboRange.SelectedIndex == 3 && dtpFrom.Value.Date > dtpTo.Value.Date)
                return false;
            JournalPreferences preferences = new JournalPreferences();
            preferences.DocTypes.AddRange(m_oCurrent.DocTypes);
            preferences.Range = cboRange.SelectedIndex;
            preferences.FromDate = dtpFrom.Value.Date;
            preferences.ToDate = dtpTo.Value.Date;
            preferences.DocumentNumber = txtDocument.Text.Trim();
            preferences.Reason = txtReason.Text.Trim();
            preferences.SubLocation = txtSubLocation.Text.Trim();
            preferences.UserName = txtUser.Text.Trim();
            preferences.LotNumber = txtLot.Text.Trim();
            preferences.LocationFilter = (JournalLocationFilter)cboLocation.SelectedItem;
            NewJournalPreferences = preferences;
            return true;
        }
    }
}
