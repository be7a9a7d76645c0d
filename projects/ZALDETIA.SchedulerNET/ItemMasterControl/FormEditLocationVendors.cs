/*
 * Lets the user pick a default vendor for one item at one location and enter a lead time for each
 * of that item's vendors. The constructor loads the item's vendors through the data access object
 * and fills the combo box, which gets a leading "None" entry. It also builds m_dtLeadTimes, which
 * becomes the grid's data source, so edits in the grid land in that table. The Save button first
 * runs ValidateLeadTimes, which copies valid lead times into the location's VendorPartLeadTimes,
 * and only then runs Save, which writes the default vendor and the table through the data access
 * object.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Form used to allow user to set a default vendor and vendor-specific lead times on a per-location basis.
    /// </summary>
    public partial class FormEditLocationVendors : Form
	{
        /// <summary>
        /// Set up in the constructor to open HELP_FILE_TOPIC inside HELP_FILE_NAME for this form.
        /// </summary>
        HelpProvider hpHelpProvider;

		const string HELP_FILE_NAME = "CalnoVio.chm";
		const string HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Vendor_for_Parts_Form.htm";

		private InventoryItem   m_oItemMaster;
		private ItemLocation    m_oItemLocation;
        private SchedulerConfiguration m_oSchedulerConfig;
        private BaseDataAccess  m_oDataAccess;
        List<VendorPart>        m_alVendorPartList;

        /// <summary>
        /// Backing table for the grid, whose designed columns bind by DataPropertyName, so these
        /// column names must match them; PurchaseOrderGroupingMethod is carried along for the save
        /// but has no designed grid column.
        /// </summary>
        private DataTable       m_dtLeadTimes = new DataTable("dtLeadTimes");

        public FormEditLocationVendors(InventoryItem oItem, ItemLocation oLocation, BaseDataAccess DataAccess, SchedulerConfiguration oSchedulerConfig, Icon icon)
        {
            this.Icon = icon;
			InitializeComponent();
			hpHelpProvider					 = new HelpProvider();
			this.HelpButton 					 = true;
			hpHelpProvider.HelpNamespace		 = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this	,HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this,HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this		,true);
			
            // Initialize fills the grid and combo box, so it must run after InitializeComponent
            // has created them.
            Initialize(oItem, oLocation, DataAccess, oSchedulerConfig);
            this.CenterToParent();
		}

        private void Initialize(InventoryItem oItem, ItemLocation oLocation, BaseDataAccess DataAccess, SchedulerConfiguration oSchedulerConfig)
        { 
			// The item is cloned, so nothing here changes the caller's item; the location is kept
			// as passed in and is updated by ValidateLeadTimes and Save.
			m_oItemMaster   = (InventoryItem)oItem.Clone();
            m_oItemLocation = oLocation;
            m_oDataAccess   = DataAccess;
            m_oSchedulerConfig = oSchedulerConfig;

            // The combo box and the lead-time table are both built from this one list, so they
            // show the same vendors in the same order.
            m_alVendorPartList = m_oDataAccess.GetVendorsForPart(m_oItemMaster.ItemID);

            m_dtLeadTimes.Columns.Add("VendorPartNumber", typeof(string));
            m_dtLeadTimes.Columns.Add("VendorName", typeof(string));
            m_dtLeadTimes.Columns.Add("LeadTime", typeof(string));
            m_dtLeadTimes.Columns.Add("VendorID", typeof(string));
            m_dtLeadTimes.Columns.Add("ItemMasterID", typeof(string));
            m_dtLeadTimes.Columns.Add("BranchID", typeof(string));
            m_dtLeadTimes.Columns.Add("PurchaseOrderGroupingMethod", typeof(string));

            PopulateDefaultVendor();
            PopulateLeadTimes();
        }

        private void PopulateDefaultVendor()
        {
            // add None option
            VendorPart vpNone    = new VendorPart();
            // Choosing this entry makes Save store 0 as the location's DefaultVendorID.
            vpNone.VendorID      = 0;
            vpNone.VendorName    = "None";
            cboDefaultVendor.Items.Add(vpNone);

            cboDefaultVendor.Text = "Select a default vendor.";
            // If no vendor's ID equals the location's DefaultVendorID, nothing is selected and the
            // combo box keeps no selection until the user picks one.
            foreach (VendorPart vp in m_alVendorPartList)
            {
                cboDefaultVendor.Items.Add(vp);
                
                // select the default vendor
                if (vp.VendorID == m_oItemLocation.DefaultVendorID)
                { cboDefaultVendor.SelectedItem = vp; }
            }

            // Set after the items are added; each VendorPart is shown by its VendorName.
            cboDefaultVendor.ValueMember   = "VendorID";
            cboDefaultVendor.DisplayMember = "VendorName";
        }

        private void PopulateLeadTimes()
        {
            foreach (VendorPart oVendorPart in m_alVendorPartList)
            {
                DataRow newRow = m_dtLeadTimes.NewRow();
                newRow["VendorPartNumber"] = oVendorPart.VendorPartNumber;
                newRow["VendorID"]         = oVendorPart.VendorID;
                newRow["ItemMasterID"]     = oVendorPart.ItemID;
                newRow["BranchID"]         = m_oItemLocation.BranchID;
                newRow["VendorName"]       = oVendorPart.VendorName;
                // A vendor with no stored lead time for this location keeps a DBNull LeadTime
                // cell, which ValidateLeadTimes skips.
                if (m_oItemLocation.VendorPartLeadTimes.ContainsKey(oVendorPart.VendorID))
                {
                    newRow["LeadTime"] = m_oItemLocation.VendorPartLeadTimes[oVendorPart.VendorID];
                }
                newRow["PurchaseOrderGroupingMethod"] = oVendorPart.PurchaseOrderGroupingMethod;
                
                m_dtLeadTimes.Rows.Add(newRow);
            }

            dgvLocationVendors.DataSource = m_dtLeadTimes;
        }

        private bool ValidateLeadTimes()
        {
            // Maps VendorID to the parsed lead time; a later row with the same VendorID overwrites
            // an earlier one.
            Dictionary<int, int> pending = new Dictionary<int, int>();
            foreach (DataGridViewRow row in dgvLocationVendors.Rows)
            {
                if (row.Cells["LeadTime"] != null && 
                    row.Cells["LeadTime"].Value != DBNull.Value)  // DB returns DBNull.Value if no value exists
                {
                    int leadTime;
                    // Example: "12" is kept as 12 and "0" is accepted, while "-3", "1.5" or "abc"
                    // fail the parse or the sign test and end validation.
                    if (int.TryParse(row.Cells["LeadTime"].Value.ToString(), out leadTime) &&
                        leadTime >= 0)
                    {
                        pending[Convert.ToInt32(row.Cells["VendorID"].Value)] = leadTime;
                    }
                    else
                    {
                        MessageBox.Show("Lead Times must be positive integers.", "Lead Time Error", MessageBoxButtons.OK);
                        // Stops at the first bad row. No lead times are written into the
                        // location unless every row is valid.
                        return false;
                    }
                }
            }

            foreach (KeyValuePair<int, int> kv in pending)
            { m_oItemLocation.VendorPartLeadTimes[kv.Key] = kv.Value; }

            return true;
        }

        public void Save()
        {
            // SelectedItem is null only when the user picked nothing and no vendor matched the
            // stored default; in that case the default vendor is not written.
            if (cboDefaultVendor.SelectedItem != null)
            {
                VendorPart oVendorPart       = (VendorPart)cboDefaultVendor.SelectedItem;
                m_oItemLocation.DefaultVendorID = oVendorPart.VendorID;
                m_oDataAccess.SaveItemLocationDefaultVendor(m_oItemLocation);
            }

            // The table holds the grid's current cell values, because it is the grid's data
            // source.
            m_oDataAccess.SaveVendorPartLocations(m_dtLeadTimes);
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // Save and Close run only when every lead time passes; otherwise the form stays open
            // so the user can correct the value.
            if (ValidateLeadTimes())
            { 
                Save(); 
                Close();
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        { Close(); }
	}
}
