using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Resources;
using System.Text;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.SchedulerNET
{
	public partial class PurchaseOrderControlRevised : System.Windows.Forms.UserControl
	{
        #region Vendor Shipments

        private void btnChooseVendorShipment_Click(object sender, System.EventArgs e)
		{
			POVendor selectedVendor = (POVendor)cboVendors.SelectedItem;
			FormChooseVendorShipment oForm = new FormChooseVendorShipment();
			oForm.Initialize(txtVendorShipment.Text, selectedVendor.Name, m_oDA.GetNonReceivedVendorShipmentsForVendor(selectedVendor.VendorID), m_oIcon, m_oDA.SchedulerConfiguration.AlternateRowColor);
			if(oForm.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
			{
				txtVendorShipment.Text = oForm.VendorShipmentName;
                if (m_oPurchaseOrder.VendorShipmentName != oForm.VendorShipmentName)
                {
                    m_oPurchaseOrder.VendorShipmentName = oForm.VendorShipmentName;
                    // The change is pushed out only when landed costs or vendor discounts are
                    // enabled, since only those features depend on the shipment.
                    if (m_oDA.SchedulerConfiguration.LandedCosts || m_oDA.SchedulerConfiguration.VendorDiscounts)
                    {
                        VendorShipmentChanged();
                    }
                }
			}
			oForm.Dispose();
			oForm = null;
		}

		private void txtVendorShipment_TextChanged(object sender, System.EventArgs e)
		{
            // Only marks the order dirty here. The order's shipment name is compared and the
            // change is applied when the text box loses focus.
            if (txtVendorShipment.Text != m_oPurchaseOrder.VendorShipmentName)
            {
                SetFlagIsDirty(true);
            }
		}

        private void txtVendorShipment_Leave(object sender, EventArgs e)
        {
            if (txtVendorShipment.Text.Trim() != m_oPurchaseOrder.VendorShipmentName)
            {
                // Compares trimmed text, so surrounding spaces alone do not trigger a shipment
                // change.
                VendorShipmentChanged();
            }
        }
		#endregion Vendor Shipments

        #region Parts
		private void tlbEditVariance_Click(object sender, System.EventArgs e)
		{
			EditSelectedPurchasedPartsGroupsVariance();
		}

		private void mnuEditVariance_Click(object sender, System.EventArgs e)
		{
			EditSelectedPurchasedPartsGroupsVariance();
		}




		private void chkReceptionsAccepted_CheckedChanged(object sender, System.EventArgs e)
		{
			if (chkReceptionsAccepted.Checked)
			{
				m_oPurchaseOrder.AcceptedReceptionsUserID = m_oAppObject.User.UserID;
				m_oPurchaseOrder.AcceptedReceptionsUserName = m_oAppObject.User.UserName;
				toolTip1.SetToolTip(chkReceptionsAccepted,"Purchase order receptions accepted by " + m_oPurchaseOrder.AcceptedReceptionsUserName);
			}
			else
			{
				m_oPurchaseOrder.AcceptedReceptionsUserID = null;
				m_oPurchaseOrder.AcceptedReceptionsUserName = null;
				toolTip1.SetToolTip(chkReceptionsAccepted, "Accept the purchase order's receptions.");
			}
			// Awaiting acceptance is always the reverse of the checkbox, and the accepting user is
			// cleared when it is unchecked.
			m_oPurchaseOrder.AwaitingAcceptance = !chkReceptionsAccepted.Checked;
			SetFlagIsDirty(true);
		}

        private void POApprovalOrUnapprovalMail(Guid? emailToUserID, string emailSubject, string emailMessage)
        {

             // Email notification
            StringBuilder iUsers = new StringBuilder();
            string sEmailFromAddress = "POApprovalNeeded@company.example";

            // The same total used for the limit check selects which higher users get the email.
            double p_dPOTotal = POTotalApprovalAmount();
            List<string> getAllHigherUsersEmail = m_oDA.GetAllHigherUsersEmail(emailToUserID, p_dPOTotal);
            foreach (string email in getAllHigherUsersEmail)
            {
                  iUsers.Append(email + ";");
            }


            // No mail is sent when no higher user is found. The remote data access object is
            // created only on first use.
            if (iUsers.Length > 0)
            {
                if (m_oAppObject.RemoteDataAccessSQL == null)
                {
                    m_oAppObject.CreateRemoteDataAccessSQL(null);
                }
                m_oAppObject.RemoteDataAccessSQL.SendEmailMessage(iUsers.ToString(), sEmailFromAddress, emailSubject, emailMessage);
            }

        }

        private void chkPOApproval_CheckedChanged(object sender, EventArgs e)
        {
            // One timestamp is used for both the stored approval date and the tooltip, so the two
            // always match.
            DateTime? now = DateTime.Now;
            if (chkPOApproval.Checked)
            {
                // mark this PO as having been approved on the control and when the form is saved this PO's approval will be updated
                m_oPurchaseOrder.ApprovalUserID = m_oAppObject.User.UserID;
                m_oPurchaseOrder.ApprovalUsername = m_oAppObject.User.UserName;
                m_oPurchaseOrder.ApprovalDate = now;
                //tip text would not update so had to check below for user name is entered then add the string text to tip
                if (!string.IsNullOrEmpty(m_oPurchaseOrder.ApprovalUsername))
                {
                    toolTip1.SetToolTip(chkPOApproval, Strings.POApprovalTooltip + (m_oPurchaseOrder.ApprovalUsername) + " (" + (now.HasValue ? now.Value.ToString("MM/dd/yyyy") : string.Empty) + ").");
                }
                m_bUnapprovedStatusFlag = true;
            }
            else
            {
                // allow disapproval of PO
                m_oPurchaseOrder.ApprovalUserID = null;
                m_oPurchaseOrder.ApprovalUsername = null;
                m_oPurchaseOrder.ApprovalDate = null;
                // Unapproving refills the status choices. The box stays enabled only for users
                // with approval security, so they can approve again.
                PopulateStatusCombo();
                // allow the security option to uncheck the approval box
                chkPOApproval.Enabled = m_bPOApprovalSecurity;
              
            }
            SetReadOnlyPOApprovalControls();
            // Runs after both branches, so the awaiting flag always mirrors the checkbox.
            m_oPurchaseOrder.AwaitingApproval = !chkPOApproval.Checked;
        }

        private void btnVendorEDI_Click(object sender, EventArgs e)
        {
            if (PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(m_oPurchaseOrder.PurchaseOrderID, m_oPurchaseOrder.VendorID, m_oPurchaseOrder.PurchaseOrderNumber.ToString(), m_oDA.SchedulerConfiguration.SkipPurchaseOrderEDIFileDialog, false, m_oDA))
            {
                m_oPurchaseOrder.IsSent = true;
                chkSent.Checked = true;
            }
        }


		private void chkConfirmed_CheckedChanged(object sender, System.EventArgs e)
		{
			SetFlagIsDirty(true);
			m_oPurchaseOrder.Confirmed = chkConfirmed.Checked;
		}



		private void LoadHistory()
		{
			dgvHistory.Rows.Clear();
			if(m_oPurchaseOrder != null 
				&& m_oPurchaseOrder.History != null && m_oPurchaseOrder.History.Count > 0)
			{
				foreach(PurchaseOrderHistory historyEntry in m_oPurchaseOrder.History)
				{
					int rowIndex = dgvHistory.Rows.Add();
					System.Windows.Forms.DataGridViewRow histRow = dgvHistory.Rows[rowIndex];
					histRow.Cells[dgvColAction.Index].Value = historyEntry.Action.ToString();
					histRow.Cells[dgvColStatus.Index].Value = historyEntry.Status.ToString();
					histRow.Cells[dgvColMessage.Index].Value = historyEntry.Message.ToString();
					// An entry with no user name is shown as coming from server processing.
					histRow.Cells[dgvColUser.Index].Value = string.IsNullOrEmpty(historyEntry.UserName) ? "Server Processing" : historyEntry.UserName;
					histRow.Cells[dgvColDate.Index].Value = historyEntry.EntryDate.ToString();
				}
			}
		}


		/// <summary>
		/// Gets the units of measure data to be shown in the UoM combo box.
		/// Only the UoM entries with matching item IDs to a stock purchased part are retrieved.
		/// </summary>
		private void GetUnitsOfMeasure()
		{
			m_lUnitsOfMeasure = new List<UnitOfMeasureInfo>();
			// Lines with the same item, purchase unit and conversion factor share one data access
			// lookup.
			var cachedUoMs = new Dictionary<Tuple<int, string, double>, Dictionary<string, double>>();
			foreach(PurchasedPartsGroup PPG in m_oPurchaseOrder.PurchasedPartsGroups)
			{
				var UoMKey = new Tuple<int, string, double>(PPG.ItemMasterID, PPG.PurchaseUoM, PPG.ConversionFactor);
				Dictionary<string, double> UoMs;
				if (!cachedUoMs.TryGetValue(UoMKey, out UoMs))
				{
					UoMs = this.m_oDA.GetUnitOfMeasureConversionFactors(PPG.ItemMasterID, PPG.PurchaseUoM, PPG.ConversionFactor);
					cachedUoMs.Add(UoMKey, UoMs);
				}
                UnitOfMeasureInfo unitOfMeasureInfo = new UnitOfMeasureInfo();

                // New or unsaved lines are keyed by item master ID because their group ID is still
                // 0. UpdatePPGOnOrderedUoMChange looks them up with the same rule.
                if (PPG.Status == PurchasedPartStatusEnum.New || PPG.PurchasedPartsGroupID == 0)
                {
                    unitOfMeasureInfo.PPGID = Convert.ToInt32(PPG.ItemMasterID);
                }
                else
                {
                    unitOfMeasureInfo.PPGID = PPG.PurchasedPartsGroupID;
                }

                unitOfMeasureInfo.UoMs = UoMs;               

				this.m_lUnitsOfMeasure.Add(unitOfMeasureInfo);
			}
		}

		/// <summary>
		/// Determines which fields in the parts grid will be editable and which ones
		/// will be hidden, depending on order status and order type.
		/// Also collects the available values to be shown in the UoM combo boxes.
		/// </summary>
		private void GetPartsEditableAndHiddenFieldIndices()
		{
			m_dtAllUnitsOfMeasure.Rows.Clear();
			int nPartsGroups = m_oPurchaseOrder.PurchasedPartsGroups.Count;

			// The array is sized by group count and grid column count. Its row index is used as
			// the grid row index, so grid rows must follow the group order.
			m_oPartsEditableFieldIndices = new int[nPartsGroups, dgvParts.Columns.Count];
			m_lPartsHiddenColumnIndices = new List<int>();

			for (int iRow = 0; iRow < nPartsGroups; iRow++)
			{
				if (m_oPurchaseOrder.PurchasedPartsGroups[iRow].Status != PurchasedPartStatusEnum.Void)
				{
					m_oPartsEditableFieldIndices[iRow, chLineNumber.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chCost.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chDescription.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chComment.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chExpectedReceiveDate.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chPromisedDate.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chRack.Index] = 1;
					m_oPartsEditableFieldIndices[iRow, chSlot.Index] = 1;

					if (m_oPurchaseOrder.PurchasedPartsGroups[iRow].Type == PurchaseOrderType.Vendor)
					{
						m_oPartsEditableFieldIndices[iRow, chVendorPartNumber.Index] = 1;
						m_oPartsEditableFieldIndices[iRow, chWONumber.Index] = 1;
					}
					else
					{
						m_oPartsEditableFieldIndices[iRow, chAccountCode.Index] = 1;
					}

					// Quantity and unit stay editable for new lines. On saved lines they are
					// editable only for vendor lines, and only when the user holds the
					// edit-ordered-quantity permission.
					if (m_oPurchaseOrder.PurchasedPartsGroups[iRow].Status == PurchasedPartStatusEnum.New   // new
						|| m_oPurchaseOrder.PurchasedPartsGroups[iRow].PurchasedPartsGroupID == 0   // new
						|| (m_oPurchaseOrder.PurchasedPartsGroups[iRow].Type == PurchaseOrderType.Vendor	// vendor
						&& BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchasingAllowEditingOrderedQuantity")))	// allowed user
					{
						m_oPartsEditableFieldIndices[iRow, chQuantity.Index] = 1;
						m_oPartsEditableFieldIndices[iRow, chPurchaseUOM.Index] = 1;
					}

					// Received quantity is editable only on lines and orders that already exist in
					// the database and are not pending.
					if (m_oPurchaseOrder.PurchasedPartsGroups[iRow].Status != PurchasedPartStatusEnum.New	// PG is not new
						&& m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Pending	// PO is not pending
						&& m_oPurchaseOrder.PurchasedPartsGroups[iRow].PurchasedPartsGroupID != 0	// PG was not added to an existing PO (is new)
						&& !m_oPurchaseOrder.IsNew)	// PO already exists in the DB
					{
						m_oPartsEditableFieldIndices[iRow, chReceivedQty.Index] = 1;
					}
				}


				// m_lUnitsOfMeasure is read by row index, so GetUnitsOfMeasure must run first over
				// the same PurchasedPartsGroups list in the same order.
				UnitOfMeasureInfo unitOfMeasureInfo = m_lUnitsOfMeasure[iRow];

				foreach (string key in unitOfMeasureInfo.UoMs.Keys)
				{
					// Each unit is added only once per ID. The unit text is escaped for quotes
					// because it is placed inside a DataTable filter expression.
					if (m_dtAllUnitsOfMeasure.Select("ID = '" + unitOfMeasureInfo.PPGID.ToString() + "' and Unit = '" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(key) + "'").Length == 0)
					{
						m_dtAllUnitsOfMeasure.Rows.Add(new object[] { key, unitOfMeasureInfo.PPGID });
					}
				}
			}

			// Have to use this mechanism to be able filter with respect to item master ID and PPG ID
			m_blUnfiltered.DataSource = m_dtAllUnitsOfMeasure;
			// The filtered binding list gets its own copy of the table, so filtering it does not
			// change the rows the column's unfiltered source shows.
			m_blFiltered.DataSource = m_dtAllUnitsOfMeasure.Copy();
			chPurchaseUOM.DataSource = m_blUnfiltered;

			m_lPartsHiddenColumnIndices.Add(chPartOrder.Index);
			m_lPartsHiddenColumnIndices.Add(chExceedsMaxCost.Index);
			if (m_oPurchaseOrder.PurchaseOrderType != PurchaseOrderType.Vendor)
			{
				m_lPartsHiddenColumnIndices.Add(chVendorPartNumber.Index);
			}

			if (m_oPurchaseOrder.PurchaseOrderType != PurchaseOrderType.Miscellaneous)
			{
				m_lPartsHiddenColumnIndices.Add(chType.Index);
			}
		}

		/// <summary>
		/// Sets cells' properties in the parts grid to make them colored and (not) editable in function of the available field indices
		/// collected in the above method, and the index of the selected vendor and branch.
		/// Also sets columns (un)visibility.
		/// </summary>
		private void SetPartsEditableAndHiddenFieldsProperties()
		{
			foreach (DataGridViewRow row in dgvParts.Rows)
			{
				foreach (DataGridViewCell cell in row.Cells)
				{
					// With no vendor or branch selected, every cell is read-only, whatever the
					// editable map says.
					if (cboVendors.SelectedItem != null && cboBranches.SelectedItem != null && m_oPartsEditableFieldIndices[cell.RowIndex, cell.ColumnIndex] == 1)
					{
						cell.Style.BackColor = Color.White;
						cell.ReadOnly = false;
					}
					else
					{
						cell.Style.BackColor = Color.LightGray;
						cell.ReadOnly = true;
					}
				}
			}

			foreach (DataGridViewColumn col in dgvParts.Columns)
			{
				if (m_lPartsHiddenColumnIndices.Contains(col.Index))
				{
					col.Visible = false;
				}
				else
				{
					col.Visible = true;
				}
			}
		}

		/// <summary>
		/// Makes sure that the ordered quantity for a purchased part line is strictly positive, as well
		/// as compliant with the item master's lot size (max quantity per order and fixed reorder quantities).
		/// </summary>
		/// <returns>True if the quantity if valid, or valid after confirmation, otherwise, false.</returns>
		private bool VerifyOrderedQuantity()
		{
			try
			{
				double quantity = 0;

				// Empty or non-numeric input is rejected before any lot size rules are checked.
				if (dgvParts.CurrentRow.Cells[chQuantity.Index].Value == null
					|| !double.TryParse(dgvParts.CurrentRow.Cells[chQuantity.Index].Value.ToString().Trim(), out quantity)) // double invalid
				{
					MessageBox.Show("Entered value is not a valid quantity value.", "Part Order Quantity Invalid Value", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return false;
				}

				PurchasedPartsGroup ppg = (PurchasedPartsGroup)dgvParts.CurrentRow.Tag;

				#region Order quantity validation
				List<string> errorMessages = new List<string>();
				List<string> validationErrorMessages = new List<string>();
				CheckMinMaxFixedQuantitiesForPurchasedPartLine
					(quantity,
					ppg,
					errorMessages,
					validationErrorMessages,
					null,
					m_oDA,
					m_oPurchaseOrder.ShippingAddressID,
					m_oPurchaseOrder.VendorID,
					m_bCanOverrideMinReorderQuantity,
					m_bOverrideFixedReorderQuantity,
					m_bCannotExceedMaxOrderQuantity,
					null,
					true);

				string msg = GetPartsLineValidationMessage(errorMessages, validationErrorMessages);
				if (!string.IsNullOrEmpty(msg))
				{
					bool validationError = validationErrorMessages.Count > 0;
					DialogResult dr = MessageBox.Show(this, (validationError ? "Invalid quantity." : "The quantity generated the following warnings. Continue anyway?") + Environment.NewLine + Environment.NewLine + msg, "Quantity Validation", validationError ? MessageBoxButtons.OK : MessageBoxButtons.OKCancel);
					// Validation errors always block the value. Warnings block it only when the
					// user cancels.
					if (validationError || dr != DialogResult.OK)
					{
						return false;
					}
				}
				#endregion

				// The value is recorded as validated only after it passes, or after the user
				// accepts the warnings.
				ppg.QuantityValidated = quantity;
			}
			catch (Exception ex)
			{
				ErrorHandler error = new ErrorHandler(ex);
				error.ShowDialog();
				error.Dispose();
				return false;
			}
			return true;
		}

		/// <summary>
		/// Updates all relevant properties of the purchased parts group object after a UoM combo box value change.
		/// </summary>
		/// <param name="PPG">PPG to update</param>
		private void UpdatePPGOnOrderedUoMChange(PurchasedPartsGroup PPG)
		{
			Dictionary<string, double> UoMs = new Dictionary<string, double>();
			foreach (UnitOfMeasureInfo info in this.m_lUnitsOfMeasure)
			{
				int ppgID = PPG.PurchasedPartsGroupID;

                // New lines have no group ID yet, so they are matched by item master ID. This is
                // the same key that GetUnitsOfMeasure stores in PPGID.
                if (PPG.Status == PurchasedPartStatusEnum.New || PPG.PurchasedPartsGroupID == 0)
                {
                    ppgID = Convert.ToInt32(PPG.ItemMasterID);
                }
				if (ppgID == info.PPGID)
				{
					UoMs = info.UoMs;
					break;
				}
			}

			// Rejects a unit that is not in this line's conversion set and restores the value the
			// cell held before the edit.
			if (!UoMs.ContainsKey(dgvParts.CurrentRow.Cells[chPurchaseUOM.Index].Value.ToString()))
			{
				dgvParts.CurrentRow.Cells[chPurchaseUOM.Index].Value = this.m_sPartsCellCurrentValue;
				ZALDETIABox.Show("The stock doesn't support the UOM.", "Warning", MessageBoxButtons.OK);
				return;
			}

			double UoMConversionFactor = Convert.ToDouble(UoMs[dgvParts.CurrentRow.Cells[chPurchaseUOM.Index].Value.ToString()]);
			PPG.ConversionFactor = UoMConversionFactor;


			double PPGQuantity = PPG.Quantity;
			double PPGQuantityReceived = PPG.QuantityReceived;
			// Falls back to 1 when the previous unit is not in the dictionary, so the quantity and
			// cost are then only divided by the new factor.
			double PPGPreviousConversionFactor = 1;
			if (UoMs.ContainsKey(m_sPartsCellCurrentValue))
			{
				PPGPreviousConversionFactor = Convert.ToDouble(UoMs[m_sPartsCellCurrentValue]);
			}

			if (PPG.PreviousPurchaseUoM == m_sPartsCellCurrentValue)
			{
				PPG.PreviousConversionFactor = PPGPreviousConversionFactor;
			}

			// recalculate purchased part line quantity
			PPGQuantity *= PPGPreviousConversionFactor;
			// Converts through the stock unit: quantity × old factor gives stock units, ÷ new
			// factor gives new-unit quantity. With factors 12 and 1, 3 units become 36.
			PPGQuantity /= UoMConversionFactor;
			PPGQuantityReceived *= PPGPreviousConversionFactor;
			PPGQuantityReceived /= UoMConversionFactor;
			dgvParts.CurrentRow.Cells[chQuantity.Index].Value = Math.Round(PPGQuantity, 4);

			PurchasedPartsGroup purchasedPartsGroup = (PurchasedPartsGroup)dgvParts.CurrentRow.Tag;

			// recalculate quantities of the child part lines
			int nPurchasedParts = purchasedPartsGroup.PurchasedParts.Count;
			if (nPurchasedParts > 1)
			{
				// These totals are read from the row's tag group before the child lines are
				// rewritten, so each child keeps its old share of the group.
				double oldQuantity = purchasedPartsGroup.Quantity;
				double oldQuantityReceived = purchasedPartsGroup.QuantityReceived;
				foreach (PurchasedPart purchasedPart in purchasedPartsGroup.PurchasedParts)
				{
					// The fallback 1 / nPurchasedParts is integer division, so with two or more
					// child lines it evaluates to 0, not an even share.
					double quantityRatio = (oldQuantity != 0 ? (purchasedPart.Quantity / oldQuantity) : (1 / nPurchasedParts));
					double quantityReceivedRatio = (oldQuantityReceived != 0 ? (purchasedPart.QuantityReceived / oldQuantityReceived) : (1 / nPurchasedParts));
					purchasedPart.Quantity = PPGQuantity * quantityRatio;
					purchasedPart.QuantityReceived = PPGQuantityReceived * quantityReceivedRatio;
				}
			}
			else
			{
				purchasedPartsGroup.PurchasedParts[0].Quantity = PPGQuantity;
				purchasedPartsGroup.PurchasedParts[0].QuantityReceived = PPGQuantityReceived;
			}

			// recalculate cost
			double PPGBaseCost = purchasedPartsGroup.BaseCost * UoMConversionFactor;
			PPGBaseCost /= PPGPreviousConversionFactor;
			dgvParts.CurrentRow.Cells[chCost.Index].Value = PPGBaseCost.ToString("#.00##");
			purchasedPartsGroup.BaseCost = PPGBaseCost;
		}

		/// <summary>
		/// Updates the status of the processed purchased part group based on its quantity and its received quantity.
		/// </summary>
		/// <param name="PPG">PPG whose status we want to update.</param>
		private void UpdatePPGStatus(PurchasedPartsGroup PPG)
		{
			// we only need to look at the quantity received and not check the PO header because
			// we are doing a receipt and in this situation different PP's in the same PPG can be having different statuses
			double totalQuantityReceived = PPG.QuantityReceived + PPG.PreviousQuantityReceived;
			// With nothing received in total, the status is left as it is. The comparison is
			// rounded to 4 places so floating-point noise does not leave a fully received line as
			// Partial.
			if (totalQuantityReceived > 0)
			{
				if (Math.Round(totalQuantityReceived, 4) >= Math.Round(PPG.Quantity, 4))
				{
					PPG.Status = PurchasedPartStatusEnum.Complete;
				}
				else
				{
					PPG.Status = PurchasedPartStatusEnum.Partial;
				}
			}
		}

		/// <summary>
		/// Calculates the total approval amount for a purchase order to determain if it needs approval for higher users.
		/// </summary>

		private double POTotalApprovalAmount()
		{
			double purchasedPartsTotal = 0;
			double poTotalCost = 0;

			// Get purchase parts total from purchase parts in PO
			foreach (PurchasedPartsGroup group in m_oPurchaseOrder.PurchasedPartsGroups)
			{
				if (group.Status != PurchasedPartStatusEnum.Void)
				{
					purchasedPartsTotal += group.Quantity * group.BaseCost;
				}
			}

			// add shipping cost to PO purchased part total if there is a shipping cost
			if (m_oPurchaseOrder.ShippingCost != double.MinValue)
			{
				poTotalCost = purchasedPartsTotal + m_oPurchaseOrder.ShippingCost;
			}
			else
			{
				poTotalCost = purchasedPartsTotal;
			}

			// add PO discount total to PO total cost
			if (m_oDA.SchedulerConfiguration.VendorDiscounts)
			{
				// The discount total is added, not subtracted, and passes through float precision
				// before being added to a double.
				poTotalCost += Convert.ToSingle(m_oPurchaseOrder.TotalDiscount);
			}

			return poTotalCost;
		}

		/// <summary>
		/// Get the maximum PO approval amount for the logged in user.
		/// Since we want to know if they are the "highest" we will select the max otherwise we would stop at the first
		/// approval amount they are the highest for.
		/// </summary>
		/// <param name="UserID">User ID to find max PO approval, default to user logged in.</param>
		private decimal MaxApprovalAmount(Guid? UserID)
		{
			decimal maxApprovalAmount = 0;

			List<POApprovalTier> approvalTier = m_oDA.GetPOApprovalTierForUser(UserID);
			if (approvalTier != null)
			{
				// Keeps the amount of the last tier in the returned list. The result is the
				// maximum only if that list is sorted ascending.
				foreach (POApprovalTier tier in approvalTier)
				{
					maxApprovalAmount = tier.ApprovalTierAmount;
				}
			}
			return maxApprovalAmount;
		}

		/// <summary>
		/// Check to see if lowest level user is allowed to approve PO (their approval amount must be higher than PO total cost)
		/// if not the PO will be set to pending with a warning
		/// </summary>
		private void UpdatePOStatus(Guid? CurrentUserID)
		{
			// need PO cost
			double poApprovalAmount = POTotalApprovalAmount();

			// need the max amount this user can approve
			decimal maxUserApprovalAmount = MaxApprovalAmount(CurrentUserID);

			//If the "max" is higher than 0, it's an indication that PO's are indeed tiered and the max user tier has been identified.
			//In the situations where PO's are not tiered, there is no need to display a warning or launch an email for approval.
			if (maxUserApprovalAmount > 0)
			{
				// A total equal to the user's limit also counts as over the limit. With tiers in
				// use, the order is forced to Pending and higher approvers are emailed.
				if (Convert.ToDecimal(poApprovalAmount) >= maxUserApprovalAmount)
				{
					// if yes - > issue warning and leave unapproved for higher approval
					ZALDETIABox.Show(Strings.POApprovalWarningMessage, "Warning", MessageBoxButtons.OK);
					m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Pending;
					m_oPurchaseOrder.AwaitingApproval = !chkPOApproval.Checked;
					if (!chkPOApproval.Checked)
					{
						m_bUnapprovedStatusFlag = false;
					}
					// notify higher users about the situation
					POApprovalOrUnapprovalMail((Guid?)null, String.Format(Strings.POApprovalEmailSubject, m_oPurchaseOrder.PurchaseOrderNumber),
		String.Format(Strings.POApprovalEmailMessage, m_oPurchaseOrder.PurchaseOrderNumber));
				}
				else
				{
					m_bUnapprovedStatusFlag = true;
                    Guid? RequestedByUserID = m_oPurchaseOrder.CreatedByUserID;
                    Guid LoggedInUserID = m_oAppObject.User.UserID;
					// if PO Created by person whose max PO value can be more than the PO value -  Automatically Approve PO
					if (RequestedByUserID.HasValue? RequestedByUserID.Value == LoggedInUserID : false)
					{
						chkPOApproval.Checked = true;
					}
				}
			}

            if (chkPOApproval.Checked)
            {
                // Approval moves a New or Pending order to Open. Other statuses are kept.
                if (m_oPurchaseOrder.Status == PurchasedPartStatusEnum.New || m_oPurchaseOrder.Status == PurchasedPartStatusEnum.Pending)
                {
                    m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Open;
                }

                m_oPurchaseOrder.AwaitingApproval = !chkPOApproval.Checked;
            }
		}

		#endregion Parts

		#region Button Validations
		public bool ValidateWorkOrderNumber(string WorkOrderNumber)
		{
            if (m_oDA != null)
            {
                // Valid only when exactly one work order matches the number. Without data access,
                // any number is accepted.
                if (m_oDA.GetWorkOrderDataFromNumber(WorkOrderNumber).Tables[0].Rows.Count == 1)
                    return true;
                else
                    return false;
            }
            else
            {
                return true;
            }
		}
		#endregion

		private void UpdateReceivedQuantity(PurchasedPartsGroup PPG, string NewValue)
		{
			double dNewReceivedQty = 0;
			// An empty value counts as zero received.
			if (!string.IsNullOrEmpty(NewValue))
			{
				dNewReceivedQty = Convert.ToDouble(NewValue);
			}

			PurchasingClassLibrary.UpdatePurchasedPartsGroupQuantities(m_oPurchaseOrder, PPG, m_oDA, PPG.Quantity, dNewReceivedQty, true);

			foreach(PurchaseLot lot in m_oPurchaseOrder.PurchaseLots)
			{
				lot.DisplayedReceivedQuantity = lot.ReceivedQuantity;
				// Lots left with zero received quantity are marked for deletion.
				if(lot.ReceivedQuantity == 0)
				{
					lot.ToBeDeleted = true;
				}
			}

			UpdatePurchasePartGroupsStatus(new List<PurchasedPartsGroup>(){PPG});
			ProcessVarianceReasonForPurchasePartGroupsThatNeedOne(new List<PurchasedPartsGroup>(){PPG}, m_oPurchaseOrder.Status);
		}

        private void UpdatePOControlOnCostLogicChange(PurchasedPartsGroup PPG)
        {
            PurchaseOrderStatusUpdate();

            CheckForMaxPOCostException(PPG);

            CalculateTotalPartCost();

            // Stops both grid refreshes from repopulating the parts grid while discounts and
            // landed costs are refreshed. The flag is cleared afterwards.
            m_bSkipGridRepopulation = true;
            DiscountsGridRefresh();
            LandedCostsGridRefresh(PPG);
            m_bSkipGridRepopulation = false;
        }

        private void PurchaseOrderStatusUpdate()
        {
            PurchasedPartStatusEnum updatedPOStatus;
            if (PurchasingClassLibrary.POStatusUpdateNeeded(m_oPurchaseOrder, out updatedPOStatus))
            {
                SelectComboStatusEnumValue(updatedPOStatus);
            }

            if (comboStatus.SelectedItem != null)
            {
                if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Open)
                    || IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Partial))
                {
                    chkOutstanding.Enabled = true;
                }
                else
                {
                    // Outstanding is cleared and locked unless the status is Open or Partial.
                    chkOutstanding.Checked = false;
                    chkOutstanding.Enabled = false;
                }
            }
        }

        private void CheckForMaxPOCostException(PurchasedPartsGroup oPPG)
        {
            VendorPart vpLocation = m_oDA.GetVendorPartLocation(oPPG.ItemMasterID, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
            if (vpLocation != null)
            {
                VendorPartLocationCostCheck(oPPG, vpLocation);
            }
        }

        private void LandedCostsGridRefresh(PurchasedPartsGroup oPPG)
        {
           if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                landedCostControl1.RefreshGrid();

                // Synchronize lot landed cost with purchased part group value
                int nBranch = 0;
                if (m_oDA.SchedulerConfiguration.EnableAdvancedLotControl && m_oDA.IsItemMasterLotControlled(oPPG.ItemMasterID))
                {
                    nBranch = m_oPurchaseOrder.ShippingAddressID;
                }

                foreach (PurchaseLot lot in m_oPurchaseOrder.PurchaseLots.FilteredList( oPPG.ItemMasterID, oPPG.PurchasedPartsGroupID, nBranch))
                {
                    lot.LandedCost = oPPG.LandedCost;
                }
            }
        }

        private void DiscountsGridRefresh()
        {
            if (m_oDA.SchedulerConfiguration.VendorDiscounts)
            {
                discountControl1.RefreshGrid();
            }
        }

        /// <summary>
        /// Event handler used to properly sort by sales order line.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvParts_SortCompare(object sender, System.Windows.Forms.DataGridViewSortCompareEventArgs e)
        {
            if (e.Column.Name == "chSalesOrderLine")
            {
                try
                {
                    int iValueLeft = int.Parse(e.CellValue1.ToString());
                    int iValueRight = int.Parse(e.CellValue2.ToString());

                    if (iValueLeft > iValueRight)
                    {
                        e.SortResult = 1;
                    }
                    else if (iValueLeft < iValueRight)
                    {
                        e.SortResult = -1;
                    }
                    else
                    {
                        e.SortResult = 0;
                    }
                    e.Handled = true;
                }
                catch
                {
                    // Values that are not integers fall back to the grid's default comparison.
                    e.Handled = false;
                }
            }
            else
            {
                e.Handled = false;
            }
        }

    }
}
