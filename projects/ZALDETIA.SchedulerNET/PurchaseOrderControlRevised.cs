/*
 * Builds and refreshes the purchase order editor. It merges incoming purchased parts groups into
 * the current order, fills the parts grid from those groups, and keeps the vendor, branch and
 * status combos and the cost totals in step with them. AddPurchasedPartGroups and
 * ReloadPurchaseOrder are the two entry paths; both rebuild the grid rows, reapply the grid's
 * units of measure and editable and hidden columns, and repopulate combos. Each grid row carries
 * its PurchasedPartsGroup in Tag, so the rows and m_oPurchaseOrder.PurchasedPartsGroups hold the
 * same objects. The vendor and branch lists are narrowed to those common to the distinct item
 * masters on the order, and the combos restore the previous selection and dirty flag after they
 * are refilled.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.IDataAccess;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControlRevised : UserControl
    {
        #region Methods

        /// <summary>
        /// Hides the add, update and remove toolbar buttons, both save buttons and the parts
        /// context menu, and locks the vendor and status combos, so the order can be viewed but not
        /// changed through these controls.
        /// </summary>
        private void DisableControlsForMissingVendor()
        {
            tlbAdd.Visible = false;
            tlbUpdate.Visible = false;
            tlbRemove.Visible = false;
            btnSave.Visible = false;
            btnSaveAndClose.Visible = false;
            cboVendors.Enabled = false;
            comboStatus.Enabled = false;
            cmsParts.Visible = false;                     
        }

        /// <summary>
        /// Populates the dgvParts from the list of supplied PurchasedPartsGroups
        /// </summary>
        /// <param name="PurchasedPartsGroups">The parts group.</param>
        /// <param name="Type">The type.</param>
        public void AddPurchasedPartGroups(List<PurchasedPartsGroup> PurchasedPartsGroups, PurchaseOrderType Type)
        {
            // create a list of all vendor part numbers
            List<String> listVPN = new List<String>();
            // Tags every incoming group with the requested order type before merging, because the
            // merge below and the stock checks later both read ppg.Type.
            foreach (PurchasedPartsGroup ppg in PurchasedPartsGroups)
            {
                listVPN.Add(ppg.PartCode);
                ppg.Type = Type;
            }

            int iMaxLineItemOrder;
            // Incoming groups are numbered after the lines already on the order: with 3 existing
            // groups, two new ones get PartOrder 3 and 4.
            iMaxLineItemOrder = this.m_oPurchaseOrder.PurchasedPartsGroups.Count;
            foreach (PurchasedPartsGroup ppg in PurchasedPartsGroups)
            {
                ppg.PartOrder = iMaxLineItemOrder;
                iMaxLineItemOrder++;
                // The merge target is the order's own list, and the last argument is true only for
                // stock groups.
                PurchaseLib.MergePurchasedPartWithPurchasedPartGroup(m_oPurchaseOrder.PurchasedPartsGroups, ppg, ppg.Type == PurchaseOrderType.Stock);
            }            

            // The flag stays true until the end of this method, covering the row clear, every row
            // add and the combo repopulation.
            m_UpdatingDataGrid = true;
            dgvParts.Rows.Clear();
            SetupUI();

            // The inventory item list is rebuilt from scratch so that it holds one entry per stock
            // group, in the order of the order's list; it is left alone when it was never created.
            if (m_aInventoryItems != null)
            {
                m_aInventoryItems.Clear();
            }
            foreach (PurchasedPartsGroup ppg in this.m_oPurchaseOrder.PurchasedPartsGroups)
            {
                if (m_aInventoryItems != null)
                {
                    if (ppg.Type == PurchaseOrderType.Stock)
                    {
                        // Comment: This will fail to get the inventory item if the sure is under multiple sites and is being
                        // since the purchase order doesn't contain the site id.  Might be good to look using the 
                        // vendor part location.
                        InventoryItem invItem = m_oDA.GetInventoryItem(ppg.ItemMasterID);
                        m_aInventoryItems.Add(invItem);
                    }
                }

                // A group counts as new only if some incoming group matches it on line item ID,
                // description, part code and vendor part number, IsNewItem accepts it, and it is
                // either not cancelled or has the same status as the incoming one. Only new stock
                // groups get a default quantity and vendor pricing below; existing lines keep
                // their values.
                bool bIsNewItem = false;
                foreach (PurchasedPartsGroup item in PurchasedPartsGroups)
                {
                    if ((item.LineItemID == ppg.LineItemID)
                            && (item.Description == ppg.Description) && (item.PartCode == ppg.PartCode))
                    {
                        if (ppg.Status != PurchasedPartStatusEnum.Cancelled || ppg.Status == item.Status)
                        {
                        if ((item.VendorPartNumber == ppg.VendorPartNumber) && IsNewItem(ppg))
                        {
                            bIsNewItem = true;
                            break;
                        }
                    }
                }
                }

                if ((ppg.Type == PurchaseOrderType.Stock) && bIsNewItem)
                {
                    // The default quantity is taken for the currently selected location held in
                    // m_sSelectedLocation.
                    SetDefaultOrderQuantity(ppg, m_sSelectedLocation);
                }

                //Set part field's description, base cost and vendor part number, if PPG in present in complete list.
                if ((ppg.Type == PurchaseOrderType.Stock) && bIsNewItem)
                {
                    // The vendor part is looked up by item master, the order's shipping address
                    // and its vendor, so a different vendor or ship-to address can yield a
                    // different match.
                    VendorPart match = m_oDA.GetVendorPartLocation(ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID,
                                                                   m_oPurchaseOrder.VendorID);
                    if (match != null)
                    {
                        ppg.VendorPartNumber = match.VendorPartNumber;
                        ppg.VendorDescription = match.VendorPartDescription;
                        ppg.Description = GetDescription(ppg, match.VendorPartDescription, false);

                        // This should adjust any price breaks and convert the uom price if a Purchasing Uom has been set by the user
                        // for this vendor
                        PurchasingClassLibrary.SetPurchasedPartsGroupBaseCostFromVendorPartLocation(ppg, match, ppg.Type == PurchaseOrderType.Stock);
                    }
                    else
                    {
                        // Without a vendor part record, the vendor-specific fields are blanked and
                        // the base cost is set to zero instead of keeping the group's earlier
                        // values.
                        ppg.VendorPartNumber = string.Empty;
                        ppg.Description = string.Empty;
                        ppg.BaseCost = 0.0;
                    }
                }

                dgvParts.Rows.Add();
                // The row just added is always the last one, so its index is Count minus one.
                int i = dgvParts.Rows.Count - 1;

                dgvParts.Rows[i].Cells["chLineNumber"].Value = ppg.PartOrder;
                dgvParts.Rows[i].Cells["chPartNumber"].Value = ppg.PartCode;
                dgvParts.Rows[i].Cells["chVendorPartNumber"].Value = ppg.VendorPartNumber;
                dgvParts.Rows[i].Cells["chAccountCode"].Value = ppg.GLAccountNumber;
                dgvParts.Rows[i].Cells["chQuantity"].Value = Math.Round(ppg.Quantity, 4);
                // The cost column shows NetCost with two to four decimals (1.23456 shows as
                // $1.2346), while the extended cost uses BaseCost times quantity, rounded to two
                // decimals.
                dgvParts.Rows[i].Cells["chCost"].Value = ppg.NetCost.ToString("$0.00##");
                double extPrice = ppg.BaseCost * ppg.Quantity;
                dgvParts.Rows[i].Cells["chExtendedCost"].Value = extPrice.ToString("$0.00");
                dgvParts.Rows[i].Cells["chDescription"].Value = ppg.Description;
                dgvParts.Rows[i].Cells["chReceivedQty"].Value = ppg.QuantityReceived;
                dgvParts.Rows[i].Cells["chStatus"].Value = ppg.Status;
                dgvParts.Rows[i].Cells["chPartOrder"].Value = ppg.PartOrder;
                dgvParts.Rows[i].Cells["chType"].Value = ppg.Type == PurchaseOrderType.Stock ? "PTS" : "PTO";

                // Tag keeps a reference to the group, so handlers that start from a row reach the
                // same object held in the order's list.
                dgvParts.Rows[i].Tag = ppg;

                // An unsaved group (ID 0) takes the current temporary ID and the counter then
                // drops by one, so successive unsaved groups get distinct IDs.
                if (ppg.PurchasedPartsGroupID == 0)
                {
                    ppg.PurchasedPartsGroupID = m_iTempPPGID;
                    m_iTempPPGID -= 1;
                }
            }

            // Units of measure and the editable and hidden column settings are reapplied after all
            // rows exist; the same three calls close PopulatePurchasedPartsGroupsToGrid.
            GetUnitsOfMeasure();
            GetPartsEditableAndHiddenFieldIndices();
            SetPartsEditableAndHiddenFieldsProperties();

            //Last to FillVendors
            PopulateBranchesList();
            // SetDefaultVendorFromLineItems selects from cboVendors.Items, so it has to run after
            // the vendor combo holds its new items.
            PopulateVendorsCombo();
            SetDefaultVendorFromLineItems();

            // Deleted groups are moved to the end of the order's list only after the rows are
            // built, so this pass shows them in their original positions.
            ReorderDeletedPurchasedPart();
            dgvParts.Refresh();

            m_UpdatingDataGrid = false;
        }

        /// <summary>
        /// Moves every group flagged ToBeDeleted to the end of the list and keeps the relative
        /// order of both the kept and the deleted groups. Flagged groups are first appended, then
        /// their original slots are removed from the highest index down so that earlier indices
        /// stay valid. For example, [A, B*, C, D*] gives indices 1 and 3 and becomes [A, B*, C, D*,
        /// B*, D*]; removing index 3 and then index 1 leaves [A, C, B*, D*]. The appended copies
        /// sit past the old last index, so RemoveAt only reaches originals. With nothing flagged,
        /// the list is unchanged.
        /// </summary>
        private void ReorderDeletedPurchasedPart()
        {
            List<int> deletedPart = new List<int>();
            int lastPPGIndex = m_oPurchaseOrder.PurchasedPartsGroups.Count - 1;
            for (int intCount = 0; intCount <= lastPPGIndex; intCount++)
            {
                if (m_oPurchaseOrder.PurchasedPartsGroups[intCount].ToBeDeleted)
                {
                    deletedPart.Add(intCount);
                }
            }
            foreach (int index in deletedPart)
            {
                m_oPurchaseOrder.PurchasedPartsGroups.Add(m_oPurchaseOrder.PurchasedPartsGroups[index]);
            }
            deletedPart.Reverse();
            foreach (int index in deletedPart)
            {
                m_oPurchaseOrder.PurchasedPartsGroups.RemoveAt(index);
            }
        }

        /// <summary>
        /// Reloads the purchase order.
        /// </summary>
        private void ReloadPurchaseOrder()
        {
            // The order of steps matters: the order is read again from the database, the
            // after-load hook receives the fresh order, and only then are the grid and status
            // combo rebuilt from it.
            this.LoadCurrentPurchaseOrderFromDatabase(m_oPurchaseOrder.PurchaseOrderID, true);
            AfterLoadPurchaseOrderFromDatabaseParams oParms = 
                new AfterLoadPurchaseOrderFromDatabaseParams(m_oDA, m_oPurchaseOrder, m_oAppObject, m_ExistingPO);
            // The after-load programming point runs before the grid is filled, so anything it
            // changes on the order appears in the rows.
            ACalnovioProgrammingPoints.Instance.AfterLoadPurchaseOrderFromDatabase(oParms);
            this.PopulatePurchasedPartsGroupsToGrid();
            this.PopulateStatusCombo();

            ResetPartIntegration();

            SetControlState();

            // With approval tiers on, an order whose approval box is unchecked cannot be printed,
            // faxed, sent electronically or sent by EDI from these buttons.
            if (!chkPOApproval.Checked && m_bPOApprovalTiers)
            {
                btnPrintFax.Enabled = false;
                btnElectronic.Enabled = false;
                btnVendorEDI.Enabled = false;
            }
        }

        /// <summary>
        /// Populates the purchased parts groups to grid.
        /// </summary>
        private void PopulatePurchasedPartsGroupsToGrid()
        {
            int iLineNumber = 0, CurrRowIndex = 0, SelectedRowIndex = 0;
            
            // The selected row's index (0 when nothing is selected) is remembered so the same
            // position can be selected again after the rows are rebuilt.
            SelectedRowIndex = dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0 ? dgvParts.SelectedRows[0].Index : 0;

            dgvParts.Rows.Clear();

            foreach (PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                // Groups flagged for deletion stay on the order but get no grid row.
                if (ppg.ToBeDeleted)
                {
                    continue;
                }

                // For orders that are already saved, each shown group is recorded once in
                // m_alPartsWithVendorDescAndCost; new orders add nothing here.
                if (!m_alPartsWithVendorDescAndCost.Contains(ppg) && !m_oPurchaseOrder.IsNew)
                {
                    m_alPartsWithVendorDescAndCost.Add(ppg);
                }

                int rowIndex = dgvParts.Rows.Add(); //  rowIndex will hold the Index of the newly added Row.

                dgvParts.Rows[rowIndex].Tag = ppg;

                CurrRowIndex = dgvParts.Rows.Count - 1;

                if (IsStock)
                {
                    iLineNumber += 1;
                    dgvParts.Rows[CurrRowIndex].Cells["chLineNumber"].Value = iLineNumber;
                }
                else
                {
                    iLineNumber += 1;
                    dgvParts.Rows[CurrRowIndex].Cells["chLineNumber"].Value = iLineNumber;
                }

                // Whatever counter value was written above, the line number finally shown is the
                // group's PartOrder.
                dgvParts.Rows[CurrRowIndex].Cells["chLineNumber"].Value = ppg.PartOrder;
                
                // The first purchased part supplies the sequence and receive dates below, so each
                // group must hold at least one part.
                PurchasedPart part = ppg.PurchasedParts[0];

                dgvParts.Rows[CurrRowIndex].Cells["chPartNumber"].Value = ppg.PartCode;
                dgvParts.Rows[CurrRowIndex].Cells["chVendorPartNumber"].Value = ppg.VendorPartNumber;
                dgvParts.Rows[CurrRowIndex].Cells["chAccountCode"].Value = ppg.GLAccountNumber;
                dgvParts.Rows[CurrRowIndex].Cells["chQuantity"].Value = Math.Round(ppg.Quantity, 4).ToString();
                dgvParts.Rows[CurrRowIndex].Cells[this.chPurchaseUOM.Index].Value = ppg.PurchaseUoM.ToString();
                // Here the cost column shows BaseCost and the extended cost uses NetCost times
                // quantity, the reverse of the pairing in AddPurchasedPartGroups.
                dgvParts.Rows[CurrRowIndex].Cells["chCost"].Value = ppg.BaseCost.ToString("$0.00##");
                double extPrice = Convert.ToDouble(ppg.NetCost) * ppg.Quantity;
                dgvParts.Rows[CurrRowIndex].Cells["chExtendedCost"].Value = extPrice.ToString("$0.00");
                dgvParts.Rows[CurrRowIndex].Cells["chDescription"].Value = GetDescription(ppg);
                // The received quantity adds this receipt's quantity to the quantity received
                // earlier.
                dgvParts.Rows[CurrRowIndex].Cells["chReceivedQty"].Value = (ppg.QuantityReceived + ppg.PreviousQuantityReceived).ToString();
                dgvParts.Rows[CurrRowIndex].Cells[this.chReceivedUOM.Index].Value = ppg.PurchaseUoM;
                dgvParts.Rows[CurrRowIndex].Cells["chStatus"].Value = ppg.Status;
                dgvParts.Rows[CurrRowIndex].Cells["chPartOrder"].Value = ppg.PartOrder;
                dgvParts.Rows[CurrRowIndex].Cells["chComment"].Value = ppg.Comment;

                dgvParts.Rows[CurrRowIndex].Cells["chWONumber"].Value = GetWorkOrderNumberDisplay(ppg);
                dgvParts.Rows[CurrRowIndex].Cells["chSONumber"].Value = GetQuoteNumberDisplay(ppg);
                dgvParts.Rows[CurrRowIndex].Cells["chSalesOrderLine"].Value = GetLineNumberDisplay(ppg);

                // One part with a sequence shows that sequence, more than one part shows
                // "Grouped", and a lone part without a sequence shows an empty cell.
                if (ppg.PurchasedParts.Count == 1 &&
                    part.PartSequenceNumber != null &&
                    part.PartSequenceNumber.Length > 0)
                {
                    dgvParts.Rows[CurrRowIndex].Cells["chSequence"].Value = part.PartSequenceNumber;
                }
                else if (ppg.PurchasedParts.Count > 1)
                {
                    dgvParts.Rows[CurrRowIndex].Cells["chSequence"].Value = "Grouped";
                }
                else
                {
                    dgvParts.Rows[CurrRowIndex].Cells["chSequence"].Value = string.Empty;
                }                

                DateTime expDate = part.ExpectedReceiveDate;

                // DateTime.MinValue marks a date that was never set. In that case the actual date
                // shows blank, the expected date falls back to the header's expected date picker,
                // and the promised date cell is left untouched.
                dgvParts.Rows[CurrRowIndex].Cells["chActualReceiveDate"].Value = part.ActualReceiveDate == DateTime.MinValue
                                                           ? ""
                                                           : part.ActualReceiveDate.ToShortDateString();

                dgvParts.Rows[CurrRowIndex].Cells["chExpectedReceiveDate"].Value = (expDate == DateTime.MinValue)
                                                               ? dtpExpectedDate.Value
                                                               : expDate;

                if (ppg.PromisedDate != DateTime.MinValue)
                {
                    dgvParts.Rows[CurrRowIndex].Cells["chPromisedDate"].Value = ppg.PromisedDate;
                }
                // The landed cost cell is filled only when landed costs are enabled in the
                // scheduler configuration.
                if (m_oDA.SchedulerConfiguration.LandedCosts)
                {
                    decimal orgVal = ppg.LandedCost;
                    dgvParts.Rows[CurrRowIndex].Cells["chLandedCost"].Value = orgVal.ToString("$0.00");
                }
                dgvParts.Rows[CurrRowIndex].Cells["chVolume"].Value = ppg.Volume.ToString();
                dgvParts.Rows[CurrRowIndex].Cells["chWeight"].Value = ppg.Weight.ToString();

                dgvParts.Rows[CurrRowIndex].Cells["chExceedsMaxCost"].Value = ppg.ExceedsMaxCost;

                dgvParts.Rows[CurrRowIndex].Cells["chNetCost"].Value = ppg.NetCost.ToString("$0.00");

                // Comment: The rack and slot will originally be the generic bin location from the purchased part group.  They can then assign bin location per line in the purchase order grid.
                dgvParts.Rows[CurrRowIndex].Cells[this.chRack.Name].Value = ppg.Rack;
                dgvParts.Rows[CurrRowIndex].Cells[this.chSlot.Name].Value = ppg.Slot;

                dgvParts.Rows[CurrRowIndex].Cells["chType"].Value = ppg.Type == PurchaseOrderType.Stock ? "PTS" : "PTO";
                dgvParts.Rows[CurrRowIndex].Cells["chItemMasterExtraField1"].Value = ppg.ItemMasterExtraField1.ToString();
                dgvParts.Rows[CurrRowIndex].Cells["chItemMasterExtraField2"].Value = ppg.ItemMasterExtraField2.ToString();
                dgvParts.Rows[CurrRowIndex].Cells["chGroupMethod"].Value = ppg.GroupingKey;
            }

            // The remembered index is selected again only while it is still in range; if there are
            // now fewer rows than that index, the earlier selection is not restored.
            if (dgvParts.Rows.Count > 0 && SelectedRowIndex < dgvParts.Rows.Count)
            {
                dgvParts.ClearSelection();
                dgvParts.Rows[SelectedRowIndex].Selected = true;
            }

            dgvParts.Refresh();

            // With no rows there is nothing to remove, edit or cancel, so those toolbar buttons
            // and menu items are disabled; this method does not enable them again when rows exist.
            if (dgvParts.Rows.Count <= 0)
            {
                tlbRemove.Enabled = false;
                mnuDelete.Enabled = false;
                tlbUpdate.Enabled = false;
                mnuEdit.Enabled = false;
                tlbCancel.Enabled = false;
                mnuCancel.Enabled = false;                
            }

            GetUnitsOfMeasure();
            GetPartsEditableAndHiddenFieldIndices();
            SetPartsEditableAndHiddenFieldsProperties();
            SetReadOnlyControls();

            // Clearing and re-adding rows puts them back in list order, so an active column sort
            // is reapplied in its current direction, which is read from the SortOrder name.
            if (dgvParts.SortedColumn != null)  // Refresh the sorted order of records
            {
                System.ComponentModel.ListSortDirection sortOrder = System.ComponentModel.ListSortDirection.Ascending;

                if (dgvParts.SortOrder.ToString().Contains("Descending"))
                {
                    sortOrder = System.ComponentModel.ListSortDirection.Descending;
                }

                dgvParts.Sort(dgvParts.SortedColumn, sortOrder);
            }
        }

        /// <summary>
        /// A single part with a sales order number shows the group's line number. Several parts
        /// show their shared line number, or "Grouped" when any of them differs. Every other case
        /// shows an empty string.
        /// </summary>
        private static string GetLineNumberDisplay(PurchasedPartsGroup ppg)
        {
            if (ppg.PurchasedParts.Count == 1 & ppg.SalesOrderNumber != string.Empty)
            {
                return ppg.LineItemMasterLineNumber;
            }
            if (ppg.PurchasedParts.Count > 1)
            {
                string lineNumber = ppg.PurchasedParts[0].LineItemMasterLineNumber;
                for (int intIndex = 1; intIndex < ppg.PurchasedParts.Count; intIndex++)
                {
                    if (ppg.PurchasedParts[intIndex].LineItemMasterLineNumber != lineNumber)
                    {
                        return "Grouped";
                    }
                }
                return lineNumber;
            }

            return string.Empty;
        }

        /// <summary>
        /// One part shows the group's sales order number. Several parts list their distinct quote
        /// numbers joined by commas, up to four: Q1, Q2, Q1, Q3 gives "Q1, Q2, Q3", while a fifth
        /// distinct value returns "Grouped". A group with no parts shows an empty string.
        /// </summary>
        private static string GetQuoteNumberDisplay(PurchasedPartsGroup ppg)
        {
            if (ppg.PurchasedParts.Count == 1)
            {
                return ppg.SalesOrderNumber;
            }
            if (ppg.PurchasedParts.Count > 1)
            {
                const int SO_DISPLAY_LIMIT = 4;
                List<string> distinctVals = new List<string>(SO_DISPLAY_LIMIT);
                foreach (PurchasedPart pp in ppg.PurchasedParts)
                {
                    if (!distinctVals.Contains(pp.QuoteNumber))
                    {
                        if (distinctVals.Count == SO_DISPLAY_LIMIT)
                        {
                            return "Grouped";
                        }
                        distinctVals.Add(pp.QuoteNumber);
                    }
                }
                return string.Join(", ", distinctVals);
            }
            return string.Empty;
        }
        
        /// <summary>
        /// Several parts show their shared work order number, or "Grouped" as soon as one differs
        /// from the first; zero parts or one part shows the group's own work order number.
        /// </summary>
        private static string GetWorkOrderNumberDisplay(PurchasedPartsGroup ppg)
        {
            if (ppg.PurchasedParts.Count > 1)
            {
                string soNumber = ppg.PurchasedParts[0].WorkOrderNumber;
                for (int intIndex = 1; intIndex < ppg.PurchasedParts.Count; intIndex++)
                {
                    if (ppg.PurchasedParts[intIndex].WorkOrderNumber != soNumber)
                    {
                        return "Grouped";
                    }
                }
                return soNumber;
            }
            return ppg.WorkOrderNumber;
        }

        private void PopulatePurchaseOrderLabel()
        {
            // Shows the order number as text in the header box.
            txtPurchaseOrderNumber.Text = m_oPurchaseOrder.PurchaseOrderNumber.ToString();
        }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <param name="ppg">The PurchasedPartsGroup.</param>
        /// <param name="vendorDescription">The vendor description.</param>
        /// <param name="bUpdatePart">if set to <c>true</c> [b update part].</param>
        /// <returns>String.</returns>
        private string GetDescription(PurchasedPartsGroup ppg, string vendorDescription, bool bUpdatePart)
        {
            string sDescription = "";
            // A fresh description is chosen only for an unsaved order (ID 0) or when bUpdatePart
            // is set, and only the first time for a given group. The group is then recorded in
            // m_alPartsWithDescription, so later calls return ppg.Description unchanged. Stock
            // groups use the vendor description first, then the purchase description, then the
            // item master description. Other groups try the line item, part instruction, part,
            // vendor, purchase and item master descriptions in that order and take the first
            // non-empty one. Because each Length is read, vendorDescription and the checked fields
            // must not be null.
            if (((m_oPurchaseOrder.PurchaseOrderID == 0) | bUpdatePart) && (!m_alPartsWithDescription.Contains(ppg)))
            {
                if (ppg.Type == PurchaseOrderType.Stock)
                {
                    if (vendorDescription.Length > 0)
                    {
                        sDescription = vendorDescription;
                    }
                    else if (ppg.PurchaseDescription.Length > 0)
                    {
                        sDescription = ppg.PurchaseDescription;
                    }
                    else
                    {
                        sDescription = ppg.ItemMasterDescription;
                    }
                }
                else if (ppg.LineItemDescription.Length > 0)
                {
                    sDescription = ppg.LineItemDescription;
                }
                else if (ppg.PartInstructionDescription.Length > 0)
                {
                    sDescription = ppg.PartInstructionDescription;
                }
                else if (ppg.PartDescription.Length > 0)
                {
                    sDescription = ppg.PartDescription;
                }
                else if (vendorDescription.Length > 0)
                {
                    sDescription = vendorDescription;
                }
                else if (ppg.PurchaseDescription.Length > 0)
                {
                    sDescription = ppg.PurchaseDescription;
                }
                else
                {
                    sDescription = ppg.ItemMasterDescription;
                }
                m_alPartsWithDescription.Add(ppg);
            }
            else
            {
                sDescription = ppg.Description;
            }
            return sDescription;
        }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <param name="ppg">The PurchasedPartsGroup.</param>
        /// <returns>The Description for the PurchasedPartsGroup</returns>
        private String GetDescription(PurchasedPartsGroup ppg)
        {
            // Passes the group's stored vendor description and the same m_alPartsWithDescription
            // list, so both overloads share the record of which groups already have a description.
            return PurchasingClassLibrary.GetDescriptionForPurchasedPartsGroup(ppg, ppg.VendorDescription, 
                                                                 m_oPurchaseOrder, m_alPartsWithDescription);
        }

        /// <summary>
        /// Gets the select vendors.
        /// </summary>
        /// <returns>The Vendors associated with the Purchase Order - or with the item if this is a stock order.</returns>
        private List<POVendor> GetSelectVendors()
        {
            // Vendors are narrowed to those offered for every distinct item master on the order at
            // its shipping address. The first group seeds the list, or seeds it with all vendors
            // when its item has none. Each later item that has vendors keeps only the running
            // entries whose VendorID it also offers, and later items without vendors are skipped.
            // For example, {1, 2, 3} followed by {3, 1, 9} leaves vendors 3 and 1. Once the
            // intersection is empty, it stays empty.
            List<POVendor> selectVendors = new List<POVendor>();

            if (m_oPurchaseOrder != null && m_oPurchaseOrder.PurchasedPartsGroups != null)
            {
                // When the configuration combines internal requisition parts into a single order
                // and this is an internal requisition, no narrowing happens and all vendors are
                // offered.
                if (!(m_oDA.SchedulerConfiguration.CombineInternalRequisitionPartsIntoSinglePurchaseOrder &&
                      m_bInternalRequisition))
                {
                    // make sure the list of ItemMasterIDs is distinct - no sorting or GroupBy needed
                    HashSet<int> distinctItemMasterIDs = new HashSet<int>();           
                    for (int i = 0; i < m_oPurchaseOrder.PurchasedPartsGroups.Count; i++)
                    {
                        PurchasedPartsGroup ppg = m_oPurchaseOrder.PurchasedPartsGroups[i];

                        // HashSet.Add returns false for an item master that was already seen, so
                        // each item's vendors are fetched and intersected only once.
                        if (distinctItemMasterIDs.Add(ppg.ItemMasterID))
                        {
                            //Get Part's vendors and savetheir descriptions.
                            List<POVendor> oPaV = m_oDA.GetVendors(ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID);

                            if (oPaV.Count > 0)
                            {
                                if (i == 0)
                                {
                                    selectVendors.AddRange(oPaV);
                                }
                                else
                                {
                                    //intersect available vendors
                                    List<POVendor> vendors = new List<POVendor>();
                                    for (int j = 0; j < oPaV.Count; j++)
                                    {
                                        for (int k = 0; k < selectVendors.Count; k++)
                                        {
                                            if (selectVendors[k].VendorID == oPaV[j].VendorID)
                                            {
                                                // The entry kept is the one already in the running
                                                // list, and the new list follows the order of the
                                                // current item's vendors.
                                                vendors.Add(selectVendors[k]);
                                                break;
                                            }
                                        }
                                    }

                                    if (vendors.Count > 0)
                                    {
                                        selectVendors = vendors;
                                    }
                                    else
                                    {
                                        selectVendors = new List<POVendor>();
                                    }
                                }
                            }
                            else if (i == 0)
                            {
                                selectVendors = m_oDA.GetVendors(0, 0);
                            }
                        }
                    }
                }
                else
                {
                    selectVendors = m_oDA.GetVendors(0, 0);
                }
                // The flag is set whenever the order and its group list exist, whichever branch
                // built the vendor list.
                m_bCreateItemRelationToVendor = true;
            }
            else
            {
                // Without an order or group list, every vendor is offered.
                selectVendors = m_oDA.GetVendors(0, 0);
            }

            return selectVendors;
        }

        /// <summary>
        /// Gets the select branches.
        /// </summary>
        /// <returns>List&lt;POBranch&gt;.</returns>
        private List<POBranch> GetSelectBranches()
        {
            List<POBranch> selectBranches = new List<POBranch>();

            if (m_oPurchaseOrder != null)
            {
                // Branches are intersected the same way as vendors, over distinct item masters.
                // Unlike the vendor list, there is no fallback: if the first group's item has no
                // branches, the list starts empty and stays empty, and later items with no
                // branches are skipped.
                HashSet<int> distinctItemMasterIDs = new HashSet<int>();
                for (int i = 0; i < m_oPurchaseOrder.PurchasedPartsGroups.Count; i++)
                {
                    PurchasedPartsGroup ppg = m_oPurchaseOrder.PurchasedPartsGroups[i];
                    if (distinctItemMasterIDs.Add(ppg.ItemMasterID))
                    {
                        //Get Part's branches.
                        List<POBranch> oPaB = m_oDA.GetBranches(ppg.ItemMasterID);
                        if (oPaB.Count > 0)
                        {
                            if (i == 0)
                            {
                                selectBranches.AddRange(oPaB);
                            }
                            else
                            {
                                //intersect available branches
                                List<POBranch> branches = new List<POBranch>();
                                for (int j = 0; j < oPaB.Count; j++)
                                {
                                    for (int k = 0; k < selectBranches.Count; k++)
                                    {
                                        if (selectBranches[k].BranchID == oPaB[j].BranchID)
                                        {
                                            branches.Add(selectBranches[k]);
                                            break;
                                        }
                                    }
                                }

                                if (branches.Count > 0)
                                {
                                    selectBranches = branches;
                                }
                                else
                                {
                                    selectBranches = new List<POBranch>();
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // With no order loaded, GetBranches(0) supplies the branch list.
                selectBranches = m_oDA.GetBranches(0);
            }

            return selectBranches;
        }

        /// <summary>
        /// Populates the vendors combo.
        /// </summary>
        private void PopulateVendorsCombo()
        {
            // The dirty state is captured before the combo is rebuilt and written back when the
            // previous vendor is selected again, so the reselection ends with the dirty flag as it
            // was before.
            bool flagDirty = HasPOChanged();

            int selectedVendorID = 0;
            if (cboVendors.SelectedItem != null)
            {
                selectedVendorID = ((POVendor)cboVendors.SelectedItem).VendorID;
                // The previous vendor is remembered by ID, and the selection is cleared before
                // Items.Clear; the ID is then matched by VendorID among the freshly fetched vendor
                // objects.
                cboVendors.SelectedItem = null;
            }

            List<POVendor> selectVendors;
            selectVendors = GetSelectVendors();

            // m_oAvailableVendors holds the same list that fills the combo.
            m_oAvailableVendors = selectVendors;

            cboVendors.Items.Clear();

            foreach (POVendor vendor in selectVendors)
            {
                cboVendors.Items.Add(vendor);
                if (vendor.VendorID == selectedVendorID)
                {
                    cboVendors.SelectedItem = vendor;
                    SetFlagIsDirty(flagDirty);
                }
            }

            // Choosing a vendor shipment needs a selected vendor.
            btnChooseVendorShipment.Enabled = cboVendors.SelectedItem != null;
        }

        /// <summary>
        /// Populates the branches list.
        /// </summary>
        private void PopulateBranchesList()
        {
            // As with the vendor combo, the previous branch is matched by BranchID in the new list
            // and the captured dirty flag is written back on a match; unlike the vendor combo, the
            // selection is not cleared first.
            bool flagDirty = HasPOChanged();

            List<POBranch> selectBranches;
            selectBranches = GetSelectBranches();

            int iSelectedBranchID = 0;

            if (cboBranches.SelectedItem != null)
            {
                iSelectedBranchID = ((POBranch)cboBranches.SelectedItem).BranchID;
            }

            cboBranches.Items.Clear();

            foreach (POBranch branch in selectBranches)
            {
                // For stock orders check if the user's branch list contains the branch
                if (m_oPurchaseOrder.PurchaseOrderType == PurchaseOrderType.Stock &&
                    !m_oAppObject.User.ParentBranchList.Contains(branch.ParentBranchID))
                {
                    continue;
                }

                cboBranches.Items.Add(branch);

                // Could be causing a source of bad data, trying to select the same branch with a different branch id
                // And then the PO is saved with bad data.
                if (branch.BranchID == iSelectedBranchID)
                {
                    cboBranches.SelectedItem = branch;
                    SetFlagIsDirty(flagDirty);
                }
            }

            // A lone remaining branch is selected automatically; the dirty flag is written back
            // only when it is the branch that was selected before, and otherwise SetFlagIsDirty is
            // not called.
            if (cboBranches.Items.Count == 1)
            {
                cboBranches.SelectedIndex = 0;

                if (((POBranch)cboBranches.SelectedItem).BranchID == iSelectedBranchID)
                {
                    SetFlagIsDirty(flagDirty);
                }
            }
        }

        /// <summary>
        /// Populates the status combo.
        /// </summary>
        private void PopulateStatusCombo()
        {
            // The status choices depend on the order's status. A pending order offers Pending and
            // Approved, plus Reviewed when approval tiers are on. Any other order offers every
            // status except Pending and PartiallyReceivedClosed, and offers PartiallyReceived only
            // when the order is already PartialFillClosed or PartiallyReceived. The items are enum
            // display strings, so selecting and removing work on those strings.
            comboStatus.Items.Clear();

            if (m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Pending)
            {
                foreach (PurchasedPartStatusEnum status in Enum.GetValues(typeof (PurchasedPartStatusEnum)))
                {
                    if (status == PurchasedPartStatusEnum.PartiallyReceivedClosed ||
                        status == PurchasedPartStatusEnum.Pending)
                    {
                        continue;
                    }
                    if (status == PurchasedPartStatusEnum.PartiallyReceived  && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.PartialFillClosed
                        && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.PartiallyReceived)
                    {
                        continue;
                    }
                    comboStatus.Items.Add(GetEnumDisplayString(status));
                }
            }
            else
            {
                comboStatus.Items.Add(GetEnumDisplayString(PurchasedPartStatusEnum.Pending));
                comboStatus.Items.Add(GetEnumDisplayString(PurchasedPartStatusEnum.Approved));
                if (m_bPOApprovalTiers)
                {
                    comboStatus.Items.Add(GetEnumDisplayString(PurchasedPartStatusEnum.Reviewed));
                }
            }

            // The outstanding checkbox is usable only while the selected status is Approved or
            // ReceivedClosed; otherwise it is unchecked and disabled.
            if (comboStatus.SelectedItem != null)
            {
                if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Approved) ||
                    IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.ReceivedClosed))
                {
                    chkOutstanding.Enabled = true;
                }
                else
                {
                    chkOutstanding.Checked = false;
                    chkOutstanding.Enabled = false;
                }
            }

            // The combo is then set to the order's own status; in the else branch, both partial
            // statuses resolve to their own value.
            if ((m_oPurchaseOrder.Status != PurchasedPartStatusEnum.PartialFillClosed) &&
                (m_oPurchaseOrder.Status != PurchasedPartStatusEnum.PartiallyReceived))
            {
                SelectComboStatusEnumValue(m_oPurchaseOrder.Status);
            }
            else
            {
                if (m_oPurchaseOrder.Status == PurchasedPartStatusEnum.PartiallyReceived)
                {
                    SelectComboStatusEnumValue(PurchasedPartStatusEnum.PartiallyReceived);
                }
                else
                {
                    SelectComboStatusEnumValue(PurchasedPartStatusEnum.PartialFillClosed);
                }
            }

            // Reviewed is removed whenever approval tiers are off, whichever path added it.
            if (!m_bPOApprovalTiers)
            {
                comboStatus.Items.Remove(GetEnumDisplayString(PurchasedPartStatusEnum.Reviewed));
            }
        }

        /// <summary>
        /// Calculates the total part cost.
        /// </summary>
        private void CalculateTotalPartCost()
        {
            // The subtotal is the sum of quantity times base cost over all groups that are not
            // cancelled, including groups flagged for deletion. A ShippingCost equal to
            // double.MinValue means no shipping cost and is left out of the total. For example, 2
            // × 10.00 plus 1 × 5.00 gives a subtotal of 25.00, and shipping of 3.00 makes the
            // total 28.00.
            double dTotalPartCost = 0;
            double dTotal = 0;

            foreach (PurchasedPartsGroup part in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                if (part.Status != PurchasedPartStatusEnum.Cancelled)
                {
                    dTotalPartCost += part.Quantity*part.BaseCost;
                }
            }
            if (m_oPurchaseOrder.ShippingCost != double.MinValue)
            {
                dTotal = dTotalPartCost + m_oPurchaseOrder.ShippingCost;
            }
            else
            {
                dTotal = dTotalPartCost;
            }

            // With vendor discounts enabled, TotalDiscount is added to the total after conversion
            // to single precision, so the sign of the discount decides whether it lowers the
            // total.
            if (m_oDA.SchedulerConfiguration.VendorDiscounts)
            {
                dTotal = dTotal + Convert.ToSingle(m_oPurchaseOrder.TotalDiscount);
            }
            if (cboVendors.SelectedItem != null)
            {
                POVendor selectedVendor = (POVendor) cboVendors.SelectedItem;
                // decimal.MaxValue means the vendor has no cap. Otherwise, a total above the cap
                // sets m_ExceedsVendorMaxTotalCost and shows an error beside the total, and a
                // total within the cap clears both. Neither the flag nor the error changes when no
                // vendor is selected.
                if (selectedVendor.MaxTotalPOCost != decimal.MaxValue &&
                    Convert.ToDecimal(dTotal) > selectedVendor.MaxTotalPOCost)
                {
                    m_ExceedsVendorMaxTotalCost = true;
                    errorProvider1.RightToLeft = true;
                    errorProvider1.SetError(txtTotal, "The total cost of the purchase order exceeds the max total cost set for the vendor of " +
                        selectedVendor.MaxTotalPOCost.ToString("C"));
                }
                else
                {
                    m_ExceedsVendorMaxTotalCost = false;
                    errorProvider1.SetError(txtTotal, String.Empty);
                }
            }

            txtSubtotal.Text = Convert.ToDouble(dTotalPartCost).ToString("$0.00");
            txtTotal.Text = Convert.ToDouble(dTotal).ToString("$0.00");

            if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                // The shipping cost text box is filled only when landed costs are enabled.
                txtShippingCost.Text = Convert.ToDouble(m_oPurchaseOrder.ShippingCost).ToString("$0.00");
            }
        }

        private void SetDefaultVendorFromLineItems()
        {
            // Only dealer systems pick a default vendor. The distinct, non-empty line item IDs of
            // non-stock groups are passed to GetCommonVendorIDForLineItems. A positive result
            // selects the combo vendor with that ID and returns, and leaves the selection as it is
            // when the combo has no such vendor. With no line items the ID stays -1, and that or
            // any other non-positive result clears the selection.
            if (m_oDA.SchedulerConfiguration.DealerSystem)
            {
                List<Guid> lineItemIDs = new List<Guid>();
                foreach (PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
                {
                    if (ppg.Type != PurchaseOrderType.Stock && ppg.LineItemID != Guid.Empty && !lineItemIDs.Contains(ppg.LineItemID))
                    {
                        lineItemIDs.Add(ppg.LineItemID);
                    }
                }
                int commonVendorID = -1;
                if (lineItemIDs.Count > 0)
                {
                    commonVendorID = m_oDA.GetCommonVendorIDForLineItems(lineItemIDs);
                }
                if (commonVendorID > 0)
                {
                    foreach (POVendor item in cboVendors.Items)
                    {
                        if (item.VendorID == commonVendorID)
                        {
                            cboVendors.SelectedItem = item;
                            return;
                        }
                    }
                }
                else
                {
                    cboVendors.SelectedIndex = -1;
                }
            }
        }
       
        #endregion // Methods
    }
}
