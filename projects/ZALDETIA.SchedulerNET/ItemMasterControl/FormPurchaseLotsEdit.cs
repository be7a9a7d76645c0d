/*
 * Shows and edits the purchase lots of one inventory item in a grid and writes the edits back
 * through the data access object. Initialize must run after construction and before the form is
 * shown. It loads the lots into m_dsLotData, binds the grid and picks which columns show. The cell
 * edit handlers capture each cell's value before and after an edit. Changes to Received Qty are
 * added up per purchase order in m_oPurchaseOrderQtyChanges, and other edits stamp the row's
 * last-modified user. Save checks the quantities, saves the dataset and then resets each changed
 * purchase order's received quantity and status.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using TormeVex.Inventory;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.ItemMasterControl
{  	
	/// <summary>
	/// The designer makes Accept the AcceptButton and Cancel the CancelButton, so Enter runs the
	/// same save as clicking Accept, and Escape closes the form without saving.
	/// </summary>
	public class FormPurchaseLotsEdit : System.Windows.Forms.Form
	{  
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private const String HELP_FILE_NAME = "CalnoVio.chm";
		private const String HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Purchased_Manufactured_Lots_Form.htm";

		#region Data Members

        /// <summary>
        /// Set by Initialize and used for every load and save. User.UserID and
        /// SchedulerConfiguration are also read from it.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Holds the "PurchaseLots" table the grid is bound to. btnSave_Click replaces it with a
        /// fresh load after a successful save, and validation and saving read its full table rather
        /// than the filtered view.
        /// </summary>
        private DataSet m_dsLotData;
        /// <summary>
        /// Stays int.MinValue when the grid has no rows. Otherwise it is the one lot ID whose rows
        /// the begin-edit and formatting handlers leave editable.
        /// </summary>
        private int m_iEarliestLotID = int.MinValue;
        /// <summary>
        /// Captured in CellBeginEdit and read with m_ValueAfterCellChange when the edit ends, to
        /// get a received-qty difference and to decide whether to stamp the modifying user.
        /// </summary>
        private object m_ValueBeforeCellChange;
        private object m_ValueAfterCellChange;
        /// <summary>
        /// Row captured when an edit starts. UpdateReceivedQty reads its PurchaseOrderID cell.
        /// </summary>
        private DataGridViewRow m_CurrentEditRow;
        /// <summary>
        /// Maps a purchase order ID to the net change in received quantity from grid edits since
        /// load or since the last Save button reload. Edits of 10→12 and then 12→9 on the same
        /// order leave -1.
        /// </summary>
        private Dictionary<int, double> m_oPurchaseOrderQtyChanges;

        /// <summary>
        /// IsLotControlled on this item decides which stock columns and the location filter appear,
        /// and whether IsValidated checks anything at all.
        /// </summary>
        private InventoryItem m_oItem;

		private System.ComponentModel.IContainer components;		
		private System.Windows.Forms.Panel panelBottom;
		private System.Windows.Forms.Panel panelDataGrid;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Label lblMessage1;
        private System.Windows.Forms.Panel pnlTop;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.DataGridView dgvLots;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripComboBox tscboLocations;
        private System.Windows.Forms.ToolStripLabel tslblLocation;
        private Button btnSave;

		#endregion
		#region Constructors

		/// <summary>
		/// Only sets up help: the title-bar help button and F1 open the topic in HELP_FILE_NAME.
		/// The data is not loaded until Initialize.
		/// </summary>
		public FormPurchaseLotsEdit()
		{		
			InitializeComponent();
			hpHelpProvider = new HelpProvider();			
			this.HelpButton = true;					
			hpHelpProvider.HelpNamespace = FormPurchaseLotsEdit.HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, FormPurchaseLotsEdit.HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);			
		}
		#endregion
		
		#region Methods

        /// <summary>
        /// The item must not be null, since IsLotControlled is read even when da is null. If da is
        /// null or returns no dataset, the grid stays unbound and both save buttons are disabled.
        /// </summary>
        public void Initialize(BaseDataAccess da, InventoryItem ItemMaster)
        {
            m_oDataAccess = da;
            m_oItem = ItemMaster;
            m_oPurchaseOrderQtyChanges = new Dictionary<int, double>();

            if (m_oDataAccess != null)
            {
                m_dsLotData = m_oDataAccess.GetPurchaseLotsByItem(m_oItem.ItemID);
                if(m_dsLotData != null)
                {
                    // Init data grid
                    dgvLots.SuspendLayout();
                    // Generating columns during this one assignment creates one grid column per
                    // table column. Turning it off afterwards keeps the rebinding in btnSave_Click
                    // from generating them again. Every column name looked up below must exist in
                    // the table.
                    dgvLots.AutoGenerateColumns = true;
                    dgvLots.DataSource = m_dsLotData.Tables["PurchaseLots"];
                    dgvLots.AutoGenerateColumns = false;

                    // AllowUserToAddRows is false, so this counts only data rows, and the last one
                    // supplies the editable lot ID.
                    int iRowCount = dgvLots.Rows.Count;
                    DataGridViewRow row = null;
                    if (iRowCount > 0)
                    {
                        row = dgvLots.Rows[iRowCount - 1];    // grid is ordered by lot ID descending
                        m_iEarliestLotID = Convert.ToInt32(row.Cells["ID"].Value);
                    }

                    int myColumnIndex = 0;
                    string sReceivedCostHeader;

                    // Hiding everything first means only the columns configured below appear.
                    foreach (DataGridViewColumn dgvc in dgvLots.Columns)
                    {
                        // make them all not visible in case new ones appear
                        dgvc.Visible = false;
                    }

                    // Each configured column takes the next DisplayIndex, so the order of the
                    // blocks below is the on-screen order: Lot # first, then PO #, and so on.
                    // Hidden BranchID still takes a slot.
                    myColumnIndex = 0;
                    DataGridViewColumn dgvCol = dgvLots.Columns["ID"];
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "Lot #";
                    dgvCol.Width = 70;
                    dgvCol.DisplayIndex = myColumnIndex++;
                    
                    dgvCol = dgvLots.Columns["BranchID"];
                    dgvCol.Visible = false;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "BranchID";
                    dgvCol.Width = 70;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["PurchaseOrderNumber"];
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "PO #";
                    dgvCol.Width = 70;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["InternalRequisitionNumber"];
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "Req #";
                    dgvCol.Width = 70;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["VendorInvoiceNumber"];
                    dgvCol.Visible = true;
                    dgvCol.HeaderText = "Vendor Invoice #";
                    dgvCol.Width = 100;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    // only allow 50 chars for vendor invoice number (must match data structure!)
                    DataGridViewTextBoxColumn oVendorInvoiceColumn = (DataGridViewTextBoxColumn)dgvCol;
                    // The cast assumes the generated column is a text box column, which holds for
                    // a string field. MaxInputLength then stops typing past 50 characters.
                    oVendorInvoiceColumn.MaxInputLength = 50;
                    
                    dgvCol = dgvLots.Columns["DateTimeReceived"];
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "Time Received";
                    dgvCol.Width = 150;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["LastModifiedUsername"];
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "Last Modified By";
                    dgvCol.Width = 120;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["BranchName"];
                    // The location column only means something when stock is split per location,
                    // so it shows only for lot-controlled items.
                    dgvCol.Visible = m_oItem.IsLotControlled;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "Location";
                    dgvCol.Width = 120;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["ReceivedQty"];
                    dgvCol.Visible = true;
                    dgvCol.HeaderText = "Received Qty";
                    // "0.####" shows up to four decimals and drops trailing zeros: 3.0 shows as 3
                    // and 2.5 as 2.5.
                    dgvCol.DefaultCellStyle.Format = "0.####";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    sReceivedCostHeader = "Received Cost";
                    // With linked parts enabled the header reads "Received Cost (incl. Service)",
                    // and the service cost column below becomes visible too.
                    if (m_oDataAccess.SchedulerConfiguration.EnableLinkedParts)
                        sReceivedCostHeader += " (incl. Service)";

                    dgvCol = dgvLots.Columns["ReceivedCost"];
                    dgvCol.Visible = true;
                    // "$0.00##" keeps at least two and at most four decimals: 12.5 shows as $12.50
                    // and 1.23456 as $1.2346.
                    dgvCol.DefaultCellStyle.Format = "$0.00##";
                    dgvCol.HeaderText = sReceivedCostHeader;
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["ReceivedServiceCost"];
                    dgvCol.Visible = m_oDataAccess.SchedulerConfiguration.EnableLinkedParts;
                    dgvCol.ReadOnly = false;
                    dgvCol.DefaultCellStyle.Format = "$0.00##";
                    dgvCol.HeaderText = "Received Service Cost";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["LandedCost"];
                    // Landed and total received cost show only when the configuration turns landed
                    // costs on.
                    dgvCol.Visible = m_oDataAccess.SchedulerConfiguration.LandedCosts;
                    dgvCol.DefaultCellStyle.Format = "$0.00##";
                    dgvCol.HeaderText = "Landed Cost";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["TotalReceivedCost"];
                    dgvCol.Visible = m_oDataAccess.SchedulerConfiguration.LandedCosts;
                    dgvCol.DefaultCellStyle.Format = "$0.00##";
                    dgvCol.HeaderText = "Total Received Cost";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    /*** Lot Control ***/
                    dgvCol = dgvLots.Columns["StockQuantity"];
                    // Stock Qty and Stock Qty Used stay editable. IsValidated checks them against
                    // each other and against Received Qty.
                    dgvCol.Visible = m_oItem.IsLotControlled;
                    dgvCol.ReadOnly = false;
                    dgvCol.DefaultCellStyle.Format = "0.####";
                    dgvCol.HeaderText = "Stock Qty";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["StockQuantityAvailable"];
                    dgvCol.Visible = m_oItem.IsLotControlled; 
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.Format = "0.####";
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "Stock Qty Available";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["StockQuantityUsed"];
                    dgvCol.Visible = m_oItem.IsLotControlled;
                    dgvCol.ReadOnly = false;
                    dgvCol.DefaultCellStyle.Format = "0.####";
                    dgvCol.HeaderText = "Stock Qty Used";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["FirstInUsed"];
                    // The FIFO and LIFO usage columns show for every item and cannot be edited.
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.Format = "0.####";
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "FIFO Qty Used";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvCol = dgvLots.Columns["LastInUsed"];
                    dgvCol.Visible = true;
                    dgvCol.ReadOnly = true;
                    dgvCol.DefaultCellStyle.Format = "0.####";
                    dgvCol.DefaultCellStyle.BackColor = SystemColors.ButtonFace;
                    dgvCol.HeaderText = "LIFO Qty Used";
                    dgvCol.DisplayIndex = myColumnIndex++;

                    dgvLots.ResumeLayout();
                }
            }

            // The location filter needs the item's per-location data, so items that are not
            // lot-controlled get no toolbar at all.
            if (m_oItem.IsLotControlled)
            {
                PopulateLocationFilter();
            }
            else
            {
                pnlTop.Visible = false;
            }

            // Both save buttons need at least one lot row. With an empty or missing dataset the
            // form can only be cancelled.
            this.btnSave.Enabled = this.btnAccept.Enabled = (m_dsLotData != null && m_dsLotData.Tables["PurchaseLots"].Rows.Count > 0);
        }

        /// <summary>
        /// Builds the combo's list as an "&lt;All&gt;" row followed by one row per item location,
        /// sorted by branch.
        /// </summary>
        private void PopulateLocationFilter()
        {
            DataTable dtLocationList = new DataTable("Locations");
            dtLocationList.Columns.Add(new DataColumn("BranchID", typeof(String)));
            dtLocationList.Columns.Add(new DataColumn("BranchName", typeof(String)));

            DataRow drNew = dtLocationList.NewRow();
            // The Guid.Empty string marks "<All>". tscboLocations_SelectedIndexChanged compares
            // against the same string to clear the filter.
            drNew["BranchID"] = Guid.Empty.ToString();
            drNew["BranchName"] = "<All>";
            dtLocationList.Rows.Add(drNew);

            // The cast requires CloneMeWithQuantities to return a List<ItemLocation>.
            List<ItemLocation> lstItemLocations = (List<ItemLocation>)m_oItem.ItemLocations.CloneMeWithQuantities();
            lstItemLocations.Sort(new ItemLocation.clsSortByBranch());

            DataRow drNewLocation = null;
            foreach (ItemLocation location in lstItemLocations)
            {
                drNewLocation = dtLocationList.NewRow();
                drNewLocation["BranchID"] = location.BranchID;
                drNewLocation["BranchName"] = location.Branch;

                dtLocationList.Rows.Add(drNewLocation);
            }

            this.tscboLocations.ComboBox.DataSource = dtLocationList;
            this.tscboLocations.ComboBox.DisplayMember = "BranchName";
            this.tscboLocations.ComboBox.ValueMember = "BranchID";
            // The handler is attached after the data source is set, so binding the list does not
            // run the filter handler during setup.
            this.tscboLocations.SelectedIndexChanged += new System.EventHandler(this.tscboLocations_SelectedIndexChanged);
        }

        /// <summary>
		/// Validate the entered data
		/// </summary>
        private bool IsValidated()
        {
            // Returns false at the first rule broken, after showing a message. Items that are not
            // lot-controlled always pass.
            string sMessage = "";
            decimal dLotStockedQty;
            decimal dStockedQtyForTotalLotStockedQty;
            decimal dStockedQtyUsed;

            if (m_oItem.IsLotControlled)
            {
                // Walks every row of the table, including rows the location filter hides from the
                // grid, since DefaultView.RowFilter does not touch Table.Rows.
                foreach (DataRow drLot in m_dsLotData.Tables["PurchaseLots"].Rows)
                {
                    ////////////////////////
                    // Stocked Qty Checks //
                    ////////////////////////
                    if (drLot["StockQuantity"] != DBNull.Value)
                    {
                        // Finds all rows of the same lot, one per location, with a filter such as
                        // "ID = '12'". A lot with several location rows is summed again for each
                        // of them, and the sum is the same each time.
                        DataRow[] arrLotRows = m_dsLotData.Tables["PurchaseLots"].Select("ID = '" + drLot["ID"].ToString() + "'");
                        if (arrLotRows.Length > 0)
                        {
                            dStockedQtyForTotalLotStockedQty = 0;
                            foreach (DataRow drLocationRow in arrLotRows)
                            {
                                if (drLocationRow["StockQuantity"] != DBNull.Value)
                                {
                                    dStockedQtyForTotalLotStockedQty += Convert.ToDecimal(drLocationRow["StockQuantity"]);
                                }
                            }

                            // Example: lot 12 received 10 with Stock Qty 6 and 3 at two locations
                            // gives 9, which differs from 10. The message then lists both
                            // locations and validation fails. ReceivedQty must hold a value for
                            // rows that reach this comparison.
                            if (Convert.ToDecimal(drLot["ReceivedQty"]) != dStockedQtyForTotalLotStockedQty)
                            {
                                sMessage = "The Received Qty of lot " + drLot["ID"].ToString() + " must equal the sum of the Stock Qty at all of the lot's locations:" + Environment.NewLine + Environment.NewLine
                                         + "Received Qty:\t" + drLot["ReceivedQty"].ToString() + Environment.NewLine
                                         + "Lot Stock Qty:\t" + dStockedQtyForTotalLotStockedQty.ToString() + Environment.NewLine + Environment.NewLine;
                                foreach (DataRow drLocationRow in arrLotRows)
                                {
                                    sMessage += "Location: " + drLocationRow["BranchName"].ToString() + "\tStock Qty: " + drLocationRow["StockQuantity"].ToString() + Environment.NewLine;
                                }
                                MessageBox.Show(sMessage, "Purchased/Manufactured Lots", MessageBoxButtons.OK);
                                return false;
                            }

                        }
                    }

                    //////////////////////////
                    // Stocked Qty used Checks //
                    //////////////////////////
                    if (drLot["StockQuantityUsed"] != DBNull.Value)
                    {
                        dLotStockedQty = 0;
                        // A missing Stock Qty counts as 0, so any positive Stock Qty Used on that
                        // row fails the next check.
                        if (drLot["StockQuantity"] != DBNull.Value)
                        {
                            dLotStockedQty = Convert.ToDecimal(drLot["StockQuantity"]);
                        }

                        dStockedQtyUsed = Convert.ToDecimal(drLot["StockQuantityUsed"]);
                        // Example: Stock Qty 4 with Stock Qty Used 5 fails here. With Stock Qty 8,
                        // Used 5 and Received Qty 4, the check below fails instead.
                        if (dStockedQtyUsed > dLotStockedQty)
                        {
                            sMessage = "The Stock Quantity Used of lot " + drLot["ID"].ToString() + " at " + drLot["BranchName"].ToString() +
                                       " must not exceed the Stock Quantity at the location.";
                            MessageBox.Show(sMessage, "Purchased/Manufactured Lots", MessageBoxButtons.OK);
                            return false;
                        }

                        if (dStockedQtyUsed > Convert.ToDecimal(drLot["ReceivedQty"]))
                        {
                            sMessage = "The Stock Quantity Used of lot " + drLot["ID"].ToString() + " at " + drLot["BranchName"].ToString() +
                                       " must not exceed the Received Qty of the lot.";
                            MessageBox.Show(sMessage, "Purchased/Manufactured Lots", MessageBoxButtons.OK);
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Does nothing and returns false when validation fails. On success it writes the whole
        /// dataset, recomputes the item's average cost without the option the false flag turns off,
        /// and then updates the purchase orders. It returns true even if a purchase order cannot be
        /// loaded.
        /// </summary>
        private bool Save()
        {
            if (IsValidated())
            {
                m_oDataAccess.SavePurchaseLots(m_dsLotData);
                m_oDataAccess.UpdatePurchaseLotAverageCost(m_oItem.ItemID, false);

                // Update status of any newly received purchase orders
                foreach (int PurchaseOrderID in m_oPurchaseOrderQtyChanges.Keys)
                {
                    // Orders whose edits cancelled out to a net 0 are not reloaded or saved.
                    if (m_oPurchaseOrderQtyChanges[PurchaseOrderID] != 0)
                    {
                        bool bUpdatedPartQuantity = false;
                        double dRemainingQtyToBeReceived = 0.0, dTotalQtyOrderedMinusPrevQtyReceived = 0.0;
                        // STARTED never reaches the order, because the if/else chain below always
                        // replaces it.
                        PurchasedPartStatusEnum eStatus = PurchasedPartStatusEnum.STARTED;

                        // Load the PO and the linked part which corresponds to the row in the lot data view
                        PurchaseOrder oPO = m_oDataAccess.LoadPurchaseOrder(PurchaseOrderID, true);
                        // A purchase order that does not load is skipped, and its entry stays in
                        // m_oPurchaseOrderQtyChanges.
                        if (oPO != null)
                        {
                            foreach (PurchasedPartsGroup ppg in oPO.PurchasedPartsGroups)
                            {
                                // Update the qty of the received piece of the linked part
                                if (ppg.ItemMasterID == this.m_oItem.ItemID && !bUpdatedPartQuantity)
                                {
                                    // Only the first group for this item is changed, guarded by
                                    // bUpdatedPartQuantity, and its first purchased part must
                                    // exist. The net grid change is assigned, not added, after
                                    // dividing by the group's ConversionFactor: a change of 24
                                    // with factor 12 sets 2.
                                    ppg.PurchasedParts[0].QuantityReceived = m_oPurchaseOrderQtyChanges[PurchaseOrderID] / ppg.ConversionFactor;
                                    bUpdatedPartQuantity = true;
                                }

                                // Despite their names, the first total adds up each group's
                                // Quantity, and the second adds up what each group has received
                                // before and now.
                                dRemainingQtyToBeReceived += ppg.Quantity;
                                dTotalQtyOrderedMinusPrevQtyReceived += ppg.PreviousQuantityReceived + ppg.QuantityReceived;
                            }

                            // Example: groups of 10 and 5 give 15. Receiving 15 or more finishes
                            // the order, 7 makes it partial, and 0 leaves it unreceived.
                            if (dTotalQtyOrderedMinusPrevQtyReceived >= dRemainingQtyToBeReceived)
                            {
                                eStatus = PurchasedPartStatusEnum.FINISHED;
                            }
                            else if (dTotalQtyOrderedMinusPrevQtyReceived > 0)
                            {
                                eStatus = PurchasedPartStatusEnum.PARTIAL;
                            }
                            else
                            {
                                eStatus = PurchasedPartStatusEnum.UNRECEIVED;
                            }
 
                            oPO.Status = eStatus;
                            m_oDataAccess.SavePurchaseOrder(oPO, false);
                        }
                    }            
                }

                return true;
            }

            return false;
        }

        #endregion

        #region Events

        /// <summary>
        /// Setting DialogResult closes the modal form only after a successful save. A validation
        /// failure leaves the form open with its edits.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            if (Save())
            {
                this.DialogResult = DialogResult.OK;
            }
        }

        /// <summary>
        /// Closes with Cancel. Nothing is written, and any dataset changes stay unsaved.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        private void dgvLots_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Reads the value after the grid has committed the edit, so it pairs with the value
            // captured in dgvLots_CellBeginEdit.
            m_ValueAfterCellChange = dgvLots[e.ColumnIndex, e.RowIndex].Value;

            UpdateDataAfterCellChange(dgvLots.Columns[e.ColumnIndex].Name);
        }

        private void dgvLots_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // Cancels the edit of any row that does not belong to the lot in m_iEarliestLotID. The
            // before value and row are captured only for edits allowed to go ahead.
            if (m_iEarliestLotID != int.MinValue &&
                Convert.ToInt32(dgvLots.Rows[e.RowIndex].Cells["ID"].Value) != m_iEarliestLotID)
            {
                // Only the earliest (first) received lot should be able to be changed        
                e.Cancel = true;
                return;
            }

            m_ValueBeforeCellChange = dgvLots[e.ColumnIndex, e.RowIndex].Value;
            m_CurrentEditRow = dgvLots.Rows[e.RowIndex];            
        }

        /// <summary>
        /// Both branches stamp the modifying user. A Received Qty edit first adds its difference to
        /// the purchase-order changes.
        /// </summary>
        private void UpdateDataAfterCellChange(string ColName)
        {
            if (ColName == "ReceivedQty")
            {
                UpdateReceivedQty();
                UpdateLastModifiedUserIDOnChange();
            }
            else
            {
                UpdateLastModifiedUserIDOnChange();
            }
        }

        private void UpdateLastModifiedUserIDOnChange()
        {
            // Acts on CurrentRow, the row holding the edited cell, and writes straight into the
            // bound DataRow so the user ID is saved with the dataset.
            if (dgvLots.CurrentRow != null
            && m_ValueBeforeCellChange != m_ValueAfterCellChange)
            {
                DataRowView drView = dgvLots.CurrentRow.DataBoundItem as DataRowView; 
                if (drView != null)            
                {
                    drView["LastModifiedUserID"] = m_oDataAccess.User.UserID;  
                }            
            }
        }

        /// <summary>
        /// Adds new minus old to the running total for the edited row's purchase order. A value
        /// that fails conversion shows a message and counts as 0, and the difference is still
        /// recorded.
        /// </summary>
        private void UpdateReceivedQty()
        {
            double dOldQty = 0.0, dNewQty = 0.0, dDifference = 0.0;
            int PurchaseOrderID = 0;

            try
            {
                dOldQty = (double)(Convert.ToDouble(m_ValueBeforeCellChange));
                dNewQty = (double)(Convert.ToDouble(m_ValueAfterCellChange));
            }
            catch
            {
                MessageBox.Show("Enter a numeric value for received qty.", this.Text, MessageBoxButtons.OK);
            }

            dDifference = dNewQty - dOldQty;

            // PurchaseOrderID comes from a column hidden in Initialize, so rows of one order share
            // a single running total.
            PurchaseOrderID = (int)(m_CurrentEditRow.Cells["PurchaseOrderID"].Value);
            if (!this.m_oPurchaseOrderQtyChanges.ContainsKey(PurchaseOrderID))
                m_oPurchaseOrderQtyChanges.Add(PurchaseOrderID, 0);
             
            m_oPurchaseOrderQtyChanges[PurchaseOrderID] += dDifference;                         
        }

        /// <summary>
        /// Handling DataError replaces the grid's default error dialog with this message when typed
        /// text cannot be stored in the cell's column type.
        /// </summary>
        private void dgvLots_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            MessageBox.Show("Please enter a valid numeric amount.", this.Text, MessageBoxButtons.OK);
        }

        /// <summary>
        /// Runs for each cell as it is painted. Cells of the editable lot are unlocked and turned
        /// white. Cells of other rows with Status 3 are locked and grayed, and all remaining cells
        /// keep their column settings. A null Status counts as 0.
        /// </summary>
        private void dgvLots_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            int Status = 0;
            if (dgvLots.Rows[e.RowIndex].Cells["Status"].Value != DBNull.Value)
                Status = Convert.ToInt32(dgvLots.Rows[e.RowIndex].Cells["Status"].Value);

            DataGridViewCell cell;
            if (m_iEarliestLotID != int.MinValue &&
                Convert.ToInt32(dgvLots.Rows[e.RowIndex].Cells["ID"].Value) == m_iEarliestLotID)
            {
                // Only the earliest (first) received lot should be able to be changed     
                cell = dgvLots.Rows[e.RowIndex].Cells[e.ColumnIndex];
                cell.ReadOnly = false;
                cell.Style.BackColor = Color.White;
            }
            else
            {
                if (Status == 3)
                {
                    // Lock and gray out the cells of rows with this status
                    cell = dgvLots.Rows[e.RowIndex].Cells[e.ColumnIndex];
                    cell.ReadOnly = true;
                    cell.Style.BackColor = SystemColors.ButtonFace;
                }
            }
        }

        /// <summary>
        /// The filter changes only the grid's view. Validation and saving still work on the full
        /// table.
        /// </summary>
        private void tscboLocations_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (this.tscboLocations.ComboBox.SelectedValue != null)
            {
                string sLocationID = this.tscboLocations.ComboBox.SelectedValue.ToString();
                // For example, picking a location puts "BranchID = '<that id>'" in the view
                // filter, and "<All>" clears it.
                if (sLocationID != Guid.Empty.ToString())
                    m_dsLotData.Tables["PurchaseLots"].DefaultView.RowFilter = "BranchID = '" + sLocationID + "'";
                else
                    m_dsLotData.Tables["PurchaseLots"].DefaultView.RowFilter = String.Empty;
            }
        }

        /// <summary>
        /// Unlike Accept, this keeps the form open. It reloads the lots from the database, rebinds
        /// the grid to the existing columns and returns the current cell to the same row index.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            if (Save())
            {
                // Index 0 is used when no row is current.
                int iRowIndex = 0;
                if (this.dgvLots.CurrentRow != null)
                    iRowIndex = this.dgvLots.CurrentRow.Index;

                m_dsLotData = m_oDataAccess.GetPurchaseLotsByItem(m_oItem.ItemID);
                dgvLots.DataSource = m_dsLotData.Tables["PurchaseLots"];

                if (dgvLots.Rows[iRowIndex].Cells.Count > 0)
                    dgvLots.CurrentCell = dgvLots.Rows[iRowIndex].Cells[0];

                // The saved differences are already applied to their purchase orders, so the
                // totals start again from zero.
                m_oPurchaseOrderQtyChanges = new Dictionary<int, double>();
            }
        }

        #endregion

        #region Properties
        #endregion

        #region Windows Form Designer generated code
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// InitializeComponent never assigns components, so it stays null here, and
			// base.Dispose releases the child controls.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPurchaseLotsEdit));
            this.panelBottom = new System.Windows.Forms.Panel();
            this.btnSave = new System.Windows.Forms.Button();
            this.lblMessage1 = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnAccept = new System.Windows.Forms.Button();
            this.panelDataGrid = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.dgvLots = new System.Windows.Forms.DataGridView();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tslblLocation = new System.Windows.Forms.ToolStripLabel();
            this.tscboLocations = new System.Windows.Forms.ToolStripComboBox();
            this.panelBottom.SuspendLayout();
            this.panelDataGrid.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLots)).BeginInit();
            this.pnlTop.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelBottom
            // 
            this.panelBottom.Controls.Add(this.btnSave);
            this.panelBottom.Controls.Add(this.lblMessage1);
            this.panelBottom.Controls.Add(this.btnCancel);
            this.panelBottom.Controls.Add(this.btnAccept);
            this.panelBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panelBottom.Location = new System.Drawing.Point(0, 387);
            this.panelBottom.Name = "panelBottom";
            this.panelBottom.Size = new System.Drawing.Size(1307, 30);
            this.panelBottom.TabIndex = 1;
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(1099, 4);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(64, 24);
            this.btnSave.TabIndex = 2;
            this.btnSave.Text = "&Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblMessage1
            // 
            this.lblMessage1.Location = new System.Drawing.Point(4, 3);
            this.lblMessage1.Name = "lblMessage1";
            this.lblMessage1.Size = new System.Drawing.Size(256, 16);
            this.lblMessage1.TabIndex = 0;
            this.lblMessage1.Text = "Note: Rows display in reverse chronological order";
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(1238, 4);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(64, 24);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnAccept
            // 
            this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAccept.Location = new System.Drawing.Point(1169, 4);
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Size = new System.Drawing.Size(64, 24);
            this.btnAccept.TabIndex = 0;
            this.btnAccept.Text = "&Accept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // panelDataGrid
            // 
            this.panelDataGrid.Controls.Add(this.panel1);
            this.panelDataGrid.Controls.Add(this.pnlTop);
            this.panelDataGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelDataGrid.Location = new System.Drawing.Point(0, 0);
            this.panelDataGrid.Name = "panelDataGrid";
            this.panelDataGrid.Size = new System.Drawing.Size(1307, 387);
            this.panelDataGrid.TabIndex = 3;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.dgvLots);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 27);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(1307, 360);
            this.panel1.TabIndex = 3;
            // 
            // dgvLots
            // 
            this.dgvLots.AllowUserToAddRows = false;
            this.dgvLots.AllowUserToDeleteRows = false;
            this.dgvLots.AllowUserToResizeRows = false;
            this.dgvLots.BackgroundColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvLots.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvLots.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvLots.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvLots.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvLots.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvLots.Location = new System.Drawing.Point(0, 0);
            this.dgvLots.Name = "dgvLots";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvLots.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvLots.RowHeadersVisible = false;
            this.dgvLots.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvLots.Size = new System.Drawing.Size(1307, 360);
            this.dgvLots.TabIndex = 2;
            this.dgvLots.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvLots_CellBeginEdit);
            this.dgvLots.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLots_CellEndEdit);
            this.dgvLots.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvLots_CellFormatting);
            this.dgvLots.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvLots_DataError);
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.toolStrip1);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(1307, 27);
            this.pnlTop.TabIndex = 2;
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslblLocation,
            this.tscboLocations});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(1307, 25);
            this.toolStrip1.TabIndex = 0;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tslblLocation
            // 
            this.tslblLocation.Name = "tslblLocation";
            this.tslblLocation.Size = new System.Drawing.Size(56, 22);
            this.tslblLocation.Text = "Location:";
            // 
            // tscboLocations
            // 
            this.tscboLocations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscboLocations.Name = "tscboLocations";
            this.tscboLocations.Size = new System.Drawing.Size(121, 25);
            // 
            // FormPurchaseLotsEdit
            // 
            this.AcceptButton = this.btnAccept;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1307, 417);
            this.Controls.Add(this.panelDataGrid);
            this.Controls.Add(this.panelBottom);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(822, 329);
            this.Name = "FormPurchaseLotsEdit";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Purchased/Manufactured Lots";
            this.panelBottom.ResumeLayout(false);
            this.panelDataGrid.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvLots)).EndInit();
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);

        }
		#endregion

    }
}
