/*
 * Shows one purchase order and its purchased-part lines for barcode receiving, and lets the user
 * receive a line by its number or close the order with variances. A host calls Initialize first,
 * then SetDetails with an order; UpdateDetails fills the labels and rebuilds the list, merging
 * consecutive rows that share a PurchasedPartsGroupsID into one numbered line.
 * SetDetailsPartNumber maps a scanned line number to a list item, opens FormEditPurchasedPart and
 * posts the receipt through the data access object. ClosePurchaseOrderWithVariance records a
 * variance per group, marks the order Received and clears the current order, and the button
 * handler then raises ClosePOWithVariance.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.Properties;


namespace ZALDETIA.SchedulerNET.BarCoding
{
    public partial class SpecialOrderPartDetailsByLI : UserControl
    {
        /// <summary>
        /// Data Access Method
        /// </summary>
        private BaseDataAccess m_oDA;


        /// <summary>
        /// schedular config
        /// </summary>
        private SchedulerConfiguration m_oConfig;

        /// <summary>
        /// Incremented by UpdateCounter and capped there at 10.
        /// </summary>
        int undoCounter = 0;
        clsApplicationObject m_oAppObject = null;
        /// <summary>
        /// Set after each confirmed receipt from the edit form's PurchaseOrderOutstandingChanged
        /// flag; when true the order is marked outstanding in the database.
        /// </summary>
        bool m_bStatusChanged = false;

        /// <summary>
        /// Current order; set by SetDetails and cleared to null once the order has been closed with
        /// variances.
        /// </summary>
        private PurchaseOrderInfo m_oPurchaseOrder;
        /// <summary>
        /// Created in Initialize, so ClearHistory must not be called before Initialize.
        /// </summary>
        Stack histories;
        /// <summary>
        /// Variance reasons loaded once on the first close and reused for later closes.
        /// </summary>
        System.Data.DataTable m_oVarianceReasons = null;

        /// <summary>
        /// Constructor
        /// </summary>
        public SpecialOrderPartDetailsByLI()
        {
            InitializeComponent();
        }

        public event OnGrabFocusHandler GrabFocus;
        public event OnClosePOHandler ClosePOWithVariance;


        #region "Windows Forms Desinger"

        /// <summary>
        /// Disposes the designer component container, if one was created, before the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Initialize User control
        /// </summary>
        /// <param name="da">Data Access Object</param>
        public void Initialize(BaseDataAccess da, SchedulerConfiguration config, clsApplicationObject clsAppObject)
        {
            // Must run before any other public method, since those read the data access object,
            // configuration and application object stored here.
            m_oDA = da;
            m_oConfig = config;
            m_oAppObject = clsAppObject;

            histories = new Stack();
            // The Close PO button is shown only when the configuration allows adding variances on
            // scan; it stays disabled until an order is displayed.
            btnClosePO.Visible = m_oConfig.AddPOVarianceOnScan;
        }

        /// <summary>
        /// Hide the Details
        /// </summary>
        public void HideShowDetails(bool Visible)
        {
            // Hides or shows only the group box holding every label and the list, not the control
            // itself.
            groupBox1.Visible = Visible;

            this.Refresh();
        }

        #region "Clear History"

        private void UpdateCounter()
        {
            // Counter grows by one per call and stops at 10.
            if (undoCounter < 10)
            {
                undoCounter++;
            }
        }
        #endregion

        public void ClearHistory()
        {
            histories.Clear();
        }

        /// <summary>
        /// sets details
        /// </summary>
        /// <param name="po"></param>
        public void SetDetails(PurchaseOrderInfo po)
        {
            //Save Purchase Order details for updation later
            m_oPurchaseOrder = po;

            // Redraws labels and the list from the stored order, so the list items' Tag objects
            // come from this order's PurchasedParts.
            UpdateDetails();
        }


        /// <summary>
        /// sets details by purchased group id (purchased part line no)
        /// </summary>
        /// <param name="PartNumber"></param>

        public string SetDetailsPartNumber(string PartNumber)
        {

            // Empty string means success, a cancelled dialog, or a line with nothing left to
            // receive; any other text is a message for the user.
            string retVal=string.Empty;

            int PPGID = -1;
            try
            {
                // A non-numeric entry throws here and leaves PPGID at -1, which falls into the
                // "not found" branch below.
                PPGID = System.Convert.ToInt32(PartNumber);// convert through try catch
                // Scanned line numbers start at 1 but list indexes start at 0, so "3" selects item
                // 2; an entry of "0" becomes -1 and is reported as not found.
                PPGID = PPGID-1;// this is to make it line starting with 0; since purchasepart line starts at 1
            }
            catch
            {
            }
            // Receiving goes ahead only for an existing line whose status and pending new status
            // are neither Cancelled nor Received; otherwise the else-if chain below picks the
            // message.
            if (lvPurchasedParts.Items.Count > PPGID && PPGID != -1 && (((PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag).Status != PurchasedPartStatusEnum.Cancelled) && (((PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag).Status != PurchasedPartStatusEnum.Received) && (((PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag).NewStatus != PurchasedPartStatusEnum.Received))
            {
                // This Tag is the first part row of the group, holding group totals and merged
                // status after FillListViewItem.
                PurchasedPartInfo partInfo = (PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag;
                // With Quantity 10 and ReceivedQuantity 10 nothing is outstanding, so no dialog
                // opens and an empty string is returned.
                if ((partInfo.Quantity - partInfo.ReceivedQuantity) > 0)
                {
                    using (FormEditPurchasedPart frmEditPP = new FormEditPurchasedPart(m_oDA, m_oConfig, partInfo, true, m_oAppObject,m_oPurchaseOrder))
                    {
                        // Only an OK result updates the list and the database; a cancelled dialog
                        // changes nothing.
                        if (frmEditPP.ShowDialog(this) == DialogResult.OK)
                        {
                            // update list
                            UpdateListViewItem(partInfo,(System.Convert.ToInt32(PartNumber)));

                            // now proceed to receiving
                            retVal = string.Empty;
                           

                            // Read from the form before the receipt is posted, then used after it
                            // to decide whether to mark the order outstanding.
                            if (frmEditPP.PurchaseOrderOutstandingChanged)
                                m_bStatusChanged = true;
                            else
                                m_bStatusChanged = false;

                            // Posts the receiving quantity entered in the form to the whole group
                            // at the chosen sub-location and keeps the status returned by the data
                            // access layer.
                            partInfo.Status = m_oDA.ReceivePurchasedPartGroup(partInfo.PurchasedPartsGroupsID, partInfo.ReceivingQuantity, partInfo.Status, partInfo.PurchaseOrderID, m_oPurchaseOrder.BranchID,frmEditPP.SubLocationID);

                            if (m_bStatusChanged)
                                m_oDA.MarkPurchaseOrderAsOutstanding(partInfo.PurchaseOrderID);
                        }
                    }
                }
             
            }
            else if(PPGID == -1 || PPGID >=lvPurchasedParts.Items.Count)
            {
                // Reached for an unparsable number, zero, or a number past the last line.
                return("Purchased Part Line #" + PartNumber + " not found");  
            }
            else if (m_oPurchaseOrder.Status == PurchasedPartStatusEnum.Received)
            {
                // Checked before the line-level cancelled and received cases, so a closed order
                // reports this message first.
                return ("PO is already closed");
            }
            else if (PPGID < lvPurchasedParts.Items.Count && ((PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag).Status == PurchasedPartStatusEnum.Cancelled)
            {
                // Reached when a line that exists is cancelled.
                return ("Purchased Part Line #" + PartNumber + " is cancelled");
            }
            else if (PPGID < lvPurchasedParts.Items.Count)
            {if (((PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag).Status == PurchasedPartStatusEnum.Received || ((PurchasedPartInfo)lvPurchasedParts.Items[PPGID].Tag).NewStatus == PurchasedPartStatusEnum.Received)
                {
                    // Covers both an already received line and one whose pending new status is
                    // Received.
                    return ("Purchased Part Line #" + PartNumber + " has been received");
                }
            }

            return retVal;
        }

        #region "Update Details"

        /// <summary>
        /// Updates the view with passed poso, Hide the details panel if no details and enable Close PO buttonso that variances can be added
        /// </summary>
        private void UpdateDetails( )
        {
            // Cancelled orders are treated like no order: the panel is hidden, labels cleared and
            // the close button disabled.
            if (m_oPurchaseOrder != null && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Cancelled)
            {
                HideShowDetails(true);

                //Populate the view with po details
                SetPurchaseOrderDetails();

                //Enable close PO button. PO cannot be closed if no po
                btnClosePO.Enabled = true;
            }
            else
            {          
                //Hide the detailed panel
                HideShowDetails(false);

                // Closing requires a displayed order, so the button is disabled whenever there is
                // none.
                btnClosePO.Enabled = false;
                ClearPurchaseOrderDetails();
            }

            //Common for all scenario. Clear and update the list view 
            SetPurchasedPartsListView();
        }
        #endregion

        #region "Set attributes"

        /// <summary>
        /// sets purchase order details
        /// </summary>
        private void SetPurchaseOrderDetails()
        {
            lblPurchaseOrderNumber.Text = m_oPurchaseOrder.PurchaseOrderNumber;
            lblPurchaseDate.Text = m_oPurchaseOrder.PurchaseDate.ToShortDateString();
            lblVendorName.Text = m_oPurchaseOrder.VendorName;
            lblBranchName.Text = m_oPurchaseOrder.BranchName;
            lblBranchAddress1.Text = m_oPurchaseOrder.BranchAddress1;
            lblBranchAddress2.Text = m_oPurchaseOrder.BranchAddress2;
            lblBranchCity.Text = m_oPurchaseOrder.BranchCity;
            lblBranchState.Text = m_oPurchaseOrder.BranchState;
            lblBranchZipCode.Text = m_oPurchaseOrder.BranchZipCode;
            // A Received order is shown to the user as "Closed"; every other status shows its enum
            // name.
            if (m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Received)
                lblStatus.Text = m_oPurchaseOrder.Status.ToString();
            else
                lblStatus.Text = "Closed";
        }

        /// <summary>
        /// Set List View
        /// </summary>
        private void SetPurchasedPartsListView()
        {

            // Cleared in every case, so a null order leaves an empty list.
            lvPurchasedParts.Items.Clear();
            if (m_oPurchaseOrder != null && m_oPurchaseOrder.PurchasedParts != null)
            {
                double totRcvQty = 0;
                // Starting at 0 makes the first row start a new line unless its group id is 0.
                int LastPPGID = 0;
                for (int i = 0; i < m_oPurchaseOrder.PurchasedParts.Count; i++)
                {
                    PurchasedPartInfo pp = m_oPurchaseOrder.PurchasedParts[i];

                    ListViewItem item = new ListViewItem();
                    // Called for every row; when the group id matches the previous row,
                    // FillListViewItem adds the row's quantities to the last list item and this
                    // new item is dropped.
                    FillListViewItem(item, pp, LastPPGID);
                    // Merging relies on rows of one group being adjacent in PurchasedParts; the
                    // same group appearing later starts a new line.
                    if (pp.PurchasedPartsGroupsID != LastPPGID)
                        lvPurchasedParts.Items.Add(item);

                    totRcvQty += (pp.Quantity - pp.ReceivedQuantity);
                    LastPPGID = m_oPurchaseOrder.PurchasedParts[i].PurchasedPartsGroupsID;
                }
            }
        }


        /// <summary>
        /// Update List View Item
        /// </summary>
        /// <param name="pp"></param>
        /// <param name="lvIndex"></param>
        private void UpdateListViewItem(PurchasedPartInfo pp, int lvIndex)
        {
            // lvIndex is the 1-based line number, and sub-item 5 is the Received column; it shows
            // already received plus now receiving, e.g. 4 + 2 with UoM "EA" gives "6 EA".
            lvPurchasedParts.Items[lvIndex-1].SubItems[5].Text = Convert.ToString(pp.ReceivedQuantity + pp.ReceivingQuantity) + " " +
                    pp.PurchaseUoM;
        }
        /// <summary>
        /// Fills the item of listview with partsinfo
        /// </summary>
        /// <param name="item"></param>
        /// <param name="pp"></param>
        /// <param name="LastPPGID"></param>
        private void FillListViewItem(ListViewItem item, PurchasedPartInfo pp, int LastPPGID)
        {
            // Column order built below: line number, part code, vendor part, description, total
            // quantity, received, then WO#, SO# and client for special orders.
            item.SubItems.Clear();

            int lvIndex = 0;
            // Index of the last item already added, or -1 when the list is empty.
            lvIndex = lvPurchasedParts.Items.Count - 1;
            if (pp.PurchasedPartsGroupsID != LastPPGID)
            {
                // Line numbers count from 1 and follow the previous line's number.
                if (lvIndex == -1)
                    item.Text = "1";
                else
                    item.Text = Convert.ToString(Convert.ToInt32(lvPurchasedParts.Items[lvIndex].SubItems[0].Text) + 1);

                // Stock parts show their item master code; special-order parts show their part
                // code.
                if (pp.IsStock == true)
                    item.SubItems.Add(pp.ItemMasterCode);
                else
                    item.SubItems.Add(pp.PartCode);

                item.SubItems.Add(pp.VendorPartNumber);
                item.SubItems.Add(pp.Description);
                item.SubItems.Add(pp.Quantity.ToString() + " " +
                    pp.PurchaseUoM);
                item.SubItems.Add(pp.ReceivedQuantity.ToString() + " " +
                    pp.PurchaseUoM);
                if (pp.IsStock == false)
                {
                    // Looked up per special-order line from the part's order number and part
                    // sequence id.
                    var PoInfoForSOList = m_oDA.GetPOInfoForSpecialOrder(pp.PurchaseOrderNumber, pp.PartSequenceID);
                    // The three values fill the WO#, SO# and client columns only when exactly
                    // three are returned; otherwise those columns stay empty.
                    if (PoInfoForSOList != null && PoInfoForSOList.Count == 3)
                    {
                        for (int i = 0; i < PoInfoForSOList.Count; i++)
                        {
                            item.SubItems.Add(PoInfoForSOList[i].ToString());
                        }
                    }
                }
                // The Tag holds this part object itself, and the merge branch below overwrites its
                // Quantity, ReceivedQuantity and Status with group totals, which also changes the
                // entry in the order's PurchasedParts.
                item.Tag = pp;
            }
            else
            {
                // The quantity cell reads "number UoM"; the text before the first space is parsed,
                // so "4 EA" plus a row quantity of 2 becomes "6 EA".
                string qty = Convert.ToString(lvPurchasedParts.Items[lvIndex].SubItems[4].Text);
                double total = ((Convert.ToDouble(qty.Remove(qty.IndexOf(" "))))
                    + pp.Quantity);
                lvPurchasedParts.Items[lvIndex].SubItems[4].Text =
                    total.ToString() + " " + pp.PurchaseUoM.ToString();
                ((PurchasedPartInfo)lvPurchasedParts.Items[lvIndex].Tag).Quantity
                    = total;

                string recievedqty = Convert.ToString(lvPurchasedParts.Items[lvIndex].SubItems[5].Text);
                // Same parse-and-add for the received column, whose total is also written back to
                // the group's first part object.
                total = ((Convert.ToDouble(recievedqty.Remove(recievedqty.IndexOf(" ")))) + pp.ReceivedQuantity);
                
                lvPurchasedParts.Items[lvIndex].SubItems[5].Text =
                    total.ToString() + " " + pp.PurchaseUoM.ToString();
                ((PurchasedPartInfo)lvPurchasedParts.Items[lvIndex].Tag).ReceivedQuantity
                    = total;

                PurchasedPartInfo pInfo = ((PurchasedPartInfo)lvPurchasedParts.Items[lvIndex].Tag);

                // Group status is merged by priority: any Outstanding row wins, then Back_Ordered,
                // then CreditRequested; only when none apply does the group become Received.
                if (pInfo.Status == PurchasedPartStatusEnum.Outstanding || pp.Status == PurchasedPartStatusEnum.Outstanding)
                {
                    pInfo.Status = PurchasedPartStatusEnum.Outstanding;
                }
                else if (pInfo.Status == PurchasedPartStatusEnum.Back_Ordered || pp.Status == PurchasedPartStatusEnum.Back_Ordered)
                {
                    pInfo.Status = PurchasedPartStatusEnum.Back_Ordered;
                }
                else if (pInfo.Status == PurchasedPartStatusEnum.CreditRequested || pp.Status == PurchasedPartStatusEnum.CreditRequested)
                {
                    pInfo.Status = PurchasedPartStatusEnum.CreditRequested;
                }
                else
                {
                    pInfo.Status = PurchasedPartStatusEnum.Received;

                }
            }
        }
        /// <summary>
        /// Clears the purchase order details
        /// </summary>
        private void ClearPurchaseOrderDetails()
        {
            // Blanks every order label, including the status.
            lblPurchaseOrderNumber.Text = string.Empty;
            lblPurchaseDate.Text = string.Empty;
            lblVendorName.Text = string.Empty;
            lblBranchName.Text = string.Empty;
            lblBranchAddress1.Text = string.Empty;
            lblBranchAddress2.Text = string.Empty;
            lblBranchCity.Text = string.Empty;
            lblBranchState.Text = string.Empty;
            lblBranchZipCode.Text = string.Empty;
            lblStatus.Text = string.Empty ;
        }

        #endregion

        #region "Add PO Variance"

        public void ClosePurchaseOrderWithVariance()
        {
            // Does nothing unless variances on scan are enabled and an order is loaded.
            if (m_oConfig.AddPOVarianceOnScan && m_oPurchaseOrder != null)
            {
                List<int> receivedGroupsWithVarianceAdded = new List<int>();

                // Variances are stamped with the user name and the current local time.
                string addedBy = m_oAppObject.User.UserName + " - " + System.DateTime.Now.ToString();

                if (m_oVarianceReasons == null)
                    m_oVarianceReasons = m_oDA.GetAllVarianceReasons();

                foreach (PurchasedPartInfo pp in m_oPurchaseOrder.PurchasedParts)
                {
                    // Only the first row of each group is examined; after the list is filled it
                    // carries the group's totals.
                    if (!receivedGroupsWithVarianceAdded.Contains(pp.PurchasedPartsGroupsID))
                    {
                        //If nothing is received for the item
                        if (pp.ReceivingQuantity + pp.ReceivedQuantity <= 0)
                        {
                            //Add variance for unreceived item
                            m_oDA.AddPurchasedPartsGroupsVariance(pp.PurchasedPartsGroupsID, m_oConfig.DefaultScanUnReceivedVarianceReasonID, addedBy);
                        }
                        //If the incoming quantity is less than the ordered quantity
                        else if (pp.ReceivingQuantity + pp.ReceivedQuantity < pp.Quantity)
                        {
                            //Add under recevied Variance
                            if (m_oConfig.DefaultScanUnderReceivedVarianceReasonID != 0)
                            {
                                // Ordered 10 with 8 received plus receiving adds the
                                // under-received reason, but only if its id is non-zero and
                                // present in the cached reasons table.
                                if (m_oVarianceReasons.Select("VarianceTypeID = '" + m_oConfig.DefaultScanUnderReceivedVarianceReasonID.ToString() + "'").Length != 0)
                                    m_oDA.AddPurchasedPartsGroupsVariance(pp.PurchasedPartsGroupsID, m_oConfig.DefaultScanUnderReceivedVarianceReasonID, addedBy);
                            }
                        }
                        //If the incoming quantity is greater than the ordered quantity
                        else if (pp.ReceivingQuantity + pp.ReceivedQuantity > pp.Quantity)
                        {
                            //Add Over Received Variance
                            m_oDA.AddPurchasedPartsGroupsVariance(pp.PurchasedPartsGroupsID, m_oConfig.DefaultScanOverReceivedVarianceReasonID, addedBy);
                        }
                        //In the base case: If the incoming quantity = the ordered quantity, do nothing
                    }
                    // Added after every row, so later rows of a group already handled are skipped.
                    receivedGroupsWithVarianceAdded.Add(pp.PurchasedPartsGroupsID);
                }

                // The order is marked Received in the database even when no variance was added.
                m_oDA.UpdatePurchaseOrderStatus(m_oPurchaseOrder.PurchaseOrderID, PurchasedPartStatusEnum.Received);
                
                if (m_oDA.SchedulerConfiguration.ErrorBeep)
                {
                    // When beeps are enabled in the configuration, the Ok sound plays after a
                    // close.
                    Scanning.MessageBeep(Resources.Ok);
                }

                // Set locally so the redraw below shows the order as "Closed".
                m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Received;
                UpdateDetails();
                // Cleared after the redraw, so the closed order stays on screen but cannot be
                // received or closed again.
                m_oPurchaseOrder = null;
                // Disabled again because UpdateDetails re-enabled it for the still-displayed
                // order.
                btnClosePO.Enabled = false;
            }                            
        }

        #endregion
        #region "Events"
        private void lvPurchasedParts_Leave(object sender, EventArgs e)
        {
            // Lets the host take focus back, such as to its scan input, when the list loses focus.
            if (GrabFocus != null)
                GrabFocus();
        }

        private void btnClosePO_Click(object sender, EventArgs e)
        {
            // Closing runs first so the host, when notified below, sees the order already marked
            // Received.
            ClosePurchaseOrderWithVariance();

            //Raise the event to rescan PO since tthe PO status is changed
            if (ClosePOWithVariance != null)
            {
                ClosePOWithVariance();
            }
        }



        #endregion

        /// <summary>
        /// Empty handlers wired by the designer; they take no action.
        /// </summary>
        private void lblBranchZipCode_Click(object sender, EventArgs e)
        {

        }

        private void lblVendorName_Click(object sender, EventArgs e)
        {

        }

        private void groupBox1_Enter(object sender, EventArgs e)
        {

        }

        private void lvPurchasedParts_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
    }
}
