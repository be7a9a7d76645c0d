/*
 * Runs the parts grid of the purchase order control: cancelling and uncancelling part groups,
 * moving lines with the toolbar or by typed line numbers, writing grid cell edits back to the
 * purchased parts group kept in each row's Tag, and reacting to currency, landed cost, discount
 * and header field changes. The form and the model are tied together by m_oPurchaseOrder, the
 * dgvParts rows and their Tags, and SetFlagIsDirty. CellBeginEdit saves the old cell text in
 * m_sPartsCellCurrentValue and sets m_ManualEditHasStarted. CellEndEdit compares against that
 * saved text, and OkToContinue runs ReorderPartListManually to validate line numbers and clear the
 * flag before a move or a save can go ahead. Any group whose data changes gets Reintegrate set,
 * which HavePartsChanged reads and ResetPartIntegration clears.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControlRevised : UserControl
    {
     #region Parts Grid and Page Management
        /// <summary>
        /// Works as a toggle driven by the target's status. If the target is not Canceled, the
        /// saved group with the same ID is marked canceled and unsaved groups matching on PartCode,
        /// trimmed Description and LineItemID are collected for removal. If it is already Canceled,
        /// only the saved match is restored. The grid, statuses and totals are refreshed afterwards
        /// even when the group list is null.
        /// </summary>
        private void CancelPart(CommonLibrary.Purchasing.PurchasedPartsGroup ppgToCancel)
        {
            // Indexes are gathered during the forward scan instead of being removed on the spot,
            // because RemoveAt inside the for loop would shift the later items and the loop would
            // skip one.
            List<int> purchasedPartsGroupsToDelete = new List<int>();
            if (m_oPurchaseOrder.PurchasedPartsGroups != null)
            {
                for (int i = 0; i < m_oPurchaseOrder.PurchasedPartsGroups.Count; i++)
                {
                    CommonLibrary.Purchasing.PurchasedPartsGroup purchasedPartsGroup = m_oPurchaseOrder.PurchasedPartsGroups[i];

                    // The test reads the target, not the loop item, so every item in the pass is
                    // handled in the same direction (all cancel or all restore).
                    if (ppgToCancel.Status != CommonLibrary.Scheduling.PurchasedPartStatusEnum.Canceled) //marking as canceled
                    {
                        //update the part in the PurchasedPartsGroups that it should be cancelled
                        if (!purchasedPartsGroup.IsNew && purchasedPartsGroup.PurchasedPartsGroupID == ppgToCancel.PurchasedPartsGroupID)
                        {
                            purchasedPartsGroup.UpdateCanceledStatus(true);
                            purchasedPartsGroup.Reintegrate = true;
                            // The canceled group's QuantityValidated is reset to null, leaving it
                            // without a validation result after the status change.
                            purchasedPartsGroup.QuantityValidated = null;
                        }

                        // remove any new parts that have same part information in the PurchasedPartsGroups that should be cancelled
                        if (purchasedPartsGroup.IsNew && purchasedPartsGroup.PartCode == ppgToCancel.PartCode &&
                            purchasedPartsGroup.Description.Trim() == ppgToCancel.Description.Trim() && purchasedPartsGroup.LineItemID == ppgToCancel.LineItemID)
                        {
                            // Because i only increases, this list is filled in ascending order,
                            // for example [2, 5].
                            purchasedPartsGroupsToDelete.Add(i);
                        }
                    }
                    else  //unchanceling part
                    {
                        //restore the part so that it is not cancelled
                        if (!purchasedPartsGroup.IsNew && purchasedPartsGroup.PurchasedPartsGroupID == ppgToCancel.PurchasedPartsGroupID)
                        {
                            purchasedPartsGroup.UpdateCanceledStatus(false);
                            purchasedPartsGroup.Reintegrate = true;
                        }
                    }
                }

                // now remove all the saved unincorporated cancelled parts if possible
                if (purchasedPartsGroupsToDelete.Count > 0)
                {
                    // delete the item backward to avoid mismatch
                    for (int i = purchasedPartsGroupsToDelete.Count - 1; i >= 0; i--)
                    {
                        // Walking the list from the end removes the highest index first. With [2,
                        // 5], removing 5 and then 2 hits the right items; removing 2 first would
                        // shift the item at 5 down to 4.
                        int index = purchasedPartsGroupsToDelete[i];

                        m_oPurchaseOrder.PurchasedPartsGroups.RemoveAt(index);
                    }
                }
            }

            // Rebuilds the rows from the model so that removed groups disappear and the cancel or
            // restore status shows.
            PopulatePurchasedPartsGroupsToGrid();

            ResetPurchasedPartStatus(); // do it after repopulation

            // Runs after the removals and the repopulation, so it works on the final group list.
            CalculateTotalPartCost();
        }

        /// <summary>
        /// Copies the invoice text into the model on every change, so the model always holds what
        /// is on screen.
        /// </summary>
        void txtVendorInvoice_TextChanged(object sender, EventArgs e)
        {
            SetFlagIsDirty(true);
            m_oPurchaseOrder.VendorInvoiceNumber = txtVendorInvoice.Text;
        }


        /// <summary>
        /// The confirmation is only asked when the button caption reads "UnCancel" and the PO was
        /// originally Canceled. Choosing Cancel returns without touching the part. Choosing OK
        /// toggles the part and then runs save and close. In every other case the part is toggled
        /// and nothing is saved.
        /// </summary>
        private void mnuCancel_Click(object sender, EventArgs e)
        {
            bool autoSaveNeeded = false;
            // The toolbar caption serves as the test for whether this click uncancels.
            if (tlbCancel.Text == "UnCancel" && m_PurchaseOrderOriginalStatus  == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Canceled)
            {
                // ask the client if save is desired
                var result = MessageBox.Show("You have uncancelled a line in a cancelled PO. To ensure the PO is in the correct status, the form will save and close. Reopen the PO to make further changes." +
                                             "\nClick OK to proceed or Cancel to go back.", "Uncancel confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation);
                if (result == DialogResult.OK)
                {
                    autoSaveNeeded = true;
                }
                else
                {
                    return;
                }
            }

            CancelSelectedPart();

            if (autoSaveNeeded)
            {
                // Null sender and args are enough here because the save handler reads neither.
                btnSaveAndClose_Click(null, null);
            }
        }

        /// <summary>
        /// Only marks the form dirty; unlike the vendor invoice handler, it does not copy the
        /// comment text into the model.
        /// </summary>
        void txtComment_TextChanged(object sender, EventArgs e)
        {
            SetFlagIsDirty(true);
        }

        void dtpVendorHoldDate_ValueChanged(object sender, EventArgs e)
        {
            SetFlagIsDirty(true);
        }

        /// <summary>
        /// Pending manual line edits must pass OkToContinue before anything is saved; if they are
        /// rejected, nothing is saved. The discount and landed cost grids are refreshed only when
        /// those features are turned on in the configuration, then SaveData(true) runs.
        /// </summary>
        void btnSaveAndClose_Click(object sender, EventArgs e)
        {
            if (OkToContinue())
            {
                if (m_oDA.SchedulerConfiguration.VendorDiscounts)
                {
                    discountControl1.RefreshGrid();
                }
                if (m_oDA.SchedulerConfiguration.LandedCosts)
                {
                    landedCostControl1.RefreshGrid();
                }
                SaveData(true);
            }
        }

        /// <summary>
        /// Does nothing during the initial load. For a saved PO, a change to a different currency
        /// asks first. Yes recomputes the quantities of received groups and then stores the new
        /// currency. No stores the currency only. Cancel puts the combo back to the current
        /// CurrencyID. For a new PO the selection is copied straight into the model with no prompt
        /// and no dirty flag.
        /// </summary>
        void cboCurrencies_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_InitialLoadInProgress)
            {
                if (!m_oPurchaseOrder.IsNew)
                {
                    if (cboCurrencies.SelectedValue != null)
                    {
                        // Picking the currency that is already stored falls through without a
                        // prompt or a dirty flag.
                        if (m_oPurchaseOrder.CurrencyID != Convert.ToInt32(cboCurrencies.SelectedValue))
                        {
                            // The dirty flag is set before the question is asked, so it stays set
                            // even when the user then chooses Cancel.
                            SetFlagIsDirty(true);
                            DialogResult dr = MessageBox.Show("The currency is being changed. Would you like to update the purchase lots for this purchase order to use the new currency?",
                                this.ParentForm.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                            if (dr != DialogResult.Cancel)
                            {
                                if (dr == DialogResult.Yes)
                                {
                                    // Only Received and PartiallyReceived groups are recomputed;
                                    // groups in other statuses keep their values.
                                    foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
                                    {
                                        if (ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.Received
                                            || ppg.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.PartiallyReceived)
                                        {
                                            // The total received is the earlier quantity plus the
                                            // current one, for example 4 earlier plus 6 now gives
                                            // 10. It is passed along with the unchanged ordered
                                            // Quantity.
                                            double newQtyReceived = ppg.PreviousQuantityReceived + ppg.QuantityReceived;
                                            PurchasingClassLibrary.UpdatePurchasedPartsGroupQuantities(m_oPurchaseOrder, ppg, m_oDA, ppg.Quantity, newQtyReceived, false);
                                        }
                                    }
                                }
                                m_oPurchaseOrder.CurrencyID = Convert.ToInt32(cboCurrencies.SelectedValue);
                                m_oPurchaseOrder.CurrencyName = cboCurrencies.Text;
                            }
                            else
                            {
                                // Putting SelectedValue back raises this handler again, but the
                                // selected value then equals CurrencyID, so the inner comparison
                                // stops a second prompt.
                                cboCurrencies.SelectedValue = m_oPurchaseOrder.CurrencyID;
                            }
                        }
                    }
                    else
                    {
                        // An empty selection on a saved PO clears the currency to ID 0 with an
                        // empty name, and this path marks the form dirty.
                        SetFlagIsDirty(true);
                        m_oPurchaseOrder.CurrencyID = 0;
                        m_oPurchaseOrder.CurrencyName = string.Empty;
                    }
                }
                else
                {
                    // A new PO takes the selection without a question; there are no saved lots to
                    // update yet.
                    if (cboCurrencies.SelectedValue != null)
                    {
                        m_oPurchaseOrder.CurrencyID = Convert.ToInt32(cboCurrencies.SelectedValue);
                        m_oPurchaseOrder.CurrencyName = cboCurrencies.Text;
                    }
                    else
                    {
                        m_oPurchaseOrder.CurrencyID = 0;
                        m_oPurchaseOrder.CurrencyName = string.Empty;

                    }
                }
            }
        }

        void chkOutstanding_CheckedChanged(object sender, EventArgs e)
        {
            // A change to this box only marks the form dirty; its value is not written to the
            // model in this handler.
            SetFlagIsDirty(true);
        }

        private void tlbMoveUp_Click(object sender, EventArgs e)
        {
            MoveLineByOne(CommonLibrary.Purchasing.DirectionToMove.UP);
        }

        private void tlbMoveDown_Click(object sender, EventArgs e)
        {
            MoveLineByOne(CommonLibrary.Purchasing.DirectionToMove.DOWN);
        }

        /// <summary>
        /// While a manual grid edit is pending, a click only validates and re-sorts that edit
        /// through OkToContinue and then returns, so no move happens on that click. One selected
        /// row is swapped with its neighbour; several selected rows are moved as a block; with no
        /// selection nothing happens.
        /// </summary>
        private void MoveLineByOne(CommonLibrary.Purchasing.DirectionToMove direction)
        {
            if (m_ManualEditHasStarted)
            {
                OkToContinue();
                return;
            }

            //from the grid get the sorted part orders of selected rows
            List<int> selectedRows = GetSelectedPartGroupIndexes();

            // The returned values are used directly as grid row indexes below.
            if (selectedRows.Count == 1)    //handle selection of only one row
            {
                int selectedPartOrder = selectedRows[0];

                // Row 0 cannot move up. For example, a selected index of 3 swaps rows 2 and 3, and
                // the highlight follows the part to row 2.
                if (direction == CommonLibrary.Purchasing.DirectionToMove.UP && selectedPartOrder > 0) //moving up one line
                {
                    SwapRows(selectedPartOrder - 1, selectedPartOrder); //not zero-based
                    //swap row selection
                    dgvParts.Rows[selectedPartOrder].Selected = false;
                    // SwapRows has already re-sorted the grid, so the selection flags are set on
                    // the rows that now sit at these two positions.
                    dgvParts.Rows[selectedPartOrder - 1].Selected = true;
                }
                else if (direction == CommonLibrary.Purchasing.DirectionToMove.DOWN && selectedPartOrder < dgvParts.RowCount - 1)    //moving down one line
                {
                    // The last row, at index RowCount - 1, cannot move down; otherwise the row and
                    // the one below it are swapped.
                    SwapRows(selectedPartOrder, selectedPartOrder + 1);
                    //swap row selection
                    dgvParts.Rows[selectedPartOrder].Selected = false;
                    dgvParts.Rows[selectedPartOrder + 1].Selected = true;
                }
            }
            else if (selectedRows.Count > 1)    //handle selection of multiple rows  
            {
                MoveMultipleRows(selectedRows, direction);
            }
        }

        /// <summary>
        /// This methods mimic moving parts within Excel. The selected rows will be moved in a group NOT individually.
        /// </summary>
        /// <param name="selectedRows">List contains part orders of the selected rows</param>
        /// <param name="direction">enum specifies which direction to move the part</param>
        private void MoveMultipleRows(List<int> selectedRows, CommonLibrary.Purchasing.DirectionToMove direction)
        {
            //sort the selected Part Orders to be sure all rows are ascending order
            selectedRows.Sort();

            // Trace for six rows numbered 1-6 with rows 2 and 4 selected: row 1 becomes 4, row 2
            // becomes 2, row 3 becomes 5 and row 4 becomes 3. The sorted order is then rows 0, 2,
            // 4, 1, 3, 5, so the selected rows gather above the row that was just above them.
            if (direction == CommonLibrary.Purchasing.DirectionToMove.UP)
            {
                // Line numbers are computed from row positions, taking line = index + 1, so the
                // grid is expected to be in line-number order when this method is called.
                int minOrder = selectedRows[0];
                //if the min part is not at the top, move down the part above the multiple-row-selection
                if (minOrder > 0)
                {
                    TormeVex.Purchasing.PurchasedPartsGroup oppNeedMoveDown = (TormeVex.Purchasing.PurchasedPartsGroup)dgvParts.Rows[minOrder - 1].Tag;
                    // The row above the block is pushed to just past the selected rows: minOrder +
                    // count, for example 2 + 2 = 4.
                    ChangePartOrder(oppNeedMoveDown, minOrder + selectedRows.Count);
                    dgvParts["chLineNumber", minOrder - 1].Value = minOrder + selectedRows.Count;
                }

                // At the top (minOrder 0), Max keeps the first selected line at 1 instead of 0.
                int selectedOrder = Math.Max(minOrder - 1, 0);
                // Unselected rows inside the selection span are placed after both the selected
                // rows and the row that was pushed down.
                int unselectedOrder = minOrder + selectedRows.Count;

                //move selected rows in the order of grid orders and the min part to be the first part
                for (int i = minOrder; i <= selectedRows[selectedRows.Count - 1]; i++)
                {
                    if (dgvParts.Rows[i].Selected)
                    {
                        CommonLibrary.Purchasing.PurchasedPartsGroup ppgSelected = (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.Rows[i].Tag;
                        // Selected rows get consecutive line numbers in the order they appear in
                        // the grid.
                        ChangePartOrder(ppgSelected, selectedOrder + 1);
                        dgvParts["chLineNumber", i].Value = selectedOrder + 1;
                        selectedOrder++;
                    }
                    else
                    {
                        CommonLibrary.Purchasing.PurchasedPartsGroup ppgUnselected = (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.Rows[i].Tag;
                        ChangePartOrder(ppgUnselected, unselectedOrder + 1);
                        dgvParts["chLineNumber", i].Value = unselectedOrder + 1;
                        unselectedOrder++;
                    }
                }
            }
            else    //DirectionToMove.DOWN
            {
                // Mirror of the upward case. With rows 1 and 3 selected out of six, row 4 becomes
                // 3, row 3 becomes 5, row 2 becomes 2 and row 1 becomes 4. The sorted order is
                // rows 0, 2, 4, 1, 3, 5.
                int maxOrder = selectedRows[selectedRows.Count - 1];
                //if the max part is not at the bottom, move up the part below the multiple-row-selection
                if (maxOrder < dgvParts.Rows.Count - 1)
                {
                    TormeVex.Purchasing.PurchasedPartsGroup oppNeedMoveUp = (TormeVex.Purchasing.PurchasedPartsGroup)dgvParts.Rows[maxOrder + 1].Tag;
                    // The row below the block moves up by the number of selected rows, for example
                    // PartOrder 5 - 2 = 3.
                    ChangePartOrder(oppNeedMoveUp, oppNeedMoveUp.PartOrder - selectedRows.Count);
                    dgvParts["chLineNumber", maxOrder + 1].Value = oppNeedMoveUp.PartOrder;
                }

                // At the bottom, Min caps the last selected line at the row count. For six rows
                // with index 5 selected, this gives min(7, 6) = 6.
                int selectedOrder = Math.Min(maxOrder + 2, dgvParts.Rows.Count);
                // Unselected rows inside the span fill the lines just above the selected block,
                // counting downward from maxOrder - count + 1.
                int unselectedOrder = maxOrder - selectedRows.Count + 1;

                //move selected rows in the order of grid orders and the max part to be the last part
                for (int i = maxOrder; i >= selectedRows[0]; i--)
                {
                    if (dgvParts.Rows[i].Selected)
                    {
                        CommonLibrary.Purchasing.PurchasedPartsGroup ppgSelected = (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.Rows[i].Tag;
                        ChangePartOrder(ppgSelected, selectedOrder);
                        dgvParts["chLineNumber", i].Value = selectedOrder;
                        selectedOrder--;
                    }
                    else
                    {
                        CommonLibrary.Purchasing.PurchasedPartsGroup ppgUnselected = (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.Rows[i].Tag;
                        ChangePartOrder(ppgUnselected, unselectedOrder);
                        dgvParts["chLineNumber", i].Value = unselectedOrder;
                        unselectedOrder--;
                    }
                }
            }

            /*Note: Sorting is need as after changing cell value, the cell is moved to the end. It is just for displaying purpose.*/
            dgvParts.Sort(dgvParts.Columns["chLineNumber"], ListSortDirection.Ascending);
        }

        /// <summary>
        /// Swap two rows based on initial LineNumbers, the two indexes and PartOrders should be consistent every time it is called.
        /// </summary>
        /// <param name="topIndex">the index of row with higher PartOrder</param>
        /// <param name="bottomIndex">the index of the row with lower PartOrder</param>
        private void SwapRows(int topIndex, int bottomIndex)
        {
            // The two rows exchange their PartOrder values. For example, orders 3 and 4 become 4
            // and 3, and the grid is then re-sorted.
            TormeVex.Purchasing.PurchasedPartsGroup ppgTop = (TormeVex.Purchasing.PurchasedPartsGroup)dgvParts.Rows[topIndex].Tag;
            TormeVex.Purchasing.PurchasedPartsGroup ppgBottom = (TormeVex.Purchasing.PurchasedPartsGroup)dgvParts.Rows[bottomIndex].Tag;
            // Both orders are read before either change, because the first ChangePartOrder call
            // would otherwise overwrite the value the second call needs.
            int PartOrderOfTop = ppgTop.PartOrder;
            int PartOrderOfBottom = ppgBottom.PartOrder;

            ChangePartOrder(ppgTop, PartOrderOfBottom);
            ChangePartOrder(ppgBottom, PartOrderOfTop);

            dgvParts["chLineNumber", topIndex].Value = PartOrderOfBottom;
            dgvParts["chLineNumber", bottomIndex].Value = PartOrderOfTop;

            /*Note: Sorting is need as after changing cell value, the cell is moved to the end. It is just for displaying purpose.*/
            dgvParts.Sort(dgvParts.Columns["chLineNumber"], ListSortDirection.Ascending);
        }

        /// <summary>
        /// Refresh only commits any pending manual grid edit; when there is none, OkToContinue
        /// returns without doing anything.
        /// </summary>
        private void tlbRefresh_Click(object sender, EventArgs e)
        {
            OkToContinue();
        }

        /// <summary>
        /// Returns false after the first duplicate line number, leaving m_ManualEditHasStarted set
        /// so that later moves and saves run this check again. On success it clears the flag,
        /// re-sorts, and rebuilds the unit and editable-field data.
        /// </summary>
        private bool ReorderPartListManually()
        {
            bool bValid = true;


            //validate the row before sorting for all uniqueness
            HashSet<int> filter = new HashSet<int>();
            foreach (DataGridViewRow dr in dgvParts.Rows)
            {
                // A null cell converts to 0, so two empty line numbers count as a duplicate.
                int displayLineNumber = Convert.ToInt32(dr.Cells["chLineNumber"].Value);
                if (!filter.Add(displayLineNumber))
                {
                    bValid = false;
                    MessageBox.Show("Line numbers must be unique.", "Duplicate line number", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    break;
                }
            }

            if (bValid)
            {
                m_ManualEditHasStarted = false;
                // A sort the user already chose on a column is kept, with its direction; only when
                // no column is sorted does the grid fall back to line number order.
                if (dgvParts.SortedColumn != null)
                {
                    ListSortDirection ld = ListSortDirection.Ascending;
                    if (dgvParts.SortOrder.ToString().Contains("Descending"))
                    {
                        ld = ListSortDirection.Descending;
                    }
                    dgvParts.Sort(dgvParts.SortedColumn, ld);
                }
                else
                {
                    dgvParts.Sort(dgvParts.Columns["chLineNumber"], ListSortDirection.Ascending);
                }
                dgvParts.Refresh();

                // These reloads run after the sort, so the per-row editable table that CellClick
                // indexes by row matches the new row positions.
                GetUnitsOfMeasure();

                GetPartsEditableAndHiddenFieldIndices();
                SetPartsEditableAndHiddenFieldsProperties();
            }

            return bValid;
        }

        /// <summary>
        /// Update the PPG part order if it is different from the new order
        /// </summary>
        /// <param name="purchasedPartGroup">The PPG need to change part order for</param>
        /// <param name="newOrder">the new order</param>
        private void ChangePartOrder(TormeVex.Purchasing.PurchasedPartsGroup purchasedPartGroup, int newOrder)
        {
            // Reintegrate is only set when the order really changes, so assigning the same order
            // again does not make HavePartsChanged report a change.
            if (purchasedPartGroup.PartOrder != newOrder)
            {
                purchasedPartGroup.PartOrder = newOrder;
                purchasedPartGroup.Reintegrate = true;
            }
        }

        /// <summary>
        /// Saves the cell's text before the edit so CellEndEdit can detect a change and put the old
        /// value back; a null value is saved as empty. Any cell edit sets the manual-edit flag, not
        /// only edits to the line number.
        /// </summary>
        void dgvParts_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (dgvParts.CurrentRow.Cells[e.ColumnIndex].Value != null)
            {
                m_sPartsCellCurrentValue = dgvParts.CurrentRow.Cells[e.ColumnIndex].Value.ToString();
            }
            else
            {
                m_sPartsCellCurrentValue = string.Empty;
            }

            if (!m_ManualEditHasStarted)
            {
                m_ManualEditHasStarted = true;
            }

            // The unit of measure combo is limited to the first entry whose PPGID matches the
            // group. An unpurchased or unsaved group (ID 0) can also match on its ItemMasterID;
            // any group can match on its own group ID. CellEndEdit puts the unfiltered list back.
            if (e.ColumnIndex == chPurchaseUOM.Index)
            {
                CommonLibrary.Purchasing.PurchasedPartsGroup oPPG =
                    (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.CurrentRow.Tag;

                foreach (UnitOfMeasureInfo uomi in m_lUnitsOfMeasure)
                {
                    if (((oPPG.Status == CommonLibrary.Scheduling.PurchasedPartStatusEnum.NotPurchased || oPPG.PurchasedPartsGroupID == 0) && oPPG.ItemMasterID == uomi.PPGID)
                        || oPPG.PurchasedPartsGroupID == uomi.PPGID)
                    {
                        m_blFiltered.Filter = "ID = " + uomi.PPGID.ToString();
                        break;
                    }
                }
                ((DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex]).DataSource = m_blFiltered;
            }
        }

        /// <summary>
        /// Recomputes the group's costs and then writes them, formatted as currency, into the
        /// current row. The extended cost is net cost times quantity, for example 2.50 × 4 =
        /// $10.00. It always writes to CurrentRow, so it must be called for the row being edited.
        /// </summary>
        void updateDvgParts(CommonLibrary.Purchasing.PurchasedPartsGroup oPPG)
        {
            UpdatePOControlOnCostLogicChange(oPPG);

            double netCost = Convert.ToDouble(oPPG.NetCost);
            dgvParts.CurrentRow.Cells["chNetCost"].Value = netCost.ToString("C");
            dgvParts.CurrentRow.Cells[chExtendedCost.Index].Value = (netCost * oPPG.Quantity).ToString("C");
            dgvParts.CurrentRow.Cells["chLandedCost"].Value = oPPG.LandedCost.ToString("C");
            dgvParts.CurrentRow.Cells[chCost.Index].Value = oPPG.BaseCost.ToString("C");
        }

        /// <summary>
        /// Only a real text change is handled, found by comparing with the value saved at begin
        /// edit. A change that passes VerifyInput is written to the group for that column and marks
        /// the group Reintegrate and the form dirty. A failed change is undone, except in the line
        /// number column, where VerifyInput resets the cell itself.
        /// </summary>
        void dgvParts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (m_ManualEditHasStarted)
            {
                //trigger this block if:
                //  1. user moved one part using the buttons and save the change
                //  2. user use data grid view to change line number and moved a part
                string cellValue = string.Empty;
                if (dgvParts.CurrentRow.Cells[e.ColumnIndex].Value != null)
                {
                    cellValue = dgvParts.CurrentRow.Cells[e.ColumnIndex].Value.ToString();
                }

                // if part moved, it can be individually, via alternative moving routine, 
                // or via other cell change
                System.Int32 ret = string.Compare(m_sPartsCellCurrentValue, cellValue);
                if (ret != 0)
                {
                    // for CompareTo:
                    // A value that indicates the relative order of the objects being compared. 
                    // The return value has the following meanings: 
                    // value 
                    // - Less than zero This object is less than the object parameter. 
                    // - Zero This object is equal to object. 
                    // - Greater than zero This object is greater than object. 



                    if (VerifyInput(e.ColumnIndex))
                    {
                        CommonLibrary.Purchasing.PurchasedPartsGroup ppgTmp = (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.CurrentRow.Tag;
                        if (e.ColumnIndex == chLineNumber.Index)
                        {
                            // The typed value is read from EditedFormattedValue, the same value
                            // VerifyInput has just checked.
                            ChangePartOrder(ppgTmp, Convert.ToInt32(dgvParts.CurrentCell.EditedFormattedValue));
                        }
                        else if (e.ColumnIndex == chVendorPartNumber.Index)
                        {
                            ppgTmp.VendorPartNumber = cellValue;
                        }
                        else if (e.ColumnIndex == chAccountCode.Index)
                        {
                            ppgTmp.GLAccountNumber = cellValue;
                        }
                        else if (e.ColumnIndex == chQuantity.Index)
                        {
                            // A new total is spread over the group's parts in their current
                            // proportions. Parts of 4 and 6 (total 10) become 6 and 9 for a new
                            // total of 15. The old total comes from ppgTmp.Quantity before any
                            // part changes.
                            if (ppgTmp.PurchasedParts.Count > 1)
                            {
                                double origTotalQty = ppgTmp.Quantity;
                                foreach (CommonLibrary.Purchasing.PurchasedPart purchasedPart in ppgTmp.PurchasedParts)
                                {
                                    double percentageOfGroup = purchasedPart.Quantity / origTotalQty;
                                    purchasedPart.Quantity = (Convert.ToDouble(cellValue) * percentageOfGroup);
                                }
                            }
                            else
                            {
                                // A group with a single part gives that part the whole quantity.
                                ppgTmp.PurchasedParts[0].Quantity = Convert.ToDouble(cellValue);
                            }

                            UpdatePPGStatus(ppgTmp);
                            updateDvgParts(ppgTmp);

                        }
                        else if (e.ColumnIndex == chPurchaseUOM.Index)
                        {
                            ppgTmp.PurchaseUoM = cellValue;
                            UpdatePPGOnOrderedUoMChange(ppgTmp);
                            //update PPG Status here
                            UpdatePPGStatus(ppgTmp);
                            updateDvgParts(ppgTmp);
                            // The received quantity shown is earlier plus current, formatted with
                            // up to four decimals, for example 2.5 + 1 gives "3.5". The received
                            // unit cell mirrors the new ordered unit.
                            dgvParts.CurrentRow.Cells[chReceivedQty.Index].Value = (ppgTmp.QuantityReceived
                                + ppgTmp.PreviousQuantityReceived).ToString("0.####");
                            dgvParts.CurrentRow.Cells[chReceivedUOM.Index].Value = cellValue;
                        }
                        else if (e.ColumnIndex == chCost.Index)
                        {
                            ppgTmp.BaseCost = Convert.ToDouble(cellValue);
                            double newQtyReceived = ppgTmp.PreviousQuantityReceived
                                + ppgTmp.QuantityReceived;
                            // Quantities are recomputed from the new base cost using the combined
                            // received quantity, in the same way as the currency change handler.
                            PurchasingClassLibrary.UpdatePurchasedPartsGroupQuantities(m_oPurchaseOrder, ppgTmp, m_oDA, ppgTmp.Quantity, newQtyReceived, false);
                            updateDvgParts(ppgTmp);
                        }
                        else if (e.ColumnIndex == chDescription.Index)
                        {
                            ppgTmp.Description = cellValue;
                        }
                        else if (e.ColumnIndex == chWONumber.Index)
                        {
                            ppgTmp.WorkOrderNumber = cellValue;
                            // Set on every change to the work order number, including when it is
                            // cleared.
                            ppgTmp.UpdateWorkOrderLink = true;
                            if (string.IsNullOrEmpty(cellValue)) //clearing out WO info
                            {
                                ppgTmp.SalesOrderNumber = cellValue;//setting SO to empty, we no longer want these parts to be linked
                            }
                            else //actual WO number. we may need to update SO# and WONumber so they link correctly
                            {
                                string salesOrderNumber = string.Empty;
                                string salesOrderLineNumber = string.Empty;

                                //call the stored procedures to get the associated SO#
                                m_oDA.GetSalesOrderNumberAndLineNumberForWorkOrderNumber(
                                    ppgTmp.WorkOrderNumber.Substring(0, ppgTmp.WorkOrderNumber.IndexOf(" "))
                                    , out salesOrderNumber, out salesOrderLineNumber);

                                //store the corresponding SO #
                                ppgTmp.SalesOrderNumber = salesOrderNumber;
                                ppgTmp.LineItemMasterLineNumber = salesOrderLineNumber;
                            }
                            //refresh the grid cell so that it displays the new SO#
                            dgvParts.CurrentRow.Cells[chSONumber.Index].Value = ppgTmp.SalesOrderNumber;
                        }
                        else if (e.ColumnIndex == chComment.Index)
                        {
                            ppgTmp.Comment = cellValue;
                        }
                        else if (e.ColumnIndex == chExpectedReceiveDate.Index)
                        {
                            //make sure all PurchasedParts in this PPG has the same ExpectedReceiveDate
                            DateTime newExpRecDate = DateTime.MinValue;
                            // An empty cell sets every part's date to DateTime.MinValue, and
                            // HasOverwrittenExpectedDate is still set to true.
                            if (!string.IsNullOrEmpty(cellValue))
                                newExpRecDate = Convert.ToDateTime(cellValue);
                            foreach (CommonLibrary.Purchasing.PurchasedPart pp in ppgTmp.PurchasedParts)
                            {
                                pp.ExpectedReceiveDate = newExpRecDate;
                                pp.HasOverwrittenExpectedDate = true;
                            }
                        }
                        else if (e.ColumnIndex == chPromisedDate.Index)
                        {
                            if(string.IsNullOrEmpty(cellValue))
                            {
                                ppgTmp.PromisedDate = DateTime.MinValue;
                            }
                            else
                            {
                                // Reads the cell's own value again, trimmed, rather than the raw
                                // cellValue string.
                                ppgTmp.PromisedDate = Convert.ToDateTime(dgvParts.CurrentRow.Cells[chPromisedDate.Index].Value.ToString().Trim());
                            }

                        }
                        else if (e.ColumnIndex == chRack.Index)
                        {
                            ppgTmp.Rack = cellValue;
                        }
                        else if (e.ColumnIndex == chSlot.Index)
                        {
                            ppgTmp.Slot = cellValue;
                        }
                        else if (e.ColumnIndex == chReceivedQty.Index)
                        {
                            // Updating the received quantity can change the group status, so the
                            // status cell is refreshed and the PO status recomputed afterwards.
                            UpdateReceivedQuantity(ppgTmp, cellValue);
                            dgvParts.CurrentRow.Cells[chStatus.Index].Value = ppgTmp.Status.ToString();
                            PurchaseOrderStatusUpdate();
                        }
                        // Reached for every column that passed verification, including columns
                        // without a branch above.
                        ppgTmp.Reintegrate = true;
                        SetFlagIsDirty(true);
                    }
                    else if (e.ColumnIndex != chLineNumber.Index)   //restore the data in the cell pointed by sender
                    {
                        dgvParts.CurrentRow.Cells[e.ColumnIndex].Value = m_sPartsCellCurrentValue;
                    }
                }

                //for the all modification to the purchased group, we may change its status in the last lots of if blocks
                if (e.ColumnIndex == chPurchaseUOM.Index)
                {
                    ((DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex]).DataSource = m_blUnfiltered;
                    // Runs whether the value changed or not, so each unit of measure edit leaves
                    // the combo unfiltered again.
                    m_blFiltered.RemoveFilter();
                }
            }
        }

        /// <summary>
        /// This method is a go/no go check to enforce the attempt of exiting or saving
        /// only after all edits to the part list being validated.
        /// User can not pop new window before he finishes editing the current part list
        /// </summary>
        /// <returns>bool: true|||false; if part list is valid or rejects invalid edits</returns>
        private bool OkToContinue()
        {
            // With no pending manual edit this returns true straight away; otherwise the result is
            // whatever ReorderPartListManually returns, and false keeps the caller from saving or
            // moving.
            bool EditIsVerified = true;
            if (m_ManualEditHasStarted)
            {
                if (EditIsVerified)
                {
                    EditIsVerified = ReorderPartListManually();
                }
            }
            return EditIsVerified;
        }

        /// <summary>
        /// Additional input string conditions at the time input value is 
        /// committed.
        /// </summary>
        /// <param name="ColIndex">index of the edited column</param>
        /// <returns>bool: true|||false; if the changed value is satisfactory</returns>
        private bool VerifyInput(int ColIndex)
        {
            bool valid = true;
            if (ColIndex == chLineNumber.Index)
            {
                int lineIndex = 0;

                //What user typed
                string lineIndexAsString = Convert.ToString(dgvParts.CurrentCell.EditedFormattedValue);

                //If a deleted part is being moved, the typed value will be empty.
                if (lineIndexAsString == "")
                {
                    //so we will skip to the value that got set by deleting the part
                    lineIndexAsString = Convert.ToString(dgvParts.CurrentCell.Value);
                    // An empty entry takes the cell's stored value instead, but the result stays
                    // invalid even when that stored value is in range.
                    valid = false;
                }

                if (!int.TryParse(lineIndexAsString, out lineIndex))
                {
                    lineIndex = -1;
                    valid = false;
                }

                // Line numbers run from 1 to the row count. With five rows, typing 7 shows "Valid
                // line numbers are 1-5." and the cell goes back to the group's PartOrder.
                if (lineIndex > dgvParts.Rows.Count || lineIndex <= 0)
                {

                    MessageBox.Show("Valid line numbers are 1-" + Convert.ToString(dgvParts.Rows.Count) + ".",
                        "Invalid line number", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    CommonLibrary.Purchasing.PurchasedPartsGroup oPPG = 
                        (CommonLibrary.Purchasing.PurchasedPartsGroup)dgvParts.Rows[dgvParts.CurrentRow.Index].Tag;
                    dgvParts.CurrentCell.Value = oPPG.PartOrder;
                    valid = false;
                }
                else
                {
                    // Stores the cell value as an Int32, the same type the move methods write, so
                    // sorting compares like values.
                    dgvParts.CurrentCell.Value = Convert.ToInt32(dgvParts.CurrentCell.Value);
                }
                // After any line number check, cells stop opening for edit on focus until
                // CellClick turns EditOnEnter back on for an editable cell.
                dgvParts.EditMode = DataGridViewEditMode.EditProgrammatically;
            }
            else if (ColIndex == chQuantity.Index)
            {
                valid = VerifyOrderedQuantity();
            }
            else if (ColIndex == chCost.Index)
            {
                // A missing cost is rejected along with one that is not numeric.
                if (dgvParts.CurrentRow.Cells[chCost.Index].Value == null
                    || !IsNumeric(dgvParts.CurrentRow.Cells[chCost.Index].Value.ToString().Trim()))
                {
                    MessageBox.Show("Base Cost must be a numeric value.", "Invalid Base Cost", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    valid = false;
                }
            }
            else if (ColIndex == chWONumber.Index)
            {
                // A null work order passes, which allows the link to be cleared; a non-null value
                // must pass ValidateWorkOrderNumber.
                if (dgvParts.CurrentRow.Cells[chWONumber.Index].Value != null &&
                    !ValidateWorkOrderNumber(dgvParts.CurrentRow.Cells[chWONumber.Index].Value.ToString()))
                {
                    MessageBox.Show("Work order is not valid.", "Invalid Work Order", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    valid = false;
                }
            }
            else if (ColIndex == chReceivedQty.Index)
            {
                //must be an integer or double
                if (dgvParts.CurrentRow.Cells[chReceivedQty.Index].Value != null
                    && !IsNumeric(dgvParts.CurrentRow.Cells[chReceivedQty.Index].Value.ToString().Trim()))
                {
                    MessageBox.Show("Received Qty must be a numeric value.", "Invalid Received Qty", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    valid = false;
                }
            }
            return valid;
        }

        void dgvParts_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Header clicks (index -1) are ignored. Edit-on-enter is only turned on for cells
            // marked 1 in the per-cell editable table.
            if (e.RowIndex > -1 && e.ColumnIndex > -1 && m_oPartsEditableFieldIndices[e.RowIndex, e.ColumnIndex] == 1)
            {
                dgvParts.EditMode = DataGridViewEditMode.EditOnEnter;
            }
        }

        private bool HasPOChanged()
        {
            // && binds tighter than ||, so this means dirty, or a non-null PO whose ID is still 0
            // because it has not been saved.
            return m_bIsPODirty || m_oPurchaseOrder != null && m_oPurchaseOrder.PurchaseOrderID == 0;
        }

        /// <summary>
        /// Checks if any of the new parts or existing parts were changed; does not check for landed costs or discount changes.
        /// </summary>
        /// <returns></returns>
        private bool HavePartsChanged()
        {
            // Returns on the first group found with Reintegrate set.
            foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                if (ppg.Reintegrate)
                {
                    return true;
                }
            }

            foreach (DataGridViewRow dr in dgvParts.Rows)
            {
                // The exact type check skips rows whose Tag is null or of another type, including
                // subclasses.
                if (dr.Tag != null && dr.Tag.GetType() == typeof(CommonLibrary.Purchasing.PurchasedPartsGroup)
                    && ((CommonLibrary.Purchasing.PurchasedPartsGroup)dr.Tag).Reintegrate)
                {
                    return true;
                }
            }

            return false;
        }

        private void ResetPartIntegration()
        {
            // Clears the flag on both the model's list and the row Tags, the same two places
            // HavePartsChanged checks.
            foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                ppg.Reintegrate = false;
            }

            foreach (DataGridViewRow dr in dgvParts.Rows)
            {
                if (dr.Tag != null && dr.Tag.GetType() == typeof(CommonLibrary.Purchasing.PurchasedPartsGroup))
                {
                    ((CommonLibrary.Purchasing.PurchasedPartsGroup)dr.Tag).Reintegrate = false;
                }
            }
        }

        /// <summary>
        /// Recomputes the order's shipping cost and spreads each group's landed cost over its
        /// purchase lots by received quantity. Example: landed cost 100, ordered quantity 10 and
        /// conversion factor 2 give a base of 20 units, so a lot that received 5 gets 100 × 5 / 20
        /// = 25. Totals are recalculated at the end.
        /// </summary>
        private void LandedCostEdited()
        {
            SetFlagIsDirty(true);
            //repopulate the grid to pull in new landed costs
            if (!m_bSkipGridRepopulation)
            {
                PopulatePurchasedPartsGroupsToGrid();
            }
            decimal LandedCostTotal = 0;
            foreach (CommonLibrary.Purchasing.LandedCost landedCost in m_oPurchaseOrder.LandedCosts)
            {
                LandedCostTotal += landedCost.CalculatedCost;
            }

            double totalLandedCost = 0.0;
            // The decimal total goes to a double through its string form; if that parse fails,
            // ShippingCost keeps its old value.
            if (double.TryParse(LandedCostTotal.ToString(), out totalLandedCost))
            {
                m_oPurchaseOrder.ShippingCost = totalLandedCost;
            }

            List<CommonLibrary.Purchasing.PurchasedPartsGroup> PurchasedPartsGroups = m_oPurchaseOrder.PurchasedPartsGroups;
            // Caches the lot-controlled lookup per item master, so each ID is fetched from the
            // data access layer at most once per call.
            Dictionary<int, bool> itemMasterIdToLotControlled = new Dictionary<int, bool>();
            foreach (CommonLibrary.Purchasing.PurchasedPartsGroup ppg in PurchasedPartsGroups)
            {
                // Without advanced lot control, or for items that are not lot controlled, lots are
                // filtered with ship address 0; lot-controlled items use the PO's shipping
                // address.
                int shipAddressId = 0;
                if (m_oDA.SchedulerConfiguration.EnableAdvancedLotControl)
                {
                    bool bLot;
                    if (!itemMasterIdToLotControlled.TryGetValue(ppg.ItemMasterID, out bLot))
                    {
                        bLot = m_oDA.IsItemMasterLotControlled(ppg.ItemMasterID);
                        itemMasterIdToLotControlled.Add(ppg.ItemMasterID, bLot);
                    }
                    if (bLot)
                    {
                        shipAddressId = m_oPurchaseOrder.ShippingAddressID;
                    }
                }

                foreach (CommonLibrary.Purchasing.PurchaseLot pl in m_oPurchaseOrder.PurchaseLots.FilteredList(ppg.ItemMasterID, ppg.PurchasedPartsGroupID, shipAddressId))
                {
                    pl.LandedCost = ppg.LandedCost * (Convert.ToDecimal(pl.ReceivedQuantity) / (Convert.ToDecimal(ppg.Quantity) * Convert.ToDecimal(ppg.ConversionFactor)));
                }
            }

            CalculateTotalPartCost();
        }

        /// <summary>
        /// Discounts are recalculated after any repopulation, and the part totals after that. The
        /// total is shown as dollars with two decimals, for example 12.5 gives "$12.50".
        /// </summary>
        private void DiscountEdited()
        {
            SetFlagIsDirty(true);
            if (!m_bSkipGridRepopulation)
            {
                PopulatePurchasedPartsGroupsToGrid();
            }
            m_oPurchaseOrder.CalculateDiscounts();
            txtDiscount.Text = m_oPurchaseOrder.TotalDiscount.ToString("$0.00");
            CalculateTotalPartCost(); //Must recalculate part totals
        }

        private bool EditPurchasedPartsGroupsVariance(List<CommonLibrary.Purchasing.PurchasedPartsGroup> PurchasedPartGroups, bool AllowDeletion)
        {
            bool bOkClick = true;
            // The reason table is loaded on first use and kept in m_oVarianceReasons for later
            // calls.
            if (m_oVarianceReasons == null)
            {
                m_oVarianceReasons = m_oDA.GetAllVarianceReasons();
            }
            // With no reasons available the dialog is skipped and the method returns true, as if
            // OK had been clicked.
            if (m_oVarianceReasons != null && m_oVarianceReasons.Rows != null && m_oVarianceReasons.Rows.Count > 0)
            {
                FormPurchaseOrderVariance form = new FormPurchaseOrderVariance();
                // The dialog gets the flattened list of individual PurchasedParts from every group
                // passed in, not the groups themselves.
                form.Initialize(m_oVarianceReasons, PurchasedPartGroups.SelectMany(g => g.PurchasedParts).ToList(), m_oDA.SchedulerConfiguration);
                form.ShowDialog();
                bOkClick = form.DialogResult == DialogResult.OK;
                if (bOkClick)
                {
                    SetFlagIsDirty(true);
                }
                // A form shown with ShowDialog is not disposed when it closes, so it is disposed
                // here once its result has been read.
                form.Dispose();
            }

            return bOkClick;
        }

        private void EditSelectedPurchasedPartsGroupsVariance()
        {
            CommonLibrary.Purchasing.PurchasedPartsGroup ppgSelected = GetSelectedPartGroup();
            // With no selected group this does nothing.
            if (ppgSelected != null)
            {
                List<CommonLibrary.Purchasing.PurchasedPartsGroup> partList = new List<CommonLibrary.Purchasing.PurchasedPartsGroup>();
                partList.Add(ppgSelected);
                EditPurchasedPartsGroupsVariance(partList, true);
            }
        }

        void chkSent_CheckedChanged(object sender, EventArgs e)
        {
            // Marks the form dirty only when the box differs from the model's IsSent; the model
            // value itself is not changed here.
            if (m_oPurchaseOrder.IsSent != chkSent.Checked)
            {
                SetFlagIsDirty(true);
            }
        }

        private void dgvParts_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            //highlight rows that are over the max cost defined for the location & vendor
            if (e.RowIndex > -1)
            {
                DataGridViewRow row = dgvParts.Rows[e.RowIndex];
                // A null or false flag cell gives the normal window colour. The whole row's back
                // colour is set each time any of its cells is formatted.
                if (Convert.ToBoolean(row.Cells[chExceedsMaxCost.Index].Value))
                {
                    row.DefaultCellStyle.BackColor = Color.LightCoral;
                }
                else
                {
                    row.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window;
                }
            }
        }

        private void dgvParts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            //add tool tip with additional details for max cost
            if (e.ColumnIndex == chExceedsMaxCost.Index && e.RowIndex > -1)
            {
                string toolTipMessage = string.Empty;
                TormeVex.Purchasing.PurchasedPartsGroup ppg = (TormeVex.Purchasing.PurchasedPartsGroup)dgvParts.Rows[e.RowIndex].Tag;
                // The tooltip is built only when the group exceeds its maximum. Otherwise it stays
                // empty, which clears any earlier tooltip on the row.
                if (ppg.ExceedsMaxCost)
                {
                    ZALDETIA.InventoryManager.VendorPart vendorPart = m_oDA.GetVendorPartLocation(ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
                    toolTipMessage = "The extended cost for this part exceeds the max cost " +
                        "specified for the vendor and ship to location of " + vendorPart.MaxPurchaseOrderCost.ToString("C") + ".";
                }

                // The same message goes on every cell in the row, so hovering anywhere on the row
                // shows it.
                foreach (DataGridViewCell cell in dgvParts.Rows[e.RowIndex].Cells)
                {
                    cell.ToolTipText = toolTipMessage;
                }
            }
        }
        #endregion             
    }
}
