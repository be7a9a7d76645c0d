/*
 * Saves, validates and prints a purchase order held by the control, copying values from the form's
 * combos, text boxes and date pickers into the shared m_oPurchaseOrder and passing it to the data
 * access object m_oDA. ValidateForm checks vendor, location, shipping cost, line quantities,
 * receiving thresholds and cost ceilings, but it also resolves the vendor shipment, may change the
 * status combo and renumbers the lines, so it changes state as well as checking it.
 * SavePurchaseOrder writes variances and the order, then copies shipment-wide discounts and landed
 * costs onto the other orders of the same vendor shipment, and finally requests an edit lock if
 * none is held. The static quantity check and message builder take every input as a parameter, so
 * they can run without a control instance.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;
using System.Text;

namespace ZALDETIA.SchedulerNET
{
    public partial class PurchaseOrderControlRevised : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// This method saves the entire purchase order.
        /// </summary>
        public void SavePurchaseOrder()
        {
            // The wait cursor is reset both on the success path and in the catch block, because
            // there is no finally.
            this.Cursor = Cursors.WaitCursor;
            // Any exception from the steps below goes to the error dialog; steps that already ran,
            // such as the variance save, are not undone.
            try
            {
                // Variances are written before the order itself whenever a variance list exists; a
                // null list skips this step.
                if (m_alVariance != null)
                {
                    // Save the PO Variances
                    m_oDA.SaveVariance(m_alVariance);
                }

                // Save all data for the purchase order
                int iShippingAddressID = 0;

                // In an interactive save the branch comes from the selected combo item; in a
                // silent save it is looked up by name from m_sSelectedLocation.
                if (m_bNotSilentSave)
                {
                    // Take the shipping address from the combo
                    iShippingAddressID = (cboBranches.SelectedItem as POBranch).BranchID;
                }
                else
                {
                    // An empty location name, or a name that matches no branch in the combo,
                    // leaves the shipping address ID at 0.
                    if (!m_sSelectedLocation.Equals(String.Empty))
                    {
                        foreach (POBranch oCurrentBranch in cboBranches.Items)
                        {
                            // Names are compared exactly and case-sensitively, and the first
                            // matching branch wins.
                            if (oCurrentBranch.Name == m_sSelectedLocation)
                            {
                                iShippingAddressID = oCurrentBranch.BranchID;
                                break;
                            }
                        }
                    }
                }
                // This must be set before the vendor relations below, because
                // CreateItemRelationToVendor uses ShippingAddressID as the branch.
                m_oPurchaseOrder.ShippingAddressID = iShippingAddressID;

                if (txtShippingCost.Text.Length > 0)
                {
                    // A dollar sign is stripped before conversion, so "$12.50" becomes 12.50; the
                    // value passes through decimal and is then cast to double.
                    m_oPurchaseOrder.ShippingCost = (double)Convert.ToDecimal(txtShippingCost.Text.Replace("$", ""));
                }
                else
                {
                    // An empty shipping cost box is saved as zero rather than left unchanged.
                    m_oPurchaseOrder.ShippingCost = 0;
                }

                // Creates a relation between item and vendor for each item entered.
                if (m_bCreateItemRelationToVendor && m_aInventoryItems != null)
                {
                    // Each inventory item gets a relation to the vendor currently chosen in the
                    // vendor combo; existing relations are kept as they are.
                    for (int i = 0; i < m_aInventoryItems.Count; i++)
                    {
                        CreateItemRelationToVendor((InventoryItem)m_aInventoryItems[i], (POVendor)cboVendors.SelectedItem);
                    }
                }

                // Any status other than Closed is parsed back from the combo's display text into
                // the enum; Closed is set directly.
                if (!IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Closed))
                {
                    m_oPurchaseOrder.Status = GetEnumValueFromDisplayString<PurchasedPartStatusEnum>(comboStatus.SelectedItem.ToString());
                }
                else
                {
                    m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Closed;
                }

                // With approval tiers on, an unchecked approval box passes the current user to
                // UpdatePOStatus; a checked box moves Requested or NoApprovalNeeded orders to
                // Ordered.
                if (m_bPOApprovalTiers)
                {
                    if (!chkPOApproval.Checked)
                    {
                        // They just approved the PO update
                        UpdatePOStatus(m_oAppObject.User.UserID);
                    }
                    else
                    {
                        if (m_oPurchaseOrder.Status == PurchasedPartStatusEnum.Requested || m_oPurchaseOrder.Status == PurchasedPartStatusEnum.NoApprovalNeeded)
                        {
                            m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Ordered;
                        }

                        // Inside this branch the approval box is checked, so AwaitingApproval is
                        // always set to false here.
                        m_oPurchaseOrder.AwaitingApproval = !chkPOApproval.Checked;
                    }
                }

                // The number is captured before the save so that a new number assigned during the
                // save can be detected and reported below.
                int iOriginalNumber = m_oPurchaseOrder.PurchaseOrderNumber;

                // With no FOB selected, the order keeps whatever FOB ID and name it already had.
                if (comboFOB.SelectedItem != null)
                {
                    m_oPurchaseOrder.FreeOnBoardID = ((FreeOnBoard)comboFOB.SelectedItem).FOBID;
                    m_oPurchaseOrder.FreeOnBoardName = ((FreeOnBoard)comboFOB.SelectedItem).Name;
                }
                m_oPurchaseOrder.ShippingMethod = comboPOShipMethod.Text;
                m_oPurchaseOrder.ExpectedDate = dtpExpectedDate.Value;               
                m_oPurchaseOrder.Comment = txtComment.Text;
                // A disabled Outstanding box leaves IsOutstanding untouched.
                if (chkOutstanding.Enabled)
                {
                    m_oPurchaseOrder.IsOutstanding = chkOutstanding.Checked;
                }

                // HasPOChanged is evaluated after the form values above have been copied onto the
                // order, so it sees the edited state.
                m_oPurchaseOrder.IsModified = HasPOChanged();

                // IsSent is nullable: it stays null when it has never been set and the box is
                // unchecked, and otherwise takes the box's state.
                if (m_oPurchaseOrder.IsSent.HasValue || chkSent.Checked)
                {
                    m_oPurchaseOrder.IsSent = chkSent.Checked;
                }

                m_oPurchaseOrder.VendorShipmentName = txtVendorShipment.Text;
                // A checked hold date keeps only its date part; an unchecked one is stored as
                // DateTime.MinValue.
                if (dtpVendorHoldDate.Checked)
                {
                    m_oPurchaseOrder.HoldDate = dtpVendorHoldDate.Value.Date;
                }
                else
                {
                    m_oPurchaseOrder.HoldDate = DateTime.MinValue;
                }
                // After the save the status combo is reselected from the saved status, so the form
                // shows the value that was written.
                m_oDA.SavePurchaseOrder(m_oPurchaseOrder, InternalRequisition);
                SelectComboStatusEnumValue(m_oPurchaseOrder.Status);

                // Both propagation steps run after the order is saved, and each reloads the
                // purchase order first; they do nothing unless the matching feature is enabled and
                // the order belongs to a vendor shipment.
                SaveDiscountsAcrossShipment();
                SaveLandedCostsAcrossShipment();
                // The cursor is restored here, before any message box in the rest of the method
                // can appear.
                this.Cursor = Cursors.Default;

                // If the save gave the order a different number, the label is refreshed and the
                // user is told both the old and the new number.
                if (iOriginalNumber != m_oPurchaseOrder.PurchaseOrderNumber)
                {
                    PopulatePurchaseOrderLabel();
                    ZALDETIABox.Show(String.Format("The original Purchase Order Number '{0}' has expired. The Purchase Order has been saved with new number '{1}'.", iOriginalNumber, m_oPurchaseOrder.PurchaseOrderNumber), "Information", MessageBoxButtons.OK);
                }

                // The form is marked clean only after every save step above has succeeded.
                SetFlagIsDirty(false);
                // A lock is requested only when none is held; if the request returns null, no lock
                // ID is stored and the next save asks again.
                if (m_iLockID == 0)
                {
                    ZALDETIA.SchedulerNET.Data.LockInfo oLI = ZALDETIA.SchedulerNET.Data.IxraRa.RequestLock(m_oDA.SchedulerConfiguration, m_oAppObject.User.UserID.ToString(), "CalnoVio", ZALDETIA.SchedulerNET.Data.MasterTables.PurchaseOrder, m_oPurchaseOrder.PurchaseOrderID.ToString(), true, false, false);
                    if (oLI != null)
                    {
                        // A granted lock sets m_UnlockOnClose and keeps its ID, so later saves
                        // skip the request.
                        m_UnlockOnClose = true;
                        m_iLockID = Convert.ToInt32(oLI.LockID);
                    }
                }
                // The print button follows the stored print security flag, and
                // SetVendorIntegrationFlag runs before the EDI button reads
                // m_VendorHasIntegrationInfo.
                btnPrintFax.Enabled = m_bSetPrintSecurity;
                SetVendorIntegrationFlag();
                btnVendorEDI.Enabled = m_VendorHasIntegrationInfo;
            }
            catch (Exception ex)
            {
                this.Cursor = Cursors.Default;
                // The error handler dialog is shown modally for the caught exception and then
                // disposed.
                ErrorHandler oErrorHandler = new ErrorHandler(ex);
                oErrorHandler.ShowDialog();
                oErrorHandler.Dispose();
            }
        }

        /// <summary>
        /// Performs the save of landed costs across a vendor shipment, required if this PO is part of one and the landed 
        /// cost is calculted across the shipment.
        /// </summary>
        void SaveLandedCostsAcrossShipment()
        {
            // Only landed costs flagged CalculateAcrossShipment are propagated; they are cloned
            // and keyed by template ID, so each other order receives its own independent copies.
            if (m_oDA.SchedulerConfiguration.LandedCosts && m_oPurchaseOrder.VendorShipmentID != 0)
            {
                // The purchase order is reloaded before its landed costs are read.
                ReloadPurchaseOrder();
                List<KeyValuePair<int, LandedCost>> shipmentLandedCosts = new List<KeyValuePair<int, LandedCost>>();
                foreach (LandedCost landedCost in m_oPurchaseOrder.LandedCosts)
                {
                    if (landedCost.CalculateAcrossShipment)
                    {
                        shipmentLandedCosts.Add(new KeyValuePair<int, LandedCost>(landedCost.LandedCostTemplateID, (LandedCost)landedCost.Clone()));
                    }
                }
                // The shipment test repeats the outer one; the real gate here is that at least one
                // shipment-wide cost exists.
                if (m_oPurchaseOrder.VendorShipmentID != 0 && shipmentLandedCosts.Count > 0)
                {
                    List<PurchaseOrder> orders = m_oDA.GetPurchaseOrdersForVendorShipmentID(m_oPurchaseOrder.VendorShipmentID);
                    // A shipment that contains only this order has no other order to update.
                    if (orders.Count > 1)
                    {
                        foreach (PurchaseOrder order in orders)
                        {
                            if (order.PurchaseOrderID != m_oPurchaseOrder.PurchaseOrderID)
                            {
                                // Each other order is loaded in full so that its complete landed
                                // cost list can be rebuilt and saved.
                                PurchaseOrder entireOrder = m_oDA.LoadPurchaseOrder(order.PurchaseOrderID, true);
                                LandedCostList landedCosts = new LandedCostList();
                                // Each order gets a fresh copy of the candidate list, so matches
                                // removed while handling one order do not affect the next.
                                List<KeyValuePair<int, LandedCost>> remainingLandedCosts = new List<KeyValuePair<int, LandedCost>>(shipmentLandedCosts);
                                // The rebuilt list keeps the other order's non-shipment costs as
                                // clones and replaces each of its shipment-wide costs with a clone
                                // of this PO's cost for the same template. Example: this PO has
                                // shipment costs for templates 4 and 9, and the other order has a
                                // local cost and a template 4 shipment cost, so the new list is
                                // that local cost plus this PO's template 4 cost. A shipment-wide
                                // cost with no remaining match is left out, and costs the other
                                // order lacks are not added.
                                foreach (LandedCost landedCost in entireOrder.LandedCosts)
                                {
                                    if (landedCost.CalculateAcrossShipment)
                                    {
                                        int indexToRemove = -1;
                                        for (int i = 0; i < remainingLandedCosts.Count; i++)
                                        {
                                            KeyValuePair<int, LandedCost> shipmentLandedCost = remainingLandedCosts[i];
                                            if (shipmentLandedCost.Key == landedCost.LandedCostTemplateID)
                                            {
                                                landedCosts.Add((LandedCost)shipmentLandedCost.Value.Clone());
                                                indexToRemove = i;
                                                break;
                                            }
                                        }
                                        // Removing the matched entry lets each template match once
                                        // per order, so a second shipment-wide cost with the same
                                        // template on the other order finds no match.
                                        if (indexToRemove > -1)
                                        {
                                            remainingLandedCosts.RemoveAt(indexToRemove);
                                        }
                                    }
                                    else
                                    {
                                        landedCosts.Add((LandedCost)landedCost.Clone());
                                    }
                                }
                                entireOrder.LandedCosts = landedCosts;
                                // The landed cost control is initialized with the other order and
                                // its grid refreshed before that order's costs are saved.
                                landedCostControl1.Initialize(m_oDA, m_oAppObject, entireOrder, m_oIcon, null);
                                landedCostControl1.RefreshGrid();
                                m_oDA.SaveLandedCosts(entireOrder.LandedCosts, entireOrder.PurchaseOrderID);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Performs the save of discounts across a vendor shipment, required if this PO is part of one and the 
        /// discount is calculated across the shipment.
        /// </summary>
        void SaveDiscountsAcrossShipment()
        {
            // Discounts follow the same scheme as landed costs: shipment-wide discounts from the
            // reloaded order are cloned and keyed by VendorDiscountTemplateID.
            if (m_oDA.SchedulerConfiguration.VendorDiscounts && m_oPurchaseOrder.VendorShipmentID != 0)
            {
                ReloadPurchaseOrder();
                List<KeyValuePair<int, VendorDiscount>> shipmentDiscounts = new List<KeyValuePair<int, VendorDiscount>>();
                foreach (VendorDiscount discount in m_oPurchaseOrder.Discounts)
                {
                    if (discount.CalculateAcrossShipment)
                    {
                        shipmentDiscounts.Add(new KeyValuePair<int, VendorDiscount>(discount.VendorDiscountTemplateID, (VendorDiscount)discount.Clone()));
                    }
                }
                if (m_oPurchaseOrder.VendorShipmentID != 0 && shipmentDiscounts.Count > 0)
                {
                    List<PurchaseOrder> orders = m_oDA.GetPurchaseOrdersForVendorShipmentID(m_oPurchaseOrder.VendorShipmentID);
                    // Only shipments with more than one order are processed, and the current order
                    // itself is skipped.
                    if (orders.Count > 1)
                    {
                        foreach (PurchaseOrder order in orders)
                        {
                            if (order.PurchaseOrderID != m_oPurchaseOrder.PurchaseOrderID)
                            {
                                PurchaseOrder entireOrder = m_oDA.LoadPurchaseOrder(order.PurchaseOrderID, true);
                                VendorDiscountList discounts = new VendorDiscountList();
                                // A fresh copy of the candidates per order means each template is
                                // matched at most once on each other order; unmatched
                                // shipment-wide discounts are left out, and local discounts are
                                // cloned across unchanged.
                                List<KeyValuePair<int, VendorDiscount>> remainingDiscounts = new List<KeyValuePair<int, VendorDiscount>>(shipmentDiscounts);
                                foreach (VendorDiscount discount in entireOrder.Discounts)
                                {
                                    if (discount.CalculateAcrossShipment)
                                    {
                                        int indexToRemove = -1;
                                        for (int i = 0; i < remainingDiscounts.Count; i++)
                                        {
                                            KeyValuePair<int, VendorDiscount> shipmentDiscount = remainingDiscounts[i];
                                            if (shipmentDiscount.Key == discount.VendorDiscountTemplateID)
                                            {
                                                discounts.Add((VendorDiscount)shipmentDiscount.Value.Clone());
                                                indexToRemove = i;
                                                break;
                                            }
                                        }
                                        if (indexToRemove > -1)
                                        {
                                            remainingDiscounts.RemoveAt(indexToRemove);
                                        }
                                    }
                                    else
                                    {
                                        discounts.Add((VendorDiscount)discount.Clone());
                                    }
                                }
                                // The discount control is initialized with the other order before
                                // its Discounts are replaced, and the rebuilt list is then saved
                                // for that order's ID.
                                discountControl1.Initialize(m_oDA, m_oAppObject, entireOrder, m_oIcon, null);
                                entireOrder.Discounts = discounts;
                                m_oDA.SaveVendorDiscountsForPurchaseOrder(entireOrder.Discounts, entireOrder.PurchaseOrderID);
                            }
                        }
                    }
                }
            }
        }


        private void VendorShipmentChanged()
        {
            // The trimmed shipment name is written to the order, then the shipment ID for that
            // name and the order's vendor is looked up.
            m_oPurchaseOrder.VendorShipmentName = txtVendorShipment.Text.Trim();
            bool receivedShipment = false;
            int id = m_oDA.GetVendorShipmentIDForNameAndVendor(m_oPurchaseOrder.VendorID, m_oPurchaseOrder.VendorShipmentName, out receivedShipment);
            // The shipment's landed costs and discounts are pushed into their controls only for
            // enabled features; the discount lookup also passes this order's ID.
            if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                landedCostControl1.SetShipmentLandedCosts(m_oDA.GetLandedCostsForVendorShipment(id));
            }
            if (m_oDA.SchedulerConfiguration.VendorDiscounts)
            {
                discountControl1.SetShipmentDiscounts(m_oDA.GetVendorDiscountsForVendorShipment(id, m_oPurchaseOrder.PurchaseOrderID));
            }
        }

        /// <summary>
        /// Creates a relation between item and vendor.
        /// </summary>
        /// <param name="oInventoryItem">Inventory Item.</param>
        /// <param name="oVendor">Vendor.</param>
        private void CreateItemRelationToVendor(InventoryItem oInventoryItem, POVendor oVendor)
        {
            // Builds a vendor part record with zero cost and an empty description, using the item
            // code as both the product code and the vendor part number.
            VendorPart oVP = new VendorPart();

            oVP.ItemID = oInventoryItem.ItemID;
            oVP.Group = oInventoryItem.GroupName;
            oVP.ProductCode = oInventoryItem.Code;
            oVP.Category = oInventoryItem.Category;
            oVP.VendorPartNumber = oInventoryItem.Code;
            oVP.VendorPartDescription = string.Empty;
            oVP.Cost = 0;
            oVP.VendorName = oVendor.Name;
            oVP.VendorID = oVendor.VendorID;
            // The branch is the order's shipping address, so it must be assigned before this
            // method is called.
            oVP.BranchID = m_oPurchaseOrder.ShippingAddressID;

            // An existing record for the same item, branch and vendor blocks the save, so repeated
            // saves create at most one record per combination and never overwrite an existing
            // cost.
            VendorPart vpl = m_oDA.GetVendorPartLocation(oVP.ItemID, oVP.BranchID, oVP.VendorID);
            if (vpl == null)
            {
                m_oDA.SaveVendorPartLocation(oVP);
            }
        }

        /// <summary>
        /// This method prints the purchase order.
        /// </summary>
        public void PrintPurchaseOrder()
        {
            // The chooser lists the user's active purchase order reports first, followed by the
            // default ones.
            ArrayList alScheduleDefaultActiveReports = new ArrayList();
            alScheduleDefaultActiveReports.AddRange(m_oDA.GetAllScheduleActiveReports(true, m_oAppObject.User, SchedulerActiveReportTypes.PurchaseOrder));
            alScheduleDefaultActiveReports.AddRange(m_oDA.GetAllScheduleDefaultActiveReports(m_oAppObject.User, SchedulerActiveReportTypes.PurchaseOrder));

            string sSchedulerAppPath = string.Empty;
            // The directory of this assembly is found by cutting its location at the last
            // backslash, and it is passed to the reporting logic.
            sSchedulerAppPath = typeof(PurchaseOrderControlRevised).Assembly.Location;
            sSchedulerAppPath = sSchedulerAppPath.Substring(0, sSchedulerAppPath.LastIndexOf("\\"));

            PurchasingReportingLogicRevised oPRL = new PurchasingReportingLogicRevised(m_oDA, m_oPurchaseOrder, sSchedulerAppPath, m_oDA.SchedulerConfiguration, m_oIcon, m_oAppObject, m_iPOFaxEmailMethod);
            ReportChooser oRC = new ReportChooser(alScheduleDefaultActiveReports, true, true);
            // Print, view and fax requests from the chooser are forwarded to the reporting logic
            // object.
            oRC.PrintReports += new ReportChooser.OnPrintReportsHandler(oPRL.PrintReports);
            oRC.ViewReport += new ReportChooser.OnViewReportHandler(oPRL.ViewReport);
            oRC.FaxReports += new ReportChooser.OnFaxReportsHandler(oPRL.FaxReports);
            // Only an OK close without a view can mark the order sent: either the chooser reports
            // no print, or the configuration treats printing as sending.
            if (oRC.ShowDialog(this) == DialogResult.OK && !oRC.IsViewed)
            {
                if (!oRC.IsPrinted || m_oDA.SchedulerConfiguration.PurchaseOrderSentOnPrint)
                {
                    // Both the order flag and the checkbox are set, because a later save copies
                    // chkSent back into IsSent.
                    m_oPurchaseOrder.IsSent = true;
                    chkSent.Checked = true;
                }
            }
            oRC.Dispose();
        }

        private bool ValidateForm()
        {
            // Each failing check reports its problem and returns false at once, so the later
            // checks and the state changes further down run only when the earlier checks pass.
            if (cboVendors.SelectedIndex <= -1)
            {
                cboVendors.Focus();
                ZALDETIABox.Show("Vendor is not selected", "Warning", MessageBoxButtons.OK);
                return false;
            }
            if (cboBranches.SelectedItem == null)
            {
                cboBranches.Focus();
                ZALDETIABox.Show("Ship to location is not selected", "Warning", MessageBoxButtons.OK);
                return false;
            }
            // A non-numeric shipping cost is rejected only when landed costs are disabled.
            if (txtShippingCost.Text.Length > 0)
            {
                if (!IsNumeric(txtShippingCost.Text))
                {
                    if (!m_oDA.SchedulerConfiguration.LandedCosts)
                    {
                        txtShippingCost.Focus();
                        ZALDETIABox.Show("Shipping cost is not a valid number", "Warning", MessageBoxButtons.OK);
                        return false;
                    }
                }
            }

            // bCheckedLines records that the line validations already ran, so the Requested status
            // check below does not repeat them.
            bool bCheckedLines = false;

            if (comboStatus.SelectedItem != null && m_oPurchaseOrder.PurchasedPartsGroups != null)
            {
                // With a status selected, lines get the ordered checks (positive quantity,
                // obsolete parts) as well as the min/max/fixed checks.
                if (!DoPurchasedPartLineBasedValidations(true, true))
                {
                    return false;
                }
                bCheckedLines = true;

                if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.PartiallyReceived) || IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Ordered))
                {
                    bool bAllParts = true;
                    foreach (PurchasedPartsGroup group in m_oPurchaseOrder.PurchasedPartsGroups)
                    {
                        // Quantities are rounded to four places before comparing, so tiny floating
                        // point remainders do not count. Example: quantity 10 with 6 previously
                        // received and 4 now gives 10, which counts as fully received.
                        if (Math.Round((group.PreviousQuantityReceived + group.QuantityReceived), 4) < Math.Round(group.Quantity, 4))
                        {
                            // Only when the previous status was Rejected or Closed does a short
                            // line with some quantity received get its own status set to
                            // PartiallyReceived.
                            bool bUseFix = (m_oPurchaseOrder.PreviousStatus == PurchasedPartStatusEnum.Rejected || m_oPurchaseOrder.PreviousStatus == PurchasedPartStatusEnum.Closed);
                            if (((group.PreviousQuantityReceived + group.QuantityReceived) > 0) && bUseFix)
                            {
                                group.Status = PurchasedPartStatusEnum.PartiallyReceived;
                            }

                            bAllParts = false;
                        }
                    }
                    // If every line is fully received, the user must accept Closed or the save
                    // stops.
                    if (bAllParts)
                    {
                        if (MessageBox.Show("All parts have been received." +
                                " The status of the purchase order can not be PartiallyReceived or Outstanding." +
                                " Would you like \nto change the status to Closed?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                        {
                            SelectComboStatusEnumValue(PurchasedPartStatusEnum.Closed);
                        }
                        else
                        {
                            return false;
                        }
                    }
                }
            }

            string sMessage = String.Empty;
            // The threshold check fills sMessage with the text shown to the user when it fails.
            if (!m_oDA.ValidatePurchaseOrderReceivingThresholds(m_oPurchaseOrder, ref sMessage))
            {
                MessageBox.Show(sMessage, "Receiving Threshold Validation");
                return false;
            }

            // A Requested order whose lines were not checked above still gets the min/max/fixed
            // checks, without the ordered checks.
            if (cboBranches.SelectedItem != null && m_oPurchaseOrder.Status == PurchasedPartStatusEnum.Requested && !bCheckedLines)
            {
                if (!DoPurchasedPartLineBasedValidations(false, true))
                {
                    return false;
                }
                bCheckedLines = true;
            }

            // Cost ceilings apply only to users who may not exceed them: first the vendor-wide
            // total, then each line's extended cost against the vendor part for this branch and
            // vendor; the first offending line ends validation.
            if (!m_CanExceedVendorMaxTotalCost)
            {
                if (m_ExceedsVendorMaxTotalCost)
                {
                    POVendor oSelectedVendor = ((POVendor)cboVendors.SelectedItem);
                    MessageBox.Show("The total cost of the purchase order exceeds the max total cost specified for the vendor of " +
                            oSelectedVendor.MaxTotalPOCost.ToString("C") + ". The cost must be lowered before the purchase order can be saved.",
                            "Vendor Max Total Cost Exceeded", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                foreach (PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
                {
                    if (ppg.ExceedsMaxCost)
                    {
                        VendorPart vPart = m_oDA.GetVendorPartLocation(ppg.ItemMasterID,
                                m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
                        MessageBox.Show("The extended cost of part number " + ppg.PartCode + " exceeds the max cost specified for the vendor and ship to location of " +
                                vPart.MaxPurchaseOrderCost.ToString("C") + ". The cost must be lowered before the purchase order can be saved.",
                                "Part Max Cost Exceeded", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return false;
                    }
                }
            }

            // && binds tighter than ||, so this runs when a name is typed for an order that had no
            // shipment, or when the shipment ID differs from the one originally loaded.
            if (m_iOriginalVendorShipmentID == 0 && txtVendorShipment.Text.Trim() != string.Empty || m_iOriginalVendorShipmentID != m_oPurchaseOrder.VendorShipmentID)
            {
                bool receivedShipment = false;
                int id = m_oDA.GetVendorShipmentIDForNameAndVendor(m_oPurchaseOrder.VendorID, txtVendorShipment.Text.Trim(), out receivedShipment);
                // An existing shipment with received orders is used only after the user confirms;
                // an existing unreceived one is used directly; otherwise a new shipment is created
                // under the trimmed name.
                if (receivedShipment)
                {
                    if (MessageBox.Show("The vendor shipment has purchase orders that have already been received. Using this shipment may result in cost inaccuracies. Are you sure you want to continue?", "Shipment Already Received", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                    {
                        return false;
                    }
                    m_oPurchaseOrder.VendorShipmentID = id;
                }
                else if (id > 0)
                {
                    m_oPurchaseOrder.VendorShipmentID = id;
                }
                else
                {
                    m_oPurchaseOrder.VendorShipmentID = m_oDA.AddVendorShipment(m_oPurchaseOrder.VendorID, txtVendorShipment.Text.Trim());
                }
            }

            // Landed cost data is validated last, so the line renumbering below happens only when
            // the whole form is valid.
            if (m_oDA.SchedulerConfiguration.LandedCosts && !landedCostControl1.ValidData())
            {
                return false;
            }
            
            
            // Lines are sorted by PartOrder and renumbered from 1 with no gaps; for example,
            // orders 3, 7 and 10 become 1, 2 and 3.
            m_oPurchaseOrder.PurchasedPartsGroups.Sort(delegate(PurchasedPartsGroup x, PurchasedPartsGroup y)
            {
                return x.PartOrder.CompareTo(y.PartOrder);
            });
            for (int i = 1; i <= m_oPurchaseOrder.PurchasedPartsGroups.Count; ++i)
            {
                m_oPurchaseOrder.PurchasedPartsGroups[i - 1].PartOrder = i;
            }

            return true;
        }

        /// <summary>
        /// Does all the validations related to the purchased part lines on the PO.
        /// </summary>
        /// <param name="DoOrderedChecks">
        /// Should the tests for items with Status='Ordered' be done?
        /// Usually indicates the user is setting the PO status to "PartiallyReceived" or "Ordered"; 
        /// </param>
        /// <param name="DoMinMaxFixedQuantityChecks">
        /// Should the tests for min/max/fixed quantity be done?
        /// </param>
        /// <returns>
        /// True if there are no validation errors or the user confirmed the errors.
        /// False if there are validation errors and the user wants to go back and fix them.
        /// </returns>
        private bool DoPurchasedPartLineBasedValidations(bool DoOrderedChecks, bool DoMinMaxFixedQuantityChecks)
        {
            // The result stays true when there are no lines or no messages; otherwise it is true
            // only if the user closes the message dialog with OK.
            bool bStatus = true;
            if (m_oPurchaseOrder.PurchasedPartsGroups != null)
            {
                List<string> warningMessages = new List<string>();
                List<string> errorMessages = new List<string>();

                for (int i = 0; i < m_oPurchaseOrder.PurchasedPartsGroups.Count; ++i)
                {
                    PurchasedPartsGroup ppg = m_oPurchaseOrder.PurchasedPartsGroups[i];
                    // Lines marked for deletion or rejected are skipped, but message line numbers
                    // still count them, since they use the list index plus one.
                    if (!ppg.ToBeDeleted && ppg.Status != PurchasedPartStatusEnum.Rejected)
                    {
                        double currentQuantity = ppg.Quantity;
                        bool canOrderLine = true;

                        if (DoOrderedChecks)
                        {
                            // A non-positive quantity is an error and also skips the min/max/fixed
                            // checks for that line.
                            if (currentQuantity <= 0)
                            {
                                errorMessages.Add("Line " + (i + 1).ToString() + ": Quantity must be positive to be ordered.");
                                canOrderLine = false;
                            }
                            if (m_bCheckForObsoleteParts)
                            {
                                // The obsolete part lookup runs only for lines not yet saved; an
                                // obsolete part adds an error but does not stop the quantity
                                // checks. The wording mentions linked parts when that setting is
                                // on.
                                if (ppg.IsNew || ppg.PurchasedPartsGroupID == 0)
                                {
                                    if (m_oDA.HasObsoletePart(ppg.ItemMasterID))
                                    {
                                        errorMessages.Add("Line " + (i + 1).ToString() + ": '" + ppg.PartCode + "' " +
                                            ((m_oDA.SchedulerConfiguration.EnableLinkedParts) ? "is or is linked to" : "is") + " an obsolete part and cannot be used on a purchase order.");
                                    }
                                }
                            }
                        }

                        if (canOrderLine)
                        {
                            // Passing null vendor part info with loading allowed makes the helper
                            // fetch the record for this order's branch and vendor.
                            CheckMinMaxFixedQuantitiesForPurchasedPartLine(currentQuantity, ppg, warningMessages, errorMessages,
                                "Line " + (i + 1).ToString(), m_oDA, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID,
                                m_bCanOverrideMinReorderQuantity, m_bOverrideFixedReorderQuantity, m_bCannotExceedMaxOrderQuantity, null, true);
                        }
                    }
                }
                if ((warningMessages.Count > 0) || (errorMessages.Count > 0))
                {
                    // The dialog receives both lists and the parent form's icon, and the using
                    // block disposes it after it closes.
                    using (FormDisplayPurchasedPartValidationMessages fdppvm =
                        new FormDisplayPurchasedPartValidationMessages(warningMessages, errorMessages, this.ParentForm.Icon, m_oDA.SchedulerConfiguration, true))
                    {
                        bStatus = (fdppvm.ShowDialog(this) == DialogResult.OK);
                    }
                }
            }
            return bStatus;
        }

        /// <summary>
        /// Does the checks for min/max/fixed quantity for a purchased part line. Uses the passed bools to decide between warnings and errors.
        /// If CurrentQuantity and original/validates matches then treat the data as validated.
        /// </summary>
        public static void CheckMinMaxFixedQuantitiesForPurchasedPartLine(double CurrentQuantity, PurchasedPartsGroup PurchasedPartsGroupForLine,
            List<string> WarningMessages, List<string> ErrorMessages, string LineIdentifier,
            BaseDataAccess BaseDataAccess, int BranchID, int VendorID,
            bool CanOverrideMinReorderQuantity, bool CanOverrideFixedReorderQuantity, bool CannotExceedMaxOrderQuantity,
            VendorPart VendorPartInfo, bool LoadVendorPartInfo)
        {
            // The checks are skipped when the quantity equals either the original or the last
            // validated quantity, so an unchanged or already accepted quantity is not reported
            // again; a null value never matches.
            if ((PurchasedPartsGroupForLine.QuantityOriginal == null || ((double)PurchasedPartsGroupForLine.QuantityOriginal) != CurrentQuantity)
                    && (PurchasedPartsGroupForLine.QuantityValidated == null || ((double)PurchasedPartsGroupForLine.QuantityValidated) != CurrentQuantity))
            {
                // Vendor part info is fetched only when the caller allows loading and passed none;
                // if no record is found, no message is added.
                if (LoadVendorPartInfo && (VendorPartInfo == null))
                {
                    VendorPartInfo = BaseDataAccess.GetVendorPartLocation(PurchasedPartsGroupForLine.ItemMasterID, BranchID, VendorID);
                }
                if (VendorPartInfo != null)
                {

                    string lineNumber = (String.IsNullOrEmpty(LineIdentifier) ? String.Empty : LineIdentifier + ": ");
                    string purchaseUoM = PurchasedPartsGroupForLine.PurchaseUoM;
                    double conversionFactor = PurchasedPartsGroupForLine.ConversionFactor;
                    // A factor found in the conversion cache for the purchase unit replaces the
                    // line's own factor.
                    Dictionary<string, double> conversionCache = BaseDataAccess.GetUnitOfMeasureConversionFactors(PurchasedPartsGroupForLine.ItemMasterID, PurchasedPartsGroupForLine.PurchaseUoM, PurchasedPartsGroupForLine.ConversionFactor);
                    if (conversionCache.ContainsKey(purchaseUoM))
                    {
                        conversionFactor = conversionCache[purchaseUoM];
                    }

                    // Do the min/max/fixed checks. Different total types since the quantity needs to be converted.
                    double quantityUnconverted = Math.Round(CurrentQuantity * conversionFactor, 4);

                    // Always use the converted quantities for readability.
                    double minQuantityUnconverted = Math.Round(VendorPart.GetMinimumReorderQuantityUnconverted(VendorPartInfo), 4);
                    // Quantities are compared in base units. Example: 5 boxes at factor 12 is 60,
                    // and a minimum of 100 fails and is reported as 8.33 boxes (100 / 12). A
                    // minimum of 0 means none, and override permission turns the error into a
                    // warning.
                    if (minQuantityUnconverted != 0 && quantityUnconverted < minQuantityUnconverted)
                    {
                        ((CanOverrideMinReorderQuantity) ? WarningMessages : ErrorMessages).Add(lineNumber + "The part quantity (" + CurrentQuantity.ToString() + " " + purchaseUoM +
                            ") is less than the minimum reorder quantity (" + (minQuantityUnconverted / conversionFactor).ToString("#.##") + " " + purchaseUoM + ").");
                    }
                    double fixedQuantityUnconverted = VendorPart.GetFixedReorderQuantityUnconverted(VendorPartInfo);
                    // The base quantity must be an exact multiple after rounding. Example: 60 with
                    // a fixed quantity of 24 leaves 12, so it is reported as not a multiple of 2
                    // boxes. A fixed quantity of 0 means none.
                    if (fixedQuantityUnconverted != 0 && Math.Round(quantityUnconverted % fixedQuantityUnconverted, 4) != 0)
                    {
                        ((CanOverrideFixedReorderQuantity) ? WarningMessages : ErrorMessages).Add(lineNumber + "The part quantity (" + CurrentQuantity.ToString() + " " + purchaseUoM +
                            ") is not a multiple of the fixed reorder quantity (" + (fixedQuantityUnconverted / conversionFactor).ToString("#.##") + " " + purchaseUoM + ").");
                    }
                    double maxQuantityUnconverted = Math.Round(VendorPart.GetMaximumReorderQuantityUnconverted(VendorPartInfo), 4);
                    // double.MaxValue means no maximum; going over the maximum is an error only
                    // when CannotExceedMaxOrderQuantity is set, and otherwise a warning.
                    if (maxQuantityUnconverted != double.MaxValue && quantityUnconverted > maxQuantityUnconverted)
                    {
                        ((CannotExceedMaxOrderQuantity) ? ErrorMessages : WarningMessages).Add(lineNumber + "The part quantity (" + CurrentQuantity.ToString() + " " + purchaseUoM +
                            ") is greater than the maximum order quantity (" + (maxQuantityUnconverted / conversionFactor).ToString("#.##") + " " + purchaseUoM + ").");
                    }
                }
            }
        }

        internal static string GetPartsLineValidationMessage(List<string> WarningMessages, List<string> ErrorMessages)
        {
            // This flag is true only when both lists have entries, and only then are the Errors
            // and Warnings headings written. Example: errors [A] and warnings [B] give Errors:, A,
            // Warnings:, B on separate lines, while errors [A, C] alone give just A and C.
            bool hasErrors = (WarningMessages.Count > 0 && ErrorMessages.Count > 0);

            StringBuilder sb = new StringBuilder();
            // hasVals tracks whether anything has been written yet, so a newline goes between
            // entries and never before the first.
            bool hasVals = false;

            if (ErrorMessages.Count > 0)
            {
                if (hasErrors)
                {
                    sb.Append("Errors:");
                    hasVals = true;
                }
                foreach (string msg in ErrorMessages)
                {
                    if (hasVals)
                    {
                        sb.Append(System.Environment.NewLine);
                    }
                    sb.Append(msg);
                    hasVals = true;
                }
            }

            if (WarningMessages.Count > 0)
            {
                if (hasErrors)
                {
                    if (hasVals)
                    {
                        sb.Append(System.Environment.NewLine);
                    }
                    sb.Append("Warnings:");
                    hasVals = true;
                }
                foreach (string msg in WarningMessages)
                {
                    if (hasVals)
                    {
                        sb.Append(System.Environment.NewLine);
                    }
                    sb.Append(msg);
                    hasVals = true;
                }
            }

            // Two empty lists give an empty string.
            return sb.ToString();
        }

        public static bool IsDate(Object dt)
        {
            // Any parse failure, including one thrown from dt.ToString(), is caught and returns
            // false.
            try
            {
                DateTime.Parse(dt.ToString());
                return true;
            }
            catch { }
            return false;
        }
        public static bool IsNumeric(Object dt)
        {
            double retNum = 0;
            // The trimmed text is parsed with the current culture and the parsed value is
            // discarded; only success is returned.
            bool isNum = Double.TryParse(dt.ToString().Trim(), out retNum);
            return isNum;
        }
    }
}
