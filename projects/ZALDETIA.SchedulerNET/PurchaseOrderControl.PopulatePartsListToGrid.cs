/*
 * Fills the purchase order control's parts grid, vendor combo, branch list and status combo from
 * the current order, and handles deleting and editing a selected part. PopulatePartsListToGrid
 * builds one grid row per entry of a combined list that merges identical purchased parts.
 * DeleteSelectedPart and EditSelectedPart rebuild a combined list and use the selected grid row's
 * index to pick an entry from it. Vendors and branches are narrowed to those linked to the item
 * masters of all the order's parts. After a change, the parts are reordered, the grid is rebuilt,
 * the order status is derived again and the totals are recalculated, in that order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using System.ComponentModel.Design;
using Infragistics.Win.UltraWinGrid;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Errorhandler;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControl : UserControl
    {
        #region populate forms

        /// <summary>
        /// Rebuilds dgvParts from scratch and tries to keep the selected row at the same index. It
        /// fills line numbers, formatted costs, descriptions and dates, and the landed cost when
        /// that feature is on. When no rows are left, it disables the remove, edit and cancel
        /// commands.
        /// </summary>
        private void PopulatePartsListToGrid()
        {
            // Only one of these two counters advances per row, chosen by isStock, so line numbers
            // run 1, 2, 3 over the visible rows in either case.
            int i = 0;
            int lineSequence = 0;
            int index = 0;

            // The grid is built from this grouped list rather than from the raw PurchasedParts, so
            // one row can stand for several merged purchased parts.
            List<PurchasedPart> alist = PurchaseLib.CombineIdenticalPurchasedParts(m_oPurchaseOrder.PurchasedParts, this.PurchaseOrder.IsStock, this.PurchaseOrder.POID);

            // The landed cost control gets the same grouped list before the loop below asks it for
            // per-line totals with CalculateTotalForLine.
            if (m_oSchedulerConfig.LandedCosts)
            {
                landedCostControl1.SetPurchasedPartsGroupList(alist);
            }

            // The selected index is read before Rows.Clear because clearing drops the selection.
            // It is restored by position, not by part: if row 3 was selected and at least 4 rows
            // are rebuilt, row 3 is selected again.
            int selectedIndex = 0;
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                selectedIndex = dgvParts.SelectedRows[0].Index;
            }
            dgvParts.Rows.Clear();

            foreach (PurchasedPart purchasedPart in alist)
            {
                // Parts flagged for deletion get no row and use no line number, so the numbering
                // has no gaps.
                if (!purchasedPart.isFlaggedForDeletion)
                {
                    int newRowIndex = dgvParts.Rows.Add();
                    // The row's Tag holds the combined PurchasedPart it was built from.
                    dgvParts.Rows[newRowIndex].Tag = purchasedPart;
                    // Rows are only appended, so this equals newRowIndex.
                    index = dgvParts.Rows.Count - 1;
                    if (isStock)
                    {
                        i++;

                        dgvParts.Rows[index].Cells["chLineNumber"].Value = i;
                    }
                    else
                    {
                        lineSequence++;

                        dgvParts.Rows[index].Cells["chLineNumber"].Value = lineSequence;
                    }

                    dgvParts.Rows[index].Cells["chPartNumber"].Value = purchasedPart.PartNumber;
                    dgvParts.Rows[index].Cells["chAccountCode"].Value = purchasedPart.GLAccountNumber;
                    // Quantity and purchase unit are joined as text, for example 12 and "EA" give
                    // "12 EA".
                    dgvParts.Rows[index].Cells["chQuantity"].Value = purchasedPart.Quantity + " " + purchasedPart.PurchaseUoM;
                    // "$0.00##" always shows two decimals and at most four: 1.5 shows as "$1.50"
                    // and 1.23456 as "$1.2346".
                    dgvParts.Rows[index].Cells["chCost"].Value = purchasedPart.Cost.ToString("$0.00##");
                    // Extended cost is unit cost times quantity, for example 2.5 × 4 = 10, shown
                    // as "$10.00". It does not include landed cost.
                    double extCost = (purchasedPart.Cost * purchasedPart.Quantity);
                    dgvParts.Rows[index].Cells["chExtendedCost"].Value = extCost.ToString("$0.00");
                    dgvParts.Rows[index].Cells["chDescription"].Value = GetDescription(purchasedPart);
                    // The received column shows the current received quantity and the previously
                    // received quantity together, followed by the purchase unit.
                    dgvParts.Rows[index].Cells["chReceivedQty"].Value = purchasedPart.QuantityReceived + purchasedPart.PreviousQuantityReceived + " " + purchasedPart.PurchaseUoM;
                    dgvParts.Rows[index].Cells["chStatus"].Value = purchasedPart.Status;
                    dgvParts.Rows[index].Cells["chPurchasedPartOrder"].Value = purchasedPart.PurchasedPartOrder;
                    dgvParts.Rows[index].Cells["chComment"].Value = purchasedPart.Comment;
                    dgvParts.Rows[index].Cells["chWONumber"].Value = purchasedPart.WorkOrderNumber;
                    // A null or empty SO number is shown as an empty cell, and the same rule
                    // applies to the sequence number below.
                    if (purchasedPart.SONumber != null && purchasedPart.SONumber.Length > 0)
                        dgvParts.Rows[index].Cells["chSONumber"].Value = purchasedPart.SONumber;
                    else
                        dgvParts.Rows[index].Cells["chSONumber"].Value = string.Empty;
                    if (purchasedPart.PartSequenceNumber != null && purchasedPart.PartSequenceNumber.Length > 0)
                        dgvParts.Rows[index].Cells["chSequence"].Value = purchasedPart.PartSequenceNumber;
                    else
                        dgvParts.Rows[index].Cells["chSequence"].Value = string.Empty;

                    // A null PartExpectedDate means the part has no expected date of its own.
                    // DateTime.MinValue marks that case for the next line.
                    DateTime dtExpecteDate = purchasedPart.PartExpectedDate == null ? DateTime.MinValue : Convert.ToDateTime(purchasedPart.PartExpectedDate["ExpectedReceiveDate"]);
                    // A part without its own expected date shows the order-level date from
                    // dtpExpectedDate. Both cases use the MM/dd/yyyy format.
                    dgvParts.Rows[index].Cells["chExpectedReceiveDate"].Value = dtExpecteDate == DateTime.MinValue ? dtpExpectedDate.Value.ToString("MM/dd/yyyy") : dtExpecteDate.ToString("MM/dd/yyyy");
                    // DateTime.MinValue means the date is not set, so the actual received and
                    // promised dates are then left blank.
                    dgvParts.Rows[index].Cells["chActualReceiveDate"].Value = purchasedPart.ActualReceivedDate == DateTime.MinValue ? "" : purchasedPart.ActualReceivedDate.ToString("MM/dd/yyyy");
                    dgvParts.Rows[index].Cells["chPromisedDate"].Value = purchasedPart.PartPromisedDate == DateTime.MinValue ? "" : purchasedPart.PartPromisedDate.ToString("MM/dd/yyyy");

                    if (m_oSchedulerConfig.LandedCosts)
                    {
                        // The per-line landed cost comes from the landed cost control, which was
                        // given the grouped list above.
                        decimal landedCost = landedCostControl1.CalculateTotalForLine(purchasedPart);
                        dgvParts.Rows[index].Cells["chLandedCost"].Value = landedCost.ToString("$0.00");
                    }
                    dgvParts.Rows[index].Cells["chVolume"].Value = purchasedPart.Volume.ToString();
                    dgvParts.Rows[index].Cells["chWeight"].Value = purchasedPart.Weight.ToString();
                }
            }

            // Selection is restored only when the old index still exists. If the list shrank from
            // 5 rows to 2 and row 3 was selected, no row is selected explicitly.
            if (dgvParts.Rows.Count > 0 && selectedIndex < dgvParts.Rows.Count)
            {
                dgvParts.ClearSelection();
                dgvParts.Rows[selectedIndex].Selected = true;
            }

            dgvParts.Refresh();

            // This only disables the commands. Nothing here enables them again when rows exist.
            if (dgvParts.Rows.Count <= 0)
            {
                tlbRemove.Enabled = false;
                mnuDelete.Enabled = false;
                tlbUpdate.Enabled = false;
                mnuEdit.Enabled = false;
                tlbCancel.Enabled = false;
                mnuCancel.Enabled = false;
            }
        }

        /// <summary>
        /// Shows the order's purchase order number in the text box.
        /// </summary>
        private void PopulatePurchaseOrderLabel()
        {
            txtPurchaseOrderNumber.Text = m_oPurchaseOrder.PurchaseOrderNumber.ToString();
        }


        /// <summary>
        /// Picks a display description for a part. For a new order (POID equal to an empty Guid or
        /// "0"), it takes the first non-empty candidate in the priority lists below, using Length
        /// to test each one. For an existing order, it returns the part's stored Description
        /// unchanged.
        /// </summary>
        private string GetDescription(PurchasedPart pp, string vendorDescription)
        {
            string description = "";


            // Both forms of the empty ID are accepted because GetSelectVendors uses "0" under the
            // FENMERO schema and an empty Guid otherwise.
            if (m_oPurchaseOrder.POID == Guid.Empty.ToString() || m_oPurchaseOrder.POID == "0")
            {
                // NEW PURCHASE ORDER

                // DESCRIPTION PRIORITY for Stock
                // 0. VendorDescription
                // 1. PurchaseDescription
                // 2. Item Master Description

                // DESCRIPTION PRIORITY for PO Lines
                // 0. OH_LINE Description
                // 1. OH_INSTR Description
                // 2. ItemRevision Description
                // 3. VendorDescription
                // 4. PurchaseDescription
                // 5. Item Master Description

                if (m_oPurchaseOrder.IsStock)
                {
                    // For a stock order with an empty vendor description and a purchase
                    // description of "Bolt M8", the result is "Bolt M8", and the item master
                    // description is never consulted.
                    if (vendorDescription.Length > 0)
                        description = vendorDescription;
                    else if (pp.PurchaseDescription.Length > 0)
                        description = pp.PurchaseDescription;
                    else
                        description = pp.ItemMasterDescription;
                }
                else
                {
                    // For a line order, a non-empty line item description always wins, even when a
                    // vendor or purchase description exists.
                    if (pp.LineItemDescription.Length > 0)
                        description = pp.LineItemDescription;
                    else if (pp.PartInstructionDescription.Length > 0)
                        description = pp.PartInstructionDescription;
                    else if (pp.PartDescription.Length > 0)
                        description = pp.PartDescription;
                    else if (vendorDescription.Length > 0)
                        description = vendorDescription;
                    else if (pp.PurchaseDescription.Length > 0)
                        description = pp.PurchaseDescription;
                    else
                        description = pp.ItemMasterDescription;
                }

            }
            else
            {
                // EXISTING PURCHASE ORDER

                description = pp.Description;
            }

            return description;
        }

        // overloaded version of GetDescription pulls the vendor description from the purchasedpart.
        private string GetDescription(PurchasedPart pp)
        {
            return GetDescription(pp, pp.VendorDescription);
        }

        #endregion

        #region utility

        /// <summary>
        /// This method gets available vendors which are having the same item master id.
        /// </summary>
        /// <returns></returns>
        private List<Vendor> GetSelectVendors()
        {
            // Builds the vendors that can supply every part by intersecting each part's vendor
            // list, keyed by VendorID, in part order. For example, part A with vendors {1,2,3} and
            // part B with {2,3,5} give {2,3}.
            Vendors oVendors = new Vendors(m_oDA);
            List<Vendor> vendors = new List<Vendor>();

            if (m_oPurchaseOrder != null && m_oPurchaseOrder.PurchasedParts != null)
            {
                for (int i = 0; i < m_oPurchaseOrder.PurchasedParts.Count; i++)
                {
                    // Vendors are looked up by each part's ItemMasterID, so parts with the same
                    // item master yield the same list.
                    List<Vendor> partVendors = oVendors.GetVendors(((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).ItemMasterID);
                    // A part after the first with no vendor links falls through both branches and
                    // leaves the current list unchanged. With A {1,2,3}, B {2,3} and C with none,
                    // the result stays {2,3}.
                    if (partVendors.Count > 0)
                    {
                        if (i == 0)
                        {
                            // the first part's vendors start the list
                            for (int j = 0; j < partVendors.Count; j++)
                            {
                                vendors.Add(partVendors[j]);
                            }
                        }
                        else
                        {
                            // check the vendors which are existing both on the current list and partVendors, and put them in a third list.
                            // then use the third list as the current list.
                            // when all the parts are done, the list should contain all the vendors that can supply all selected parts.
                            List<Vendor> commonVendors = new List<Vendor>();
                            // The common list follows the order of partVendors. Each VendorID is
                            // added at most once because the inner loop breaks on the first match.
                            for (int k = 0; k < partVendors.Count; k++)
                            {
                                for (int a = 0; a < vendors.Count; a++)
                                {
                                    // commonVendors keeps the Vendor objects from the current list, not
                                    // the ones from partVendors.
                                    if (vendors[a].VendorID == partVendors[k].VendorID)
                                    {
                                        commonVendors.Add(vendors[a]);
                                        break;
                                    }
                                }
                            }

                            // Once the list is empty, every later intersection stays empty, so the
                            // result cannot recover.
                            if (commonVendors.Count > 0)
                            {
                                vendors = commonVendors;
                            }
                            else
                            {
                                // if commonVendors has no items inside, no vendor can supply all selected parts.
                                vendors = new List<Vendor>();
                            }
                        }
                    }
                    else if (i == 0)
                    {
                        // If the first part has no vendor links, the list starts from the vendors
                        // returned for the empty ID. "0" is used under the FENMERO schema and an empty
                        // Guid otherwise.
                        if (m_oSchedulerConfig.UseFENMEROSchema)
                        {
                            vendors = oVendors.GetVendors("0");
                        }
                        else
                        {
                            vendors = oVendors.GetVendors(Guid.Empty.ToString());
                        }
                    }
                }
                // This flag is set whenever the order has a parts collection, even an empty one
                // and whether or not any vendors were found.
                m_bCreateItemReleationToVendor = true;
            }
            else
            {
                // With no order or no parts collection, the combo offers the vendors returned for
                // the empty ID, using the same schema choice as above.
                if (m_oSchedulerConfig.UseFENMEROSchema)
                {
                    vendors = oVendors.GetVendors("0");
                }
                else
                {
                    vendors = oVendors.GetVendors(Guid.Empty.ToString());
                }
            }
            return vendors;
        }//End of GetSelectVendors

        /// <summary>
        /// This method gets available branches based on the item master ids on the parts.
        /// </summary>
        /// <returns></returns>
        private List<POBranch> GetSelectBranches()
        {
            // Intersects branches by BranchID across all parts, the same way GetSelectVendors
            // does. It differs in two ways: a first part with no branches gives no empty-ID
            // fallback, so the result stays empty; and a parts collection with no entries returns
            // an empty list.
            Branches oBranches = new Branches(m_oDA);
            List<POBranch> branches = new List<POBranch>();

            if (m_oPurchaseOrder.PurchasedParts != null)
            {
                for (int i = 0; i < m_oPurchaseOrder.PurchasedParts.Count; i++)
                {
                    // A later part with no branches is skipped and does not narrow the list, but a
                    // first part with none leaves the list empty for good.
                    List<POBranch> partBranches = oBranches.GetBranches(((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).ItemMasterID);
                    if (partBranches.Count > 0)
                    {
                        if (i == 0)
                        {
                            for (int j = 0; j < partBranches.Count; j++)
                            {
                                branches.Add(partBranches[j]);
                            }
                        }
                        else
                        {
                            List<POBranch> commonBranches = new List<POBranch>();
                            for (int k = 0; k < partBranches.Count; k++)
                            {
                                for (int a = 0; a < branches.Count; a++)
                                {
                                    if (branches[a].BranchID == partBranches[k].BranchID)
                                    {
                                        commonBranches.Add(branches[a]);
                                        break;
                                    }
                                }
                            }
                            if (commonBranches.Count > 0)
                            {
                                branches = commonBranches;
                            }
                            else
                            {
                                branches = new List<POBranch>();
                            }
                        }
                    }

                }
            }
            else
            {
                // The empty-ID lookup applies only when the order has no parts collection at all.
                if (m_oSchedulerConfig.UseFENMEROSchema)
                {
                    branches = oBranches.GetBranches("0");
                }
                else
                {
                    branches = oBranches.GetBranches(Guid.Empty.ToString());
                }
            }
            return branches;
        }//End of GetSelectBranches
        
        /// <summary>
        /// Populate Combo with vendors
        /// </summary>
        private void PopulateVendorsCombo()
        {
            // The dirty state is captured before the combo is rebuilt. Re-selecting the previously
            // chosen vendor can raise selection changes, and SetFlagIsDirty(wasDirty) puts the
            // flag back to what it was.
            bool wasDirty = HasPOChanged();

            string spvID = "";
            // The selection is remembered by VendorID because the combo is refilled with the
            // Vendor objects from a new lookup.
            if (cboVendors.SelectedItem != null)
            {
                spvID = ((Vendor)cboVendors.SelectedItem).VendorID;
            }

            List<Vendor> vendors = GetSelectVendors();
            cboVendors.Items.Clear();
            foreach (Vendor v in vendors)
            {
                cboVendors.Items.Add(v);
                // If the previous vendor is not among the new list, no vendor is selected after
                // Items.Clear.
                if (v.VendorID == spvID)
                {
                    cboVendors.SelectedItem = v;
                    SetFlagIsDirty(wasDirty);
                }
            }
        }//End of PopulateVendorsCombo
        
        /// <summary>
        /// Populate List with branches
        /// </summary>
        private void PopulateBranchesList()
        {
            // The dirty flag is saved before the rebuild, as in PopulateVendorsCombo, and restored
            // when the previous branch is re-selected.
            bool wasDirty = HasPOChanged();
            List<POBranch> branches = GetSelectBranches();
            string selectedBranch = "";

            if (lvwBranches.SelectedItems != null && lvwBranches.SelectedItems.Count > 0)
            {
                // The item's Tag holds the BranchID, so the selection is remembered by ID.
                selectedBranch = lvwBranches.SelectedItems[0].Tag.ToString();
            }

            // BeginUpdate and EndUpdate hold off repainting while the list is cleared and
            // refilled.
            lvwBranches.BeginUpdate();
            lvwBranches.Items.Clear();

            foreach (POBranch branch in branches)
            {
                // Stock orders show only branches whose ParentBranchID is in the user's
                // ParentBranchList. Other orders show every branch returned.
                if(!isStock || m_oAppObject.User.ParentBranchList.Contains(branch.ParentBranchID))
                {
                    string[] items = { branch.Name, branch.Address1, branch.Address2, branch.City, branch.State, branch.Zip };
                    ListViewItem anItem = new ListViewItem(items);

                    anItem.Tag = branch.BranchID;
                    lvwBranches.Items.Add(anItem);

                    if (branch.BranchID == selectedBranch)
                    {
                        anItem.Selected = true;
                        SetFlagIsDirty(wasDirty);
                    }
                }
            }

            // A single remaining branch is selected automatically. The dirty flag is restored only
            // when that branch was already the selected one, so auto-selecting a different branch
            // keeps its effect on the flag.
            if (lvwBranches.Items.Count == 1)
            {
                lvwBranches.Items[0].Selected = true;
                if ((string)lvwBranches.Items[0].Tag == selectedBranch)
                {
                    SetFlagIsDirty(wasDirty);
                }
            }

            lvwBranches.EndUpdate();
        }//End of PopulateBranchesList

        /// <summary>
        /// Populate Combo with status
        /// </summary>
        private void PopulateStatusCombo()
        {
            // Rebuilds the status choices from the order's status, then sets chkOutstanding from
            // the selected item.
            comboStatus.Items.Clear();

            // For an order past New, every status except New is offered, and Received is shown as
            // the string "Closed". The combo therefore mixes enum values with one string, and
            // ResetPurchasedPartStatus selects "Closed" by that same string.
            if (m_oPurchaseOrder.PurchasedPartStatusEnum != PurchasedPartStatusEnum.New)
            {
                foreach (PurchasedPartStatusEnum status in Enum.GetValues(typeof(PurchasedPartStatusEnum)))
                {
                    if (status != PurchasedPartStatusEnum.New)
                    {
                        if (status == PurchasedPartStatusEnum.Received)
                        {
                            comboStatus.Items.Add("Closed");
                        }
                        else
                        {
                            comboStatus.Items.Add(status);
                        }
                    }
                }
            }
            else
            {
                // A New order can only stay New or move to Open.
                comboStatus.Items.Add(PurchasedPartStatusEnum.New);
                comboStatus.Items.Add(PurchasedPartStatusEnum.Open);
            }

            if (comboStatus.SelectedItem != null)
            {
                // Comparing by ToString works whether the selected item is an enum value or the
                // "Closed" string. The outstanding box is usable only for Open and
                // PartialReceived; otherwise it is unchecked and disabled.
                if (comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.Open.ToString() || comboStatus.SelectedItem.ToString() == PurchasedPartStatusEnum.PartialReceived.ToString())
                {
                    chkOutstanding.Enabled = true;
                }
                else
                {
                    chkOutstanding.Checked = false;
                    chkOutstanding.Enabled = false;
                }
            }
        }//End of PopulateStatusCombo

        /// <summary>
        /// Calculate this order costs.
        /// </summary>
        private void CalculateTotalPartCost()
        {
            // Sums quantity × cost over all parts that are not cancelled, adds the shipping cost
            // when one is set, and writes both figures as currency text.
            double dSubtotal=0;
            double dTotal=0;
            foreach (PurchasedPart pp in m_oPurchaseOrder.PurchasedParts)
            {
                if(pp.Status != PurchasedPartStatusEnum.Cancelled)
                    dSubtotal += pp.Quantity * pp.Cost;
            }

            // -9999 marks a missing shipping cost. A subtotal of 100 with shipping 15 gives a
            // total of 115, and with -9999 the total stays 100.
            if (m_oPurchaseOrder.ShippingCost != -9999)
            {
                dTotal = dSubtotal + m_oPurchaseOrder.ShippingCost;
            }
            else
            {
                dTotal = dSubtotal;
            }

            txtSubtotal.Text = Convert.ToDouble(dSubtotal).ToString("$0.00");
            txtTotal.Text = Convert.ToDouble(dTotal).ToString("$0.00");
            if (m_oSchedulerConfig.LandedCosts)
            {
                // The shipping cost box is filled only when landed costs are on.
                txtShippingCost.Text = Convert.ToDouble(m_oPurchaseOrder.ShippingCost).ToString("$0.00");
            }
        }

        /// <summary>
        /// For dealer systems and non-stock orders only, pre-selects the vendor that the data layer
        /// reports as common to all of the order's line items.
        /// </summary>
        private void SetDefaultVendorFromLineItems()
        {
            if (m_oSchedulerConfig.DealerSystem && !isStock)
            {
                List<Guid> LineItemIDs = new List<Guid>();
                foreach (PurchasedPart pp in m_oPurchaseOrder.PurchasedPartsList)
                {
                    // Collects distinct line item IDs, skipping parts whose LineItemID is the
                    // empty Guid, before asking the data layer for a common vendor.
                    if (pp.LineItemID != Guid.Empty.ToString() && !LineItemIDs.Contains(new Guid(pp.LineItemID)))
                        LineItemIDs.Add(new Guid(pp.LineItemID));
                }
                int iLinesCommonVendor = this.m_oDA.GetCommonVendorIDForLineItems(LineItemIDs);
                // A positive ID selects the combo vendor whose VendorID string matches it. If no
                // vendor in the combo matches, the current selection is left unchanged; zero or
                // less clears the selection.
                if (iLinesCommonVendor > 0)
                {
                    foreach (Vendor v in this.cboVendors.Items)
                    {
                        if (v.VendorID == iLinesCommonVendor.ToString())
                        {
                            this.cboVendors.SelectedItem = v;
                            break;
                        }
                    }
                }
                else
                {
                    this.cboVendors.SelectedIndex = -1;
                }
            }
        }
        #endregion

        #region process event

        /// <summary>
        /// Delete a part from the purchase order
        /// </summary>
        private void DeleteSelectedPart()
        {
            // Any exception during the delete is shown in the error handler dialog instead of
            // propagating to the caller.
            try
            {
                // The selected row index is used as an index into the combined list built on the
                // next line.
                int iSelectedPart = GetSelectedPart();
                if (iSelectedPart != -1)
                {
                    List<PurchasedPart> alist = PurchaseLib.CombineIdenticalPurchasedParts(m_oPurchaseOrder.PurchasedParts);
                    PurchasedPart pPart = alist[iSelectedPart];

                    // Every raw part that matches the selected entry on part number, trimmed
                    // description and LineItemID is handled. Whether it is deleted or removed is
                    // decided by the selected entry's isNewPurchasedPart flag, not the raw part's.
                    for (int i = 0; i < m_oPurchaseOrder.PurchasedParts.Count; i++)
                    {
                        if (((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).PartNumber == pPart.PartNumber &&
                            ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).Description.Trim() == pPart.Description.Trim() &&
                            ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).LineItemID == pPart.LineItemID && !pPart.isNewPurchasedPart)
                        {
                            ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).Reintegrate = true;
                            ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).Delete();
                        }
                        // New parts have nothing stored yet, so they are taken out of the
                        // collection rather than marked with Delete().
                        if (pPart.isNewPurchasedPart && ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).PartNumber == pPart.PartNumber &&
                            ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).Description.Trim() == pPart.Description.Trim() &&
                            ((PurchasedPart)m_oPurchaseOrder.PurchasedParts[i]).LineItemID == pPart.LineItemID)
                        {
                            // just remove it
                            m_oPurchaseOrder.PurchasedParts.RemoveAt(i);
                            // m_aInventoryItems is removed at the same index, so it is expected to
                            // run in step with PurchasedParts.
                            if (m_aInventoryItems != null)
                            {
                                m_aInventoryItems.RemoveAt(i);
                            }
                            // Stepping back makes the loop check the part that shifted into slot i
                            // after RemoveAt.
                            i--;
                        }

                    }

                    // The grid is rebuilt after reordering, and the status and totals are then
                    // recomputed from the updated collection.
                    ReorderDeletedPurchasedPart();
                    PopulatePartsListToGrid();
                    ResetPurchasedPartStatus();
                    CalculateTotalPartCost();
                }
                // The landed cost grid is refreshed even when no row was selected.
                if (m_oSchedulerConfig.LandedCosts)
                {
                    landedCostControl1.RefreshGrid();
                }
            }
            catch (Exception ex)
            {
                ZALDETIA.Errorhandler.ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                oErr.ShowDialog();
                oErr.Dispose();
            }
        }//End of DeleteSelectedPart

        /// <summary>
        /// This method reset all the purchased part status based on the part status.
        /// </summary>
        private void ResetPurchasedPartStatus()
        {
            // Counts the statuses of parts that are not flagged for deletion, then sets the
            // order-level status in comboStatus.
            int iCancelled = 0;
            int iItemNew = 0;
            int iTotal = 0;
            int iOpen = 0;
            int iPartialReceived = 0;
            int iReceived = 0;
            foreach (PurchasedPart pp in m_oPurchaseOrder.PurchasedParts)
            {
                if (!pp.isFlaggedForDeletion)
                {
                    iTotal++;
                    if (pp.Status == PurchasedPartStatusEnum.Received)
                    {
                        iReceived++;
                    }
                    else if (pp.Status == PurchasedPartStatusEnum.New)
                    {
                        iItemNew++;
                    }
                    else if (pp.Status == PurchasedPartStatusEnum.Open)
                    {
                        iOpen++;
                    }
                    else if (pp.Status == PurchasedPartStatusEnum.PartialReceived)
                    {
                        iPartialReceived++;
                    }
                    else if (pp.Status == PurchasedPartStatusEnum.Cancelled)
                    {
                        iCancelled++;
                    }
                }

            }

            // Closed when every part that is not cancelled is received. With 5 parts, 1 cancelled
            // and 4 received, 4 >= 4 gives Closed.
            if (iReceived > 0 && iReceived >= (iTotal - iCancelled))
            {
                comboStatus.SelectedItem = "Closed";
            }
            else if ((iReceived >= 1 && (iOpen > 0 || iItemNew > 0)) || iPartialReceived > 0)
            {
                comboStatus.SelectedItem = PurchasedPartStatusEnum.PartialReceived;
            }
            else if (iCancelled == iTotal)
            {
                comboStatus.SelectedItem = PurchasedPartStatusEnum.Cancelled;
            }
            else
            {
                comboStatus.SelectedItem = PurchasedPartStatusEnum.Open;
            }
        }//End of ResetPurchasedPartStatus

        /// <summary>
        /// Get selected purchased part
        /// </summary>
        /// <returns></returns>
        private int GetSelectedPart()
        {
            // Returns the index of the first selected row, or -1 when no row is selected.
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                return dgvParts.SelectedRows[0].Index;
            }

            return -1;
        }//End of GetSelectedPart

        /// <summary>
        /// returns true if the part is new
        /// </summary>
        /// <param name="part"></param>
        /// <returns></returns>
        private bool IsNewItem(PurchasedPart part)
        {
            // A stock part counts as new when its status is New. Any other part counts as new when
            // its SequenceNumber equals string.Empty, so a null sequence number is treated as not
            // new.
            bool isnew = false;

            if (isStock)
            {
                if (part.Status == PurchasedPartStatusEnum.New)
                {
                    isnew = true;
                }
                else
                {
                    isnew = false;
                }

            }
            else
            {
                if (part.SequenceNumber == string.Empty)
                {
                    isnew = true;
                }
                else
                {
                    isnew = false;
                }
            }

            return isnew;
        }

        private bool LatestPurchaseLotForLineIsNew(int iPurchasedPartsGroupsID)
        {
            bool bIsNew = false;

            // Scanning backwards makes the last lot in PurchaseLots for the group decide the
            // result. A group with no lots returns false.
            for(int i = this.m_oPurchaseOrder.PurchaseLots.Count - 1; i >= 0; i--)
            {
                if(this.m_oPurchaseOrder.PurchaseLots[i].PurchasedPartsGroupsID == iPurchasedPartsGroupsID)
                {
                    bIsNew = m_oPurchaseOrder.PurchaseLots[i].IsNew();
                    break;
                }
            }

            return bIsNew;
        }

        /// <summary>
        /// Edit a part from the purchase order
        /// </summary>
        private void EditSelectedPart()
        {
            // Opens frmPurchasedPart for the selected combined line and passes the dialog's
            // results to UpdateEditedPart unless the dialog was cancelled.
            CheckStatusPO();
            int iSelectedPart = GetSelectedPart();
            if (iSelectedPart != -1)
            {
                List<PurchasedPart> parts = PurchaseLib.CombineIdenticalPurchasedParts(m_oPurchaseOrder.PurchasedParts, this.isStock, m_oPurchaseOrder.POID);

                PurchasedPart purchasedPart = (PurchasedPart)parts[iSelectedPart].Clone();
                // Cancelled lines cannot be edited. This return also skips SetControlState, the
                // landed cost refresh and the cursor reset below.
                if (purchasedPart.Status == PurchasedPartStatusEnum.Cancelled)
                {
                    return;
                }

                ItemLocation itemLocation = null;

                TempDataAccess localDB = new TempDataAccess(m_oDA);

                // The item location comes from the shipping address when one is set, using the
                // same empty-Guid-or-"0" test as GetDescription; otherwise it comes from the
                // selected branch. Without either, the user is asked to choose an address and
                // focus moves to the branch list.
                if (m_oPurchaseOrder.ShippingAddressID != Guid.Empty.ToString() && m_oPurchaseOrder.ShippingAddressID != "0")
                {
                    itemLocation = localDB.GetItemLocation(m_oPurchaseOrder.ShippingAddressID, purchasedPart.ItemMasterID);
                }
                else if (lvwBranches.SelectedItems.Count > 0)
                {
                    itemLocation = localDB.GetItemLocation(Convert.ToString(lvwBranches.SelectedItems[0].Tag), purchasedPart.ItemMasterID);
                }

                if (itemLocation != null)
                {
                    frmPurchasedPart frmPart = new frmPurchasedPart(this.ParentForm.Icon, (!isSelectedStatusNone()) || (!isStock), IsNewItem(purchasedPart), m_oPurchaseOrder, purchasedPart, m_bInternalRequisition,
                        itemLocation.FixedReorderQuantity, itemLocation.MinimumReorderQuantity, dtpExpectedDate.Value, m_oAppObject, m_oDA, this);

                    frmPart.WorkOrderNumberVisible = isStock;
                    // A new reception can be created only when the order has no lots yet or when
                    // the latest lot for this line's group is not new.
                    frmPart.CanCreateNewReception = m_oPurchaseOrder.PurchaseLots.Count == 0 || !LatestPurchaseLotForLineIsNew(purchasedPart.PurchasedPartsGroupsID);
                    frmPart.ShowDialog();
                    // Any result other than Cancel applies the dialog's values.
                    if (frmPart.DialogResult != DialogResult.Cancel)
                    {
                        UpdateEditedPart(purchasedPart, frmPart.Cost, frmPart.Description, frmPart.Status, frmPart.PartPromisedDate, frmPart.PurchaseUoM, 
                            frmPart.ConversionFactor, frmPart.DefaultPurchaseConversionFactor, frmPart.IsOutstanding, frmPart.UpdateAllComments, frmPart.Comment,
                            frmPart.WorkOrderNumber, frmPart.ReceivedQuantity, frmPart.IsNewReception, frmPart.PartExpectedDate, frmPart.IsOverwriteExpectedDate,
                            frmPart.VendorPartNumber, frmPart.Quantity, frmPart.GLAccountNumber);
                    }
                }
                else
                {
                    ZALDETIABox.Show("Please choose Shipping Address", "Purchase Order", MessageBoxButtons.OK);
                    this.lvwBranches.Select();
                }

                SetControlState();

                if (m_oSchedulerConfig.LandedCosts)
                {
                    landedCostControl1.RefreshGrid();

                    foreach (PurchaseLot lot in m_oPurchaseOrder.PurchaseLots.FilteredList(purchasedPart.ItemMasterID, purchasedPart.PurchasedPartsGroupsID))
                    {
                        // The landed cost per unit is the line total divided by quantity ×
                        // conversion factor. For example, 120 / (10 × 12) gives 1.00 for each lot
                        // of this item and group.
                        lot.LandedCost = landedCostControl1.CalculateTotalForLine(purchasedPart) / Convert.ToDecimal(purchasedPart.Quantity * purchasedPart.ConversionFactor);
                    }

                }
            }
            Cursor = Cursors.Default;
        }//End of EditSelectedPart
        #endregion
    }
}
