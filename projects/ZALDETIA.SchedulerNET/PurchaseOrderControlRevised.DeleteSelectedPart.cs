using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControlRevised : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Deletes this selected item based off of a few conditions.
        /// - New Items since now they get split into each line item, I need to determine if this item is a new one or not.
        /// - Part Item, the same item can be used in different locations within the purchase order.
        /// Another not is that once you have deleted the part from the group, you must reorder the groups each to have its own unique number
        /// </summary>
        private void DeleteSelectedPart()
        {
            try
            {
                // we look at the tag of the first selected row because we do not have a select column, so we just get the first selected
                TormeVex.Purchasing.PurchasedPartsGroup oPPG = GetSelectedPartGroup();

                if (oPPG != null)
                {
                    // Starts at -1 so that after the first ItemMaster group is counted it becomes
                    // 0; it then holds the position of the current ItemMaster group within
                    // m_aInventoryItems, which has one entry per ItemMaster group in the same
                    // order.
                    int variancePartCount = -1;  //this count is to match the variance list to the item master list.
                    
                    // The index is moved back after each RemoveAt, so every group in the list is
                    // still visited once even as the list shrinks beneath the loop.
                    for (int index = 0; index < m_oPurchaseOrder.PurchasedPartsGroups.Count; index++)
                    {
                        TormeVex.Purchasing.PurchasedPartsGroup oTempPPG = m_oPurchaseOrder.PurchasedPartsGroups[index];

                        if (oTempPPG.Type == TormeVex.Purchasing.PurchaseOrderType.ItemMaster)
                        {
                            // Counted before any removal test so that the inventory index lines up
                            // with this group even when it is the one being removed.
                            variancePartCount++;
                        }

                        // since we are checking for each row and removing all duplicates with the same values
                        // we have to make sure this list does not get messed up on the inventory popup.
                        if (m_alPartsWithVendorDescAndCost.Contains(oPPG))
                        {
                            // This removes the selected group itself, not the one in the loop, so
                            // it only takes effect on the first pass; the rest of the passes find
                            // nothing.
                            m_alPartsWithVendorDescAndCost.Remove(oPPG);
                        }
                        
                        // this is an integration PPG
                        if (!oTempPPG.IsNew && oTempPPG.PurchasedPartsGroupID != 0 )
                        {
                            // Groups that already have a stored ID are only flagged rather than
                            // removed, so they stay in the list and can be deleted and
                            // reintegrated on save; only that exact ID is matched.
                            if (oTempPPG.PurchasedPartsGroupID == oPPG.PurchasedPartsGroupID)
                            {
                                oTempPPG.Reintegrate = true;
                                oTempPPG.ToBeDeleted = true;
                            }
                        }
                        // this is a new or existing non-integrated PPG 
                        else
                        {
                            // Groups without a stored ID are matched by part code, trimmed
                            // description and grouping key, so every duplicate line of the same
                            // part is removed together.
                            if ((oTempPPG.PartCode == oPPG.PartCode) &&
                                (oTempPPG.Description.Trim() == oPPG.Description.Trim()) &&
                                (oTempPPG.GroupingKey == oPPG.GroupingKey))
                            {
                                // For ItemMaster groups the part order must match too, because the
                                // same part can appear on several ItemMaster lines and only the
                                // selected one should go; other group types drop every match.
                                if ((oTempPPG.Type != TormeVex.Purchasing.PurchaseOrderType.ItemMaster) ||
                                    (oTempPPG.Type == TormeVex.Purchasing.PurchaseOrderType.ItemMaster && oTempPPG.PartOrder == oPPG.PartOrder))
                                {
                                    m_oPurchaseOrder.PurchasedPartsGroups.RemoveAt(index);
                                    // remove the inventory item as well
                                    if (m_aInventoryItems != null && oTempPPG.Type == TormeVex.Purchasing.PurchaseOrderType.ItemMaster)
                                    {
                                        // The inventory list is kept parallel to the ItemMaster
                                        // groups, so the matching entry is removed, and the
                                        // counter is moved back so the next ItemMaster group maps
                                        // to the same slot.
                                        m_aInventoryItems.RemoveAt(variancePartCount);
                                        variancePartCount--;
                                    }
                                    // minus one because it has been removed from the list
                                    index--;
                                } 
                            }
                        }
                    }
                    
                    // since we have removed any items, we need to reorder the groups to not have any gaps.                    
                    ReorderDeletedPurchasedPart();
                    // Part orders are renumbered from 1 with no gaps after deletion, so the grid
                    // and the line numbers used by variance entries stay in step with list
                    // position.
                    for (int index = 1; index <= m_oPurchaseOrder.PurchasedPartsGroups.Count; index++)
                    {
                        m_oPurchaseOrder.PurchasedPartsGroups[(index - 1)].PartOrder = index;
                    }

                    PopulatePurchasedPartsGroupsToGrid();
                    ResetPurchasedPartStatus();
                    CalculateTotalPartCost();
                }

                // The landed-cost and discount grids are refreshed even when nothing was selected,
                // so they never show stale data after a delete attempt.
                if (m_oDA.SchedulerConfiguration.LandedCosts)
                {
                    landedCostControl1.RefreshGrid();
                }

                if (m_oDA.SchedulerConfiguration.VendorDiscounts)
                {
                    discountControl1.RefreshGrid();
                }

                dgvParts.Refresh();
                // Rebuilding the grid resets the column layout, so units of measure and editable
                // or hidden columns are applied again after the refresh.
                GetUnitsOfMeasure();
                GetPartsEditableAndHiddenFieldIndices();
                SetPartsEditableAndHiddenFieldsProperties();
            }
            catch (Exception oException)
            {
                // Any failure during the delete is shown to the user instead of being thrown out
                // of the UI event.
                ZALDETIA.Errorhandler.ErrorHandler oEH;
                oEH = new ZALDETIA.Errorhandler.ErrorHandler(oException);
                oEH.ShowDialog();
                oEH.Dispose();
            }
        }


        /// <summary>
        /// Set the Status
        /// The status may not be open if there is one inprogress status or all items are being closed
        /// </summary>
        private void ResetPurchasedPartStatus()
        {
            // these assume no deleted items.  must count if the items are being deleted to reset status.
            int numClosedStatus = 0;
            int numOpenStatus = 0;
            int totalItems = 0;
            int numApprovedStatus = 0;
            int numInProgressStatus = 0;
            int numVoidStatus = 0;

            foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                // Lines flagged for deletion still sit in the list, so they are skipped here to
                // keep them out of the status totals.
                if (!ppg.ToBeDeleted)
                {
                    totalItems++;

                    if (ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed)
                    {
                        numClosedStatus++;
                    }
                    else if (ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Open)
                    {
                        numOpenStatus++;
                    }
                    else if (ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Approved)
                    {
                        numApprovedStatus++;
                    }
                    else if (ppg.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.InProgress)
                    {
                        numInProgressStatus++;
                    }
                    else if (ppg.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.Void)
                    {
                        numVoidStatus++;
                    }
                }
            }

            // Set the order status based off of the part status
            if (numClosedStatus > 0 && numClosedStatus >= (totalItems - numVoidStatus))
            {
                this.SelectComboStatusEnumValue(CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed);
            }
            else if ((numClosedStatus >= 1 && (numApprovedStatus > 0 || numOpenStatus > 0)) || (numInProgressStatus > 0))
            {
                this.SelectComboStatusEnumValue(CommonLibrary.Scheduling.PurchasedPartStatusEnum.InProgress);
            }
            else if (numVoidStatus == totalItems)
            {
                this.SelectComboStatusEnumValue(CommonLibrary.Scheduling.PurchasedPartStatusEnum.Void);
            }
            else
            {
                this.SelectComboStatusEnumValue(CommonLibrary.Scheduling.PurchasedPartStatusEnum.Approved);
            }
        }

        /// <summary>
        /// Gets the PPG/Line Item .  This gets the first selected index in the grid.  
        /// We do not have a cell to tell us which row was selected.
        /// </summary>
        /// <returns>TormeVex.Purchasing.PurchasedPartsGroup</returns>
        private TormeVex.Purchasing.PurchasedPartsGroup GetSelectedPartGroup()
        {
            // Only the first selected row is used. Its Tag must hold the group object, or the cast
            // will throw.
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                return (TormeVex.Purchasing.PurchasedPartsGroup)dgvParts.SelectedRows[0].Tag;
            }

            return null;
        }


        /// <summary>
        /// Gets the PPG/LIne Item.  This is FOR MULTIPLE SELECTIONS.
        /// We do not have a cell to tell us which row was selected.
        /// </summary>
        /// <returns>List of integers of the grid row indexes</returns>
        private List<int> GetSelectedPartGroupIndexes()
        {
            // these are for multiselections
            if (dgvParts.SelectedRows == null)
            {
                // Returns an empty list rather than null, so callers can loop over the result
                // without a null check.
                return new List<int>();
            }

            List<int> rowIndexes = new List<int>();
            foreach (DataGridViewRow row in dgvParts.SelectedRows)
            {
                rowIndexes.Add(row.Index);
            }

            return rowIndexes;
        }


        private bool IsNewItem(TormeVex.Purchasing.PurchasedPartsGroup PurchasedPartGroup)
        {
            bool bIsNewItem = false;

            // An ItemMaster group counts as new while its status is Open or it has no stored ID
            // yet; other group types rely on their own IsNew flag.
            if (PurchasedPartGroup.Type == TormeVex.Purchasing.PurchaseOrderType.ItemMaster)
            {
                // determine if we need to insert this into the database or just update it.
                bIsNewItem = PurchasedPartGroup.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.Open || PurchasedPartGroup.PurchasedPartsGroupID == 0;
            }
            else
            {
                // INTEGRATION or temporary PPG
                bIsNewItem = PurchasedPartGroup.IsNew;
            }

            return bIsNewItem;
        }


        private bool LatestPurchaseLotForLineIsNew(int iPurchasedPartsGroupsID)
        {
            bool isNew = false;

            // The search runs from the end of the list, so the last lot added for the line decides
            // the result. The result is false when the line has no lot.
            for (int lotsIndex = m_oPurchaseOrder.PurchaseLots.Count - 1; lotsIndex >= 0; lotsIndex--)
            {
                if (m_oPurchaseOrder.PurchaseLots[lotsIndex].PurchasedPartsGroupsID == iPurchasedPartsGroupsID)
                {
                    isNew = m_oPurchaseOrder.PurchaseLots[lotsIndex].IsNew();

                    break;
                }
            }

            return isNew;
        }


        private void EditSelectedPart()
        {
            this.CheckStatusPO();

            CommonLibrary.Purchasing.PurchasedPartsGroup PPG = this.GetSelectedPartGroup();

            if (PPG != null)
            {
                // The flag is set before the Void check, and the early return for Void lines skips
                // the reset below, so it stays true afterwards.
                m_UpdatingDataGrid = true;

                // this will block any PO_Specials that should not be edited.
                if (PPG.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Void)
                {
                    return;
                }

                // PO_Special Items have no ItemMasterNumber so we will just pass in an empty list.
                InventoryManager.VendorPart VendorPartLocation = null;
                // The shipping address on the order takes priority over the branch chosen in the
                // combo box when the vendor part location is looked up. If neither is set, the
                // location stays null.
                if (m_oPurchaseOrder.ShippingAddressID != 0)
                {
                    VendorPartLocation = m_oDA.GetVendorPartLocation(PPG.ItemMasterID, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
                }
                else if (this.cboBranches.SelectedItem != null)
                {
                    VendorPartLocation = m_oDA.GetVendorPartLocation(PPG.ItemMasterID, ((CommonLibrary.Purchasing.POBranch)this.cboBranches.SelectedItem).BranchID, m_oPurchaseOrder.VendorID);
                }

                if (this.cboBranches.SelectedItem != null && this.cboVendors.SelectedItem != null)
                {
                    frmPurchasedPart frm = new frmPurchasedPart();
                    // The dialog opens read-only when a status is selected or the line is not
                    // ItemMaster. In other words, only ItemMaster lines with no status selected
                    // can be edited.
                    frm.Initialize(this.ParentForm.Icon, !this.IsSelectedStatusNone() || !(PPG.Type == CommonLibrary.Purchasing.PurchaseOrderType.ItemMaster), this.IsNewItem(PPG), this.dtpExpectedDate.Value, m_oPurchaseOrder, PPG, this.m_oAppObject, this.m_oDA, this, VendorPartLocation);
                    frm.WorkOrderNumberVisible = PPG.Type == CommonLibrary.Purchasing.PurchaseOrderType.ItemMaster;
                    frm.ShowDialog();
                    if (frm.DialogResult != DialogResult.Cancel)
                    {
                        // Can't cancel here - all the values are going to be saved.
                        this.UpdateEditedPart(PPG, frm.Cost, frm.Description, frm.Status, frm.PartPromisedDate, frm.PurchaseUoM, frm.ConversionFactor, frm.IsOutstanding, frm.UpdateAllComments, frm.Comment, frm.WorkOrderNumber, frm.ReceivedQuantity, frm.PartExpectedDate, frm.IsOverwriteExpectedDate, frm.VendorPartNumber, frm.Quantity, frm.QuantityIsEditable, frm.GLAccountNumber, frm.Rack, frm.Slot);

                        // Only the edited line is checked for a variance reason, using the order's
                        // stored status rather than the one shown in the combo box.
                        this.ProcessVarianceReasonForPurchasePartGroupsThatNeedOne(new List<CommonLibrary.Purchasing.PurchasedPartsGroup>() { PPG }, m_oPurchaseOrder.Status);
                    }
                }
                else
                {
                    TormeVex.ZALDETIABox.Show("Please choose a Vendor and Shipping Address.", "Purchase Order", MessageBoxButtons.OK);
                    this.cboBranches.Focus();
                }

                this.SetControlState();
                // The discounts might have changed.  In the event of a rebuild, the existing discounts are converted into new discounts.
                this.DiscountsGridRefresh();
                // The qtyOrd. on the LandedCost object might have changed.
                this.LandedCostsGridRefresh(PPG);
                m_UpdatingDataGrid = false;
            }

            this.Cursor = Cursors.Default;
        }


        // This determines if we are Exceeding the MAX Cost
        private void VendorPartLocationCostCheck(TormeVex.Purchasing.PurchasedPartsGroup PPG, ZALDETIA.InventoryManager.VendorPart VendorPartLocation)
        {
            // compare to the Vendors Min or Max cost
            if (VendorPartLocation.MaxPurchaseOrderCost != decimal.MaxValue)
            {
                // we need to add the new qty with all others that exist in the PPG already.
                if ((PPG.NetCost * Convert.ToDecimal(PPG.Quantity)) > VendorPartLocation.MaxPurchaseOrderCost)
                {
                    PPG.ExceedsMaxCost = true;
                    return;
                }
                else
                {
                    PPG.ExceedsMaxCost = false;
                }
            }
            else
            {
                PPG.ExceedsMaxCost = false;
            }
        }
        
        public void UpdateEditedPart(TormeVex.Purchasing.PurchasedPartsGroup oPPG, string Cost, string Description, CommonLibrary.Scheduling.PurchasedPartStatusEnum Status, DateTime PartPromisedDate, string PurchaseUoM, double ConversionFactor, bool IsOutstanding, bool UpdateAllComments, string Comment, string WorkOrderNumber, double ReceivedQuantity, DateTime PartExpectedDate, bool IsOverwriteExpectedDate, string VendorPartNumber, double Quantity, bool QuantitiesWereEditable, string GLAccountNumber, string Rack, string Slot)
        {
            // Any edit flags the line to be reintegrated on save.
            oPPG.Reintegrate = true;
            // Cost is parsed through decimal first, so text that is not a number throws here
            // before any other field changes.
            oPPG.BaseCost = Convert.ToDouble(Convert.ToDecimal(Cost));
            oPPG.Description = Description;
            oPPG.Status = Status;
            oPPG.PromisedDate = PartPromisedDate;
            oPPG.PurchaseUoM = PurchaseUoM;
            oPPG.ConversionFactor = ConversionFactor;
            oPPG.Rack = Rack;
            oPPG.Slot = Slot;

            // Outstanding can only be switched on from here, never off.
            if (IsOutstanding)
            {
                m_oPurchaseOrder.IsOutstanding = true;
                chkOutstanding.Checked = m_oPurchaseOrder.IsOutstanding;
            }

            // With UpdateAllComments set, the same comment replaces the comment on every line of
            // the order, not just this one.
            if (UpdateAllComments)
            {
                foreach (TormeVex.Purchasing.PurchasedPartsGroup item in m_oPurchaseOrder.PurchasedPartsGroups)
                {
                    item.Comment = Comment;
                }
            }
            else
            {
                oPPG.Comment = Comment;
            }

            // Once the flag is set it stays set, so a later edit back to the original work order
            // number still triggers a link update.
            if (!oPPG.UpdateWorkOrderLink)
            {
                oPPG.UpdateWorkOrderLink = oPPG.WorkOrderNumber != WorkOrderNumber ? true : false;
            }

            oPPG.WorkOrderNumber = WorkOrderNumber;

            // Converting a null value to a string (empty string) assures that a value will always be converted to string return value. 
            //This is really only necessary for compiling purposes. Since GLAccountNumber is already a string an assignment 
            //of a just string would be sufficient for this case, however if that point ever changes then this assignment would 
            //still work.
            oPPG.GLAccountNumber = Convert.ToString(GLAccountNumber);

            oPPG.VendorPartNumber = VendorPartNumber;

            foreach (TormeVex.Purchasing.PurchasedPart oPP in oPPG.PurchasedParts)
            {
                oPP.ExpectedReceiveDate = PartExpectedDate;
                oPP.HasOverwrittenExpectedDate = IsOverwriteExpectedDate;
            }

            // Quantities are updated before status and max-cost checks, because both depend on the
            // new quantities.
            PurchasingClassLibrary.UpdatePurchasedPartsGroupQuantities(m_oPurchaseOrder, oPPG, m_oDA, Quantity, ReceivedQuantity, false);

            // When quantities were editable, the validated quantity is reset to the new quantity,
            // so later comparisons treat old and new quantities alike.
            if (QuantitiesWereEditable)
            {
                // unless diferent then treat existing and new quantities the same
                oPPG.QuantityValidated = oPPG.Quantity;
            }

            PurchaseOrderStatusUpdate();
            CheckForMaxPOCostException(oPPG);

            if (string.IsNullOrEmpty(oPPG.WorkOrderNumber))
            {
                oPPG.SalesOrderNumber = string.Empty;
            }
            else
            {
                string workOrderNumber = oPPG.WorkOrderNumber;

                // check for a layout
                if (oPPG.WorkOrderNumber.IndexOf(" ") > 0)
                {
                    workOrderNumber = workOrderNumber.Substring(0, oPPG.WorkOrderNumber.IndexOf(" "));
                }

                string workOrderSONumber = string.Empty;
                string workOrderSOLineNumber = string.Empty;

                m_oDA.GetSalesOrderNumberAndLineNumberForWorkOrderNumber(workOrderNumber, out workOrderSONumber, out workOrderSOLineNumber);

                oPPG.SalesOrderNumber = workOrderSONumber;
                oPPG.LineItemMasterLineNumber = workOrderSOLineNumber;
            }

            PopulatePurchasedPartsGroupsToGrid();
            CalculateTotalPartCost();

            if ((m_alVariance != null))
            {
                // Variance entries are only kept up to date once the order has moved past Open.
                if ((m_PurchaseOrderOriginalStatus != CommonLibrary.Scheduling.PurchasedPartStatusEnum.Open))
                {
                    bool sameVariance = false;
                    //check for item master to have variance in variance list
                    for (int i = 0; i < m_alVariance.Count; i++)
                    {
                        foreach (TormeVex.Purchasing.PurchasedPart itemPP in oPPG.PurchasedParts)
                        {
                            //Same variance based off of PurchasedPartID
                            if (itemPP.PurchasedPartID == m_alVariance[i].PurchasedPartID && m_alVariance[i].Variance == null && (itemPP.QuantityReceived - itemPP.Quantity) != 0)
                            {
                                m_alVariance[i].QtyOrdered = itemPP.QuantityReceived - itemPP.Quantity;
                                m_alVariance[i].QtyDefault = itemPP.QuantityReceived - itemPP.Quantity;
                                if (m_alVariance[i].QtyOrdered < 0)
                                {
                                    m_alVariance[i].QtyVariance = "-";
                                }
                                else
                                {
                                    m_alVariance[i].QtyVariance = "+";
                                }

                                sameVariance = true;
                                break;
                            }
                            else if (itemPP.PurchasedPartID == m_alVariance[i].PurchasedPartID && m_alVariance[i].Variance == null && (itemPP.QuantityReceived - itemPP.Quantity) == 0)
                            {
                                // remove the line item
                                m_alVariance.RemoveAt(i);
                                sameVariance = true;
                                break;
                            }
                        }
                    }

                    // if it was different then add an object to our variance list
                    if (!sameVariance)
                    {
                        ZALDETIA.InventoryManager.POVariance variance = new ZALDETIA.InventoryManager.POVariance();
                        foreach (TormeVex.Purchasing.PurchasedPart itemPP in oPPG.PurchasedParts)
                        {
                            // based off the total line numbers and the item masters
                            if (oPPG.Type == TormeVex.Purchasing.PurchaseOrderType.ItemMaster)
                            {
                                // ItemMaster lines take part order + 1 as their line number,
                                // others use the part order itself. The number sets where the new
                                // entry is placed in the list.
                                variance.LineNumber = (oPPG.PartOrder + 1).ToString();
                            }
                            else
                            {
                                variance.LineNumber = oPPG.PartOrder.ToString();
                            }
                            variance.PurchasedPartID = itemPP.PurchasedPartID;
                            variance.Code = oPPG.PartCode;
                            variance.QtyOrdered = itemPP.QuantityReceived - itemPP.Quantity;
                            variance.QtyDefault = itemPP.QuantityReceived - itemPP.Quantity;

                            if (variance.QtyOrdered < 0)
                            {
                                variance.QtyVariance = "-";
                            }
                            else
                            {
                                variance.QtyVariance = "+";
                            }

                            variance.IsNewItem = this.IsNewItem(oPPG);
                            variance.Variance = null;

                            List<ZALDETIA.InventoryManager.POVariance> varianceNewList = new System.Collections.Generic.List<ZALDETIA.InventoryManager.POVariance>();
                            int varianceCount = 0;

                            //readd all the variance before the current added variance
                            for (int j = 0; j < (int.Parse(variance.LineNumber) - 1); j++)
                            {
                                if (varianceCount < m_alVariance.Count)
                                {
                                    varianceNewList.Add(m_alVariance[varianceCount]);
                                    varianceCount++;
                                }
                            }

                            // Entries for new items are never added, so a new line never joins the
                            // variance list here.
                            if (variance.IsNewItem == false)
                            {
                                varianceNewList.Add(variance);
                            }

                            //readd the rest of the original variance list
                            for (int k = varianceCount; k < m_alVariance.Count; k++)
                            {
                                varianceNewList.Add(m_alVariance[k]);
                            }

                            //reset the array to the actual array
                            m_alVariance = varianceNewList;
                        }
                    }
                }
            }
        }
        
        private void btnSave_Click(object sender, System.EventArgs e)
        {
            if (this.OkToContinue())
            {
                // Now that the Line numbers have been added disable this
                if (this.dgvParts.SortedColumn != null)
                {
                    System.ComponentModel.ListSortDirection ascDes = System.ComponentModel.ListSortDirection.Ascending;
                    if (this.dgvParts.SortOrder.ToString().Contains("Descending"))
                    {
                        ascDes = System.ComponentModel.ListSortDirection.Descending;
                    }
                    this.dgvParts.Sort(this.dgvParts.SortedColumn, ascDes);
                }
                else
                {
                    this.dgvParts.Sort(this.dgvParts.Columns["chLineNumber"], System.ComponentModel.ListSortDirection.Ascending);
                }

                // Refreshing the discount grid writes the discounts into the line objects, so it
                // has to run before SaveData.
                if (m_oDA.SchedulerConfiguration.VendorDiscounts)
                {
                    // sets the discount into the PPG object
                    discountControl1.RefreshGrid();
                }

                if (m_oDA.SchedulerConfiguration.LandedCosts)
                {
                    landedCostControl1.RefreshGrid();
                }

                this.SaveData(false);
                this.LoadHistory();
            }
        }


        /// <summary>
        /// Save the Purchase Order to the database.
        /// </summary>
        /// <param name="CloseForm">True will save and close the window</param>
        private void SaveData(bool CloseForm)
        {
            try
            {
                if (ValidateForm())
                {
                    // Saving happens only when the order or its lines changed, when it is a
                    // reorder, or when the order is new. Otherwise Close just unlocks and closes.
                    if (HasPOChanged() || HavePartsChanged() || bIsReorder || !m_ExistingPO)
                    {
                        // A new order, with ID 0, needs no lock. An existing order needs a nonzero
                        // lock ID that still validates, or the save is refused.
                        if (m_oPurchaseOrder.PurchaseOrderID == 0 || m_iLockID != 0 && ValidateLockID())
                        {
                            // we will only check for null if this is a save, not a silent save
                            m_bNotSilentSave = true;

                            // The status shown in the combo box, not the stored one, decides which
                            // lines need a variance reason.
                            var status = this.GetEnumValueFromDisplayString<CommonLibrary.Scheduling.PurchasedPartStatusEnum>(this.comboStatus.SelectedItem.ToString());

                            // variance reasons - we must have a variance for anything.
                            if (m_oDA.SchedulerConfiguration.ShowVarianceReasons)
                            {
                                // grab the list once
                                if (m_oVarianceReasons == null)
                                {
                                    m_oVarianceReasons = m_oDA.GetAllVarianceReasons();
                                }

                                // if we have some values and then process the data for the list of PPG.
                                if (m_oVarianceReasons != null &&
                                    m_oVarianceReasons.Rows != null &&
                                    m_oVarianceReasons.Rows.Count > 0 &&
                                    !ProcessVarianceReasonForPurchasePartGroupsThatNeedOne(m_oPurchaseOrder.PurchasedPartsGroups, status))
                                {
                                    return;
                                }
                            }

                            this.SavePurchaseOrder();

                            // Only an Open order allows adding lines after the save.
                            if (m_oPurchaseOrder.Status == TormeVex.Scheduling.PurchasedPartStatusEnum.Open)    // If the status is open, set add button enabled
                            {
                                tlbAdd.Enabled = true;
                                mnuAdd.Enabled = true;
                                m_bAddButtonCanBeEnabled = true;
                            }

                            if (m_bSetPrintSecurity)  // This flag will be set meaning this is a PO and either faxing or emailing is on
                            {
                                CommonLibrary.Purchasing.POVendor SelectedVendor = (CommonLibrary.Purchasing.POVendor)cboVendors.SelectedItem;
                                m_iPOFaxEmailMethod = SelectedVendor.POFaxEmailMethod;  //value of 1 or 2 indicates faxing or emailing is on
                                m_sSelectedVendor = SelectedVendor.Name;
                                m_sSelectedLocation = ((CommonLibrary.Purchasing.POBranch)(cboBranches.SelectedItem)).Name;
                            }
                            //Lock release code has been removed here as this code needs to occur after the decision to unlock has been made so
                            //potential actions here (e.g. printing) do not release lock resulting in a possible undesired opening of form.

                            if ((m_oDA.SchedulerConfiguration.AutoGenerateVendorPOIntegrationFile) && (m_VendorHasIntegrationInfo))
                            {
                                if (PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(
                                    m_oPurchaseOrder.PurchaseOrderID,
                                    m_oPurchaseOrder.VendorID,
                                    m_oPurchaseOrder.PurchaseOrderNumber.ToString(),
                                    m_oDA.SchedulerConfiguration.SkipPurchaseOrderEDIFileDialog,
                                    false,
                                    m_oDA))
                                {
                                    // Set Sent Flag for PO
                                    m_oPurchaseOrder.IsSent = true;
                                    this.chkSent.Checked = true;
                                }
                            }

                            // The order is reloaded before the approval checks, so they see the
                            // saved state.
                            this.ReloadPurchaseOrder();

                            if (m_bPOApprovalTiers)
                            {
                                // maybe the user just checked the PO approval checkbox but then didn't meet the requirements so we need to uncheck it and hide Approved and Date Approved controls
                                if (this.chkPOApproval.Checked == true)
                                {
                                    if (this.m_oOriginalStatus == CommonLibrary.Scheduling.PurchasedPartStatusEnum.NotApproved)
                                    {
                                        // Approval mail goes to the creator only when someone else
                                        // approved an order that was UnApproved when it was
                                        // opened.
                                        if (this.m_oPurchaseOrder.CreatedByUserID != this.m_oPurchaseOrder.ApprovalUserID)
                                        {
                                            POApprovalOrUnapprovalMail(
                                               this.m_oPurchaseOrder.CreatedByUserID,
                                               string.Format(Strings.POApprovedOrUnApprovedEmailSubject, this.m_oPurchaseOrder.PurchaseOrderNumber),
                                               string.Format(Strings.POApprovedOrUnApprovedEmailMessage, m_oPurchaseOrder.PurchaseOrderNumber));
                                        }
                                    }
                                    SetReadOnlyPOApprovalControls();
                                }
                                else
                                {
                                    m_bUnapprovedStatusFlag = false;
                                }
                            }
                            SetFlagIsDirty(false);

                            if (CloseForm)
                            {
                                // When closing, the lock is released before the export prompts.
                                // The form is only closed after them.
                                this.Unlock(); // If we unlock and the situation below happens it will not save so when we unlock it we have to go back in
                                this.ParentForm.DialogResult = DialogResult.OK;
                            }

                            // Vendor Integration Start
                            if (m_oDA.SchedulerConfiguration != null && m_oDA.SchedulerConfiguration.BnBView != string.Empty && (m_oPurchaseOrder.PurchaseOrderType != TormeVex.Purchasing.PurchaseOrderType.ItemMaster)
                                && m_oDA.SchedulerConfiguration.BnBVendor != string.Empty && GetVendor() == m_oPurchaseOrder.VendorID && m_oPurchaseOrder.VendorID != 0)
                            {
                                if (CommonLibrary.ZALDETIABox.Show("Generate B&B file?", "Purchase Order", MessageBoxButtons.YesNo) == DialogResult.Yes)
                                    CreateBnBView();
                            }
                            if (m_oDA.SchedulerConfiguration != null && m_oDA.SchedulerConfiguration.PODecraliteImage && m_oPurchaseOrder.PurchaseOrderType == TormeVex.Purchasing.PurchaseOrderType.Unit)
                            {
                                if (CommonLibrary.ZALDETIABox.Show("Generate Decralite image files?", "Purchase Order", MessageBoxButtons.YesNo) == DialogResult.Yes)
                                    CreateDFXFile();
                            }
                            if (m_oDA.SchedulerConfiguration != null && m_oDA.SchedulerConfiguration.GlassExportView && (m_oPurchaseOrder.PurchaseOrderType != TormeVex.Purchasing.PurchaseOrderType.ItemMaster))
                            {
                                if (CommonLibrary.ZALDETIABox.Show("Generate glass export file?", "Purchase Order", MessageBoxButtons.YesNo) == DialogResult.Yes)
                                    CreateGlassExportFile();
                            }
                            // Vendor Integration End

                            if (CloseForm)
                            {
                                this.Unlock(); // We don't release the lock earlier because of the faxing/printing and in the situation above that it will fail saving we don't want to lose the lock yet don't close either since the fax prompt popped up so the user could cancel out.
                                this.ParentForm.Close();
                            }
                        }
                        else
                        {
                            // The save is refused because the lock check failed. When closing, the
                            // lock is still released and the dialog returns Cancel.
                            CommonLibrary.ZALDETIABox.Show("This PO or another PO on the vendor shipment is currently locked by another user.  You cannot save at this time.", "Purchase Order Save");

                            if (CloseForm)
                            {
                                this.Unlock(); // We don't release the lock earlier because of the faxing/printing and in the situation above that it will fail saving we don't want to lose the lock yet don't close either since the fax prompt popped up so the user could cancel out.
                                this.ParentForm.DialogResult = DialogResult.Cancel;
                                this.ParentForm.Close();
                            }
                        }
                    }
                    else if (CloseForm)
                    {
                        //No changes if no changes...
                        this.Unlock(); // We don't release the lock earlier because of the faxing/printing and in the situation above that it will fail saving we don't want to lose the lock yet don't close either since the fax prompt popped up so the user could cancel out.
                        this.ParentForm.Close();
                    }
                }
            }
            catch (Exception oException)
            {
                ZALDETIA.Errorhandler.ErrorHandler oEH;
                oEH = new ZALDETIA.Errorhandler.ErrorHandler(oException);
                oEH.ShowDialog();
                oEH.Dispose();
            }
        }


        /// <summary>
        /// Approved and Open are the main statuses
        /// close the part if the PO was closed
        /// Quantity will decide the part states
        /// </summary>
        /// <param name="purchasedPartsGroups"></param>
        private void UpdatePurchasePartGroupsStatus(List<CommonLibrary.Purchasing.PurchasedPartsGroup> purchasedPartsGroups)
        {
            foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in purchasedPartsGroups)
            {
                double roundedQuantity;
                // The combo box showing Closed forces every line to Closed only when the user set
                // it by hand. Otherwise each line's status comes from its quantities.
                if (this.IsComboStatusSelectedItemSetTo(CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed) && m_bPOWasManuallySetToClosed)
                {
                    ppg.Status = CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed;
                }
                else
                {
                    double roundedPartQuantity;
                    // Both sides are rounded to 4 places so float error does not leave a fully
                    // received line open. Example: 9.99999999 received against 10 rounds to 10 and
                    // the line closes.
                    roundedPartQuantity = Math.Round((ppg.QuantityReceived + ppg.PreviousQuantityReceived), 4);
                    roundedQuantity = Math.Round(ppg.Quantity, 4);

                    var isFulfilled = roundedPartQuantity >= roundedQuantity;
                    // A line with nothing received becomes Approved; a partly received line
                    // becomes InProgress.
                    var isPartiallyFulfilled = (roundedPartQuantity > 0) && isFulfilled == false;

                    if (isFulfilled)
                    {
                        ppg.Status = CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed;
                    }
                    else if (isPartiallyFulfilled)
                    {
                        ppg.Status = CommonLibrary.Scheduling.PurchasedPartStatusEnum.InProgress;
                    }
                    else
                    {
                        ppg.Status = CommonLibrary.Scheduling.PurchasedPartStatusEnum.Approved;
                    }
                }
            }
        }

        /// <summary>
        /// Checks in the Purchase Order needs IDYA.
        /// </summary>
        private bool ProcessVarianceReasonForPurchasePartGroupsThatNeedOne(List<CommonLibrary.Purchasing.PurchasedPartsGroup> purchasedPartsGroup, CommonLibrary.Scheduling.PurchasedPartStatusEnum purchaseOrderStatus)
        {
            // Returns true when no line needs a reason; otherwise returns the result of the
            // variance editor.
            var itemsThatNeedVariance = purchasedPartsGroup.Where(ppg => DoesPurchasedPartGroupNeedaVarianceReason(ppg, purchaseOrderStatus)).ToList();

            // this means nothing needs to be worked on Variance ID-YA!
            if (itemsThatNeedVariance.Count == 0)
            {
                return true;
            }

            // we need to edit these POs
            return EditPurchasedPartsGroupsVariance(itemsThatNeedVariance, false);
        }

        /// <summary>
        /// A closed, non-void line without a variance reason whose received quantity differs from the ordered quantity needs a variance reason.
        /// </summary>
        private bool DoesPurchasedPartGroupNeedaVarianceReason(CommonLibrary.Purchasing.PurchasedPartsGroup ppg, CommonLibrary.Scheduling.PurchasedPartStatusEnum purchaseOrderStatus)
        {
            bool hasNoVarianceReason = ppg.VarianceReasonID == 0;
            // Rounding to 4 places stops float error from asking for a reason when the quantities
            // are really equal.
            bool isUnderReceived = Math.Round(ppg.PreviousQuantityReceived + ppg.QuantityReceived, 4) < Math.Round(ppg.Quantity, 4);
            bool isOverReceived = Math.Round(ppg.PreviousQuantityReceived + ppg.QuantityReceived, 4) > Math.Round(ppg.Quantity, 4);
            bool isClosed = ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed || purchaseOrderStatus == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Closed;
            bool isVoid = ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Void;

            return hasNoVarianceReason && isClosed && !isVoid && (isUnderReceived || isOverReceived);
        }

        /// <summary>
        /// Gets the current number part record e.g. Integration Vendor Code
        /// This needs to be obtained from the preference file.
        /// We must get the correct one based off of the Users Vendor Access. 
        /// </summary>
        /// <returns>TormeVex.Inventory.Vendor in int form!.</returns>
        private int GetVendor()
        {
            // Returns 0 when the order's vendor is not in the list. Each entry must be a whole
            // number, or Convert.ToInt32 throws.
            int index = 0;
            if (m_oDA.SchedulerConfiguration.BnBVendor != string.Empty)
            {
                List<string> vendors = new List<string>();

                vendors.AddRange(m_oDA.SchedulerConfiguration.BnBVendor.Split(new char[] { ',' }));
                for (int i = 0; i < vendors.Count; i++)
                {
                    if (Convert.ToInt32(vendors[i]) == m_oPurchaseOrder.VendorID)    // Has access to the vendor
                    {
                        // We have access to this vendor so we will get this one
                        index = Convert.ToInt32(vendors[i]);

                        break;
                    }
                }
            }

            return index;
        }

        private void CreateBnBView()
        {
            ZALDETIA.View.IView oView = m_oDA.GetViewByName(m_oDA.SchedulerConfiguration.BnBView);

            TormeVex.Inventory.Vendor oInventoryVendor = m_oDA.GetVendorInv(this.GetVendor());

            StringBuilder oDataToWrite = new StringBuilder();

            // Field positions passed to the special-order view lookup.
            List<int> fieldsToInclude = new List<int> { 0, 3, 1, 2, 4 };

            // The file is only written when the view exists and the inventory vendor matches the
            // order's vendor. If not, a message is shown instead.
            if ((oView != null) && (oInventoryVendor != null) && (oInventoryVendor.ID == m_oPurchaseOrder.VendorID))
            {
                SaveFileDialog m_SAV = new SaveFileDialog();
                m_SAV.InitialDirectory = ".";
                m_SAV.Filter = "CSV files (*.csv)|*.csv";
                m_SAV.FilterIndex = 1;
                m_SAV.FileName = "PO" + txtPurchaseOrderNumber.Text + ".csv";
                m_SAV.OverwritePrompt = true;
                if (m_SAV.ShowDialog(this) == DialogResult.OK && m_SAV.FileName != string.Empty)
                {
                    string fileName = m_SAV.FileName;
                    oDataToWrite.Append("PONumber,LineNumber,Warehouse,DateRequired,");
                    foreach (ZALDETIA.View.ViewField field in oView.Fields)
                    {
                        oDataToWrite.Append(field.Name + ",");
                    }
                    // Removes the trailing comma from the header, then ends the line with "\n"
                    // rather than CRLF.
                    oDataToWrite = oDataToWrite.Remove(oDataToWrite.Length - 1, 1).Append("\n");
                    int lineCount = 1;
                    foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
                    {
                        // get warehouse
                        string warehouse = m_oDA.GetBranch(m_oPurchaseOrder.ShippingAddressID).Rows[0]["Name"].ToString();
                        oDataToWrite.Append(m_oPurchaseOrder.PurchaseOrderNumber.ToString() + "," + lineCount.ToString() + "," + warehouse + "," + m_oPurchaseOrder.ExpectedDate.ToShortDateString() + ",");
                        ZALDETIA.View.IView poView = oView.CloneMe();
                        if (ppg.Type == CommonLibrary.Purchasing.PurchaseOrderType.ItemMaster)
                        {
                            if (ppg.ItemMasterID != 0)
                            {
                                m_oDA.GetOrderPartViewItems(poView, Convert.ToInt32(ppg.ItemMasterID), ppg.PurchasedPartsGroupID);
                            }
                        }
                        else
                        {
                            // Only the first purchased part's sequence ID is used, so a line with
                            // no purchased parts throws here.
                            m_oDA.GetSpecialOrderPartViewItems(poView, fieldsToInclude, null, ppg.PartID,
                                ppg.PurchasedParts[0].PartSequenceID, m_oPurchaseOrder.VendorID,
                                m_oPurchaseOrder.ShippingAddressID, false);
                        }
                        if (poView.ViewItems.Count > 0)
                        {
                            for (int countFields = 0; countFields < ((ZALDETIA.View.ViewItem)poView.ViewItems[0]).Fields.Count; countFields++)
                            {
                                ZALDETIA.View.IViewValue oViewVal = ((ZALDETIA.View.ViewItem)poView.ViewItems[0]).Fields[countFields];
                                // Commas in values become semicolons so they do not break the CSV
                                // columns. Only the first view item is written.
                                oDataToWrite.Append(oViewVal.Value.Replace(",", ";"));
                                if (countFields < ((ZALDETIA.View.ViewItem)poView.ViewItems[0]).Fields.Count - 1)
                                {
                                    oDataToWrite.Append(",");
                                }
                            }
                        }
                        // A line whose view returns no items still gets a row with just the four
                        // fixed fields.
                        oDataToWrite.Append("\n");
                        lineCount++;
                    }

                    FileInfo fileInfo = new FileInfo(fileName);
                    // The writer is not wrapped in using, so if Write throws, the file is not
                    // closed here.
                    StreamWriter Sw = fileInfo.CreateText();
                    Sw.Write(oDataToWrite);
                    Sw.Close();
                }
            }
            else
            {
                CommonLibrary.ZALDETIABox.Show("No match view for B && B View \nNo B && B File Generated.", "B & B View", MessageBoxButtons.OK);
            }
        }
    }
}
