using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.InventoryManager.CommonLibrary
{
    /// <summary>
    /// The item master search of the inventory screens: the user searches items by code or
    /// description (at a location, when one is chosen), ticks the ones wanted, and OK hands back
    /// their IDs (SelectedItemMasterIDs) and the location (LocationID). What it is opened for
    /// (CallMenuTypes) decides whether a location must be chosen.
    /// </summary>
    /// <summary>What the item search is opened for (written from ZALDETIA.SchedulerNET's AddEditItemMaster).</summary>
    public enum FormSearchBehavioralStates
    {
        Normal,
        BomEdit
    }

    public class FormSearch : Form
    {
        private readonly BaseDataAccess m_oDataAccess;
        private readonly CallMenuTypes m_eCallMenuType;
        private readonly TextBox txtSearch = new TextBox();
        private readonly ComboBox cboLocation = new ComboBox();
        /// <summary>The location (branch name) the caller opened the search at; chosen once the locations are read.</summary>
        private readonly string m_sSelectedLocation;
        private readonly Button btnSearch = new Button();
        private readonly ListView lvItems = new ListView();
        private readonly Button btnOK = new Button();
        private readonly Button btnCancel = new Button();

        public event DisplayPurchaseOrderHandler DisplayPurchaseOrder;

        public FormSearch(BaseDataAccess DataAccess, CallMenuTypes CallMenuType)
            : this(DataAccess, CallMenuType, string.Empty, string.Empty, null)
        {
        }

        /// <summary>Opened for a vendor's purchase order or a container: the vendor, location and the
        /// objects the caller narrows the search with.</summary>
        public FormSearch(BaseDataAccess DataAccess, CallMenuTypes CallMenuType, string SelectedVendor, string SelectedLocation, object Restriction)
        {
            m_oDataAccess = DataAccess;
            m_eCallMenuType = CallMenuType;
            this.SelectedVendor = SelectedVendor ?? string.Empty;
            SelectedItemMasterIDs = new List<int>();
            m_sSelectedLocation = SelectedLocation;
            BuildLayout();
        }

        public string SelectedVendor { get; private set; }

        public List<int> SelectedItemMasterIDs { get; private set; }

        /// <summary>The chosen location's ID; 0 when none.</summary>
        public int LocationID { get; private set; }

        /// <summary>The chosen location's name.</summary>
        public string LocationName { get; private set; }

        public ScanPreferenceSearchFormType ScanPreferenceSearchType { get; set; }

        /// <summary>Whether several items may be ticked (true) or one selected (false).</summary>
        public bool AllowMultiSelect
        {
            get { return lvItems.CheckBoxes; }
            set { lvItems.CheckBoxes = lvItems.MultiSelect = value; }
        }

        /// <summary>What the search is for: a BOM edit picks one part.</summary>
        public FormSearchBehavioralStates BehavioralState
        {
            get { return m_eBehavioralState; }
            set { m_eBehavioralState = value; if (value == FormSearchBehavioralStates.BomEdit) AllowMultiSelect = false; }
        }
        private FormSearchBehavioralStates m_eBehavioralState;

        /// <summary>The first item chosen at OK (its text is the code); null when none.</summary>
        public ListViewItem ReturnListViewItem { get; private set; }

        /// <summary>Whether OK needs a location (a count, a transfer, a location-bound search).</summary>
        public bool RequiresLocation
        {
            get
            {
                return m_eCallMenuType == CallMenuTypes.FormInventoryCount || m_eCallMenuType == CallMenuTypes.InventoryTransfer
                    || m_eCallMenuType == CallMenuTypes.SearchItemRequireLocation;
            }
        }

        private void BuildLayout()
        {
            Text = "Search Items";
            ClientSize = new Size(560, 420);
            StartPosition = FormStartPosition.CenterParent;
            txtSearch.SetBounds(12, 12, 300, 22);
            cboLocation.SetBounds(320, 12, 140, 22);
            cboLocation.DropDownStyle = ComboBoxStyle.DropDownList;
            btnSearch.SetBounds(468, 11, 80, 24);
            btnSearch.Text = "Search";
            btnSearch.Click += (s, e) => RunSearch();
            lvItems.SetBounds(12, 44, 536, 330);
            lvItems.View = System.Windows.Forms.View.Details;
            lvItems.CheckBoxes = true;
            lvItems.FullRowSelect = true;
            lvItems.Columns.Add("Code", 140);
            lvItems.Columns.Add("Description", 380);
            btnOK.SetBounds(388, 384, 75, 26);
            btnOK.Text = "OK";
            btnOK.Click += (s, e) => AcceptSelection();
            btnCancel.SetBounds(473, 384, 75, 26);
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnSearch;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { txtSearch, cboLocation, btnSearch, lvItems, btnOK, btnCancel });
            Load += (s, e) => LoadLocations();
        }

        private void LoadLocations()
        {
            try
            {
                DataTable branches = m_oDataAccess.GetBranches();
                cboLocation.DisplayMember = branches.Columns.Contains("Name") ? "Name" : branches.Columns[Math.Min(1, branches.Columns.Count - 1)].ColumnName;
                cboLocation.ValueMember = branches.Columns[0].ColumnName;
                cboLocation.DataSource = branches;
                if (!string.IsNullOrEmpty(m_sSelectedLocation))
                    cboLocation.Text = m_sSelectedLocation;
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, "The locations could not be read: " + ex.Message, Text);
            }
        }

        /// <summary>Lists the items whose code or description holds the text (* is a wildcard).</summary>
        private void RunSearch()
        {
            lvItems.Items.Clear();
            try
            {
                int location = cboLocation.SelectedValue == null ? 0 : Convert.ToInt32(cboLocation.SelectedValue);
                DataTable items = m_oDataAccess.RunQuery("SearchItemMasters", "@SearchText", TormeVex.SQLHelper.MakeSQLStatementForWildCardSearch(txtSearch.Text.Trim()),
                    "@LocationID", location, "@Vendor", SelectedVendor, "@CallMenuType", (int)m_eCallMenuType);
                foreach (DataRow row in items.Rows)
                {
                    ListViewItem item = new ListViewItem(Convert.ToString(row["Code"]));
                    item.SubItems.Add(items.Columns.Contains("Description") ? Convert.ToString(row["Description"]) : string.Empty);
                    item.Tag = Convert.ToInt32(row["ItemMasterID"]);
                    lvItems.Items.Add(item);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, "The search failed: " + ex.Message, Text);
            }
        }

        private void AcceptSelection()
        {
            SelectedItemMasterIDs = new List<int>();
            System.Collections.IList chosen = lvItems.CheckBoxes ? (System.Collections.IList)lvItems.CheckedItems : lvItems.SelectedItems;
            foreach (ListViewItem item in chosen)
                SelectedItemMasterIDs.Add((int)item.Tag);
            ReturnListViewItem = chosen.Count == 0 ? null : (ListViewItem)chosen[0];
            LocationID = cboLocation.SelectedValue == null ? 0 : Convert.ToInt32(cboLocation.SelectedValue);
            LocationName = cboLocation.Text;
            if (RequiresLocation && LocationID == 0)
            {
                MessageBox.Show(this, "Choose a location.", Text);
                return;
            }
            DialogResult = DialogResult.OK;
        }
    }
}
