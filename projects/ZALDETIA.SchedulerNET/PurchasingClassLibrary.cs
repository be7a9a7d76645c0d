/*
 * Writes a purchase order out through an integration object loaded by reflection. It also spreads
 * received quantities over purchase lots and purchased parts, and works out a purchase order's
 * status, line descriptions, expected date and base cost. Finally it builds default landed costs
 * and discounts and reconciles them with shipment totals. Every method is static and shares no
 * state; each works on the PurchaseOrder, PurchasedPartsGroup or VendorPart passed in and reads
 * settings and records through the given BaseDataAccess. The integration runs in a fixed order:
 * resolve settings, create the object, initialize it, check for data, optionally confirm through a
 * dialog, write the file, and only then flag the order as sent.
 */
using TormeVex;
using TormeVex.Inventory;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Holds no fields; every member is static and acts only on its arguments and the data access
    /// object it is given.
    /// </summary>
    public static class PurchasingClassLibrary
    {
        #region Integration
        /// <summary>
        /// Writes out all of the information in the XML integration format to the specified file.
        /// </summary>
        public static bool CreatePurchaseOrderIntegrationFile( int purchaseOrderID, int vendorID, string purchaseOrderNumber, bool skipDirectoryDialog, bool propagateExceptions, BaseDataAccess dataAccess)
        {
        	// Becomes true only after CreateFile returns without throwing; the finally block reads
        	// it, so the sent flag is set only when a file was written.
        	bool integrationSuccessful = false;
            try
            {
                // Starts from the scheduler configuration, then replaces each setting on its own
                // with the vendor's value when that value is non-empty. For example, a vendor with
                // only IntegrationFilePath set keeps the configured assembly and class but writes
                // to its own folder.
                string integrationAssembly = dataAccess.SchedulerConfiguration.PurchaseOrderIntegrationAssembly;
                string integrationClass = dataAccess.SchedulerConfiguration.PurchaseOrderIntegrationClass;
                string filePath = dataAccess.SchedulerConfiguration.PurchaseOrderIntegrationFilePath;

                // A null vendor leaves all three configured values in place.
                Vendor vendor = dataAccess.GetVendorInv(vendorID);

                if (vendor != null)
                {
                    if (!string.IsNullOrEmpty(vendor.IntegrationAssembly))
                    { integrationAssembly = vendor.IntegrationAssembly; }
                    if (!string.IsNullOrEmpty(vendor.IntegrationClass))
                    { integrationClass = vendor.IntegrationClass; }
                    if (!string.IsNullOrEmpty(vendor.IntegrationFilePath))
                    { filePath = vendor.IntegrationFilePath; }
                }                

                // When either the assembly or the class is empty, nothing is attempted: no dialog,
                // no exception, and the method returns false. The folder check below is reached
                // only when both are set.
                if (integrationAssembly.Length > 0 && integrationClass.Length > 0)
                {
                    // A missing folder throws here, so the catch block either passes it to the
                    // caller or shows it in the error dialog, depending on propagateExceptions.
                    if (System.IO.Directory.Exists(filePath))
                    {
                        // Returns null only when propagateExceptions is false and the object could
                        // not be built; a message has already been shown by then, and this method
                        // just returns false.
                        IPuchaseOrderIntegrationFile poIntegration = CreatePOIntegrationObject(integrationAssembly, integrationClass, propagateExceptions);
                        if (poIntegration != null)
                        {
                            // The object gets the order number and target folder before DataExists
                            // and FileName are queried; when DataExists is false, nothing is
                            // written and the result stays false.
                            poIntegration.Initialize(dataAccess, purchaseOrderNumber.ToString(), filePath);
                            if (poIntegration.DataExists())
                            {
                                // Defaults to OK so that skipping the dialog goes straight to
                                // writing, using the file name the integration object proposes.
                                DialogResult result = DialogResult.OK;
                                string dialogFileName = poIntegration.FileName();
                                if (!skipDirectoryDialog)
                                {
                                    // The dialog starts from the proposed file name and returns
                                    // the name the user settles on; any result other than OK skips
                                    // writing. FileName is read before Dispose.
                                    FormIntegrationDialog integrationDialogForm = new FormIntegrationDialog();
                                    integrationDialogForm.Initialize(purchaseOrderNumber.ToString(), poIntegration.FileName());
                                    result = integrationDialogForm.ShowDialog();
                                    dialogFileName = integrationDialogForm.FileName;
                                    integrationDialogForm.Dispose();
                                }
                                if (result == DialogResult.OK)
                                {
                                    // Receives the dialog's file name, or the object's own
                                    // FileName when the dialog was skipped.
                                    poIntegration.CreateFile( dialogFileName);
                                    integrationSuccessful = true;
                                }
                            }
                        }
                    }
                    else { throw new Exception("FilePath '" + filePath + "' does not exist."); }
                }
            }
            catch (Exception ex)
            {
                // A bare throw keeps the original stack trace. Otherwise the error dialog is shown
                // and false is returned; in both cases the finally block still runs.
                if (propagateExceptions) { throw; }
                else
                {
                    ErrorHandler handler = new ErrorHandler(ex);
                    handler.ShowDialog();
                    handler.Dispose();
                }
            }
            finally
            {
                // Runs after the catch as well, but the flag is true only if CreateFile completed.
                // An exception from the update here is outside the try, so it reaches the caller
                // even when propagateExceptions is false.
                if( integrationSuccessful)
                {
                    // Flag the PurchaseOrder as having been sent
                    List<int> purchaseOrderIDs = new List<int>();
                    // The update takes a batch of IDs, so the single order is wrapped in a
                    // one-item list; true marks it as sent.
                    purchaseOrderIDs.Add(purchaseOrderID);
                    dataAccess.UpdateSentFlagForPurchaseOrders(purchaseOrderIDs, true);
                }
            }
            return integrationSuccessful;
        }

        /// <summary>
        /// Creates the PO Integration object.
        /// </summary>
        /// <returns></returns>
        private static IPuchaseOrderIntegrationFile CreatePOIntegrationObject(string assemblyName, string className, bool propagateExceptions)
        {
            // Stays null on every failure path when propagateExceptions is false, after a message
            // box has been shown; when it is true, any failure ends in an exception instead.
            IPuchaseOrderIntegrationFile integrationObject = null;
            try
            {
                string integrationAssembly = assemblyName;
                string integrationClass = className;
                // The only caller shown here checks both lengths before calling, so this branch
                // matters only for other callers.
                if (integrationAssembly.Length == 0 || integrationClass.Length == 0)
                {
                    string exceptionString = "PO Integration's assembly and/or class fields are not set";
                    if (!propagateExceptions) { System.Windows.Forms.MessageBox.Show(exceptionString, "PO Integration Error", System.Windows.Forms.MessageBoxButtons.OK); }
                    else { throw new Exception(exceptionString); }
                }
                else
                {
                    //Load the assembly containing the integration class.
                    System.Reflection.Assembly loadedAssembly = System.Reflection.Assembly.Load(integrationAssembly);

                    // A load failure throws rather than continuing, and is handled by the catch
                    // below.
                    if (loadedAssembly != null)
                    {
                        //set the integration object to an instance of the PO integration class
                        integrationObject = ((IPuchaseOrderIntegrationFile)(loadedAssembly.CreateInstance(integrationClass, true)));

                        // CreateInstance is called with ignoreCase true and yields null when no
                        // type of that name exists. A type that exists but does not implement the
                        // interface fails the cast above and lands in the catch.
                        if (integrationObject == null)
                        {
                            string exceptionString = "Error occurred when attempting to create IPurchaseOrderIntegrationFile class " + assemblyName + "." + className;
                            if (!propagateExceptions) { System.Windows.Forms.MessageBox.Show(exceptionString, "PO Integration Error", System.Windows.Forms.MessageBoxButtons.OK); }
                            else { throw new Exception(exceptionString); }
                        }
                    }
                    else
                    {
                        string exceptionString = "Error occurred when attempting to create IPurchaseOrderIntegrationFile class " + assemblyName + "." + className;
                        if (!propagateExceptions) { System.Windows.Forms.MessageBox.Show(exceptionString, "PO Integration Error", System.Windows.Forms.MessageBoxButtons.OK); }
                        else { throw new Exception(exceptionString); }
                    }
                }
            }
            catch
            {
                // Catches every exception, including the ones thrown in the try when
                // propagateExceptions is true. Each is replaced by a new Exception carrying the
                // assembly and class names, so the caller sees that text, not the inner exception.
                string exceptionString = "Error occurred when attempting to create IPurchaseOrderIntegrationFile class " + assemblyName + "." + className;
                if (!propagateExceptions) { System.Windows.Forms.MessageBox.Show(exceptionString, "PO Integration Error", System.Windows.Forms.MessageBoxButtons.OK); }
                else { throw new Exception(exceptionString); }
            }
            return integrationObject;
        }
        #endregion

        /// <summary>
        /// Updates the quantity received for a purchased parts group.  If HandleLotAdjustments is true, this function will use FIFO
        /// to change the parameters in the purchase order's list of PurchaseLots (already-created PurchaseLots in the list will never
        /// be deleted.)  This could potentially be refactored to sidestep the connection open/close cost by passing in a SqlConnection
        /// similar to how the ProcessInTransaction helper method will run transactions.
        /// </summary>
        /// <param name="purchasedPartsGroup"></param>
        /// <param name="orderedQuantity"></param>
        /// <param name="newReceivedQuantity"></param>
        /// <param name="HandleLotAdjustments"></param>
        public static void UpdatePurchasedPartsGroupQuantities(PurchaseOrder purchaseOrder, PurchasedPartsGroup purchasedPartsGroup, BaseDataAccess dataAccess, double orderedQuantity, double newReceivedQuantity,
            bool HandleLotAdjustments)
        {
            // Opens a connection just for this call and disposes it at the end of the using block;
            // callers that already hold a connection use the overload below to share it.
            using (SqlConnection connection = dataAccess.GetConnection(BaseDataAccess.DatabaseConnectionOption.OpenConnectionUsingDataReader))
            {
                UpdatePurchasedPartsGroupQuantities(purchaseOrder, purchasedPartsGroup, dataAccess, orderedQuantity, newReceivedQuantity, HandleLotAdjustments, connection);
            }
        }

        /// <summary>
        /// Works in two stages. When the group has a non-zero ID, it adjusts the order's purchase
        /// lots and their costs. Then, for every group, it sets the group's stock quantities and
        /// spreads the change in received quantity across the group's PurchasedParts. It changes
        /// the objects passed in and returns nothing.
        /// </summary>
        public static void UpdatePurchasedPartsGroupQuantities(PurchaseOrder purchaseOrder, PurchasedPartsGroup purchasedPartsGroup, BaseDataAccess dataAccess, double orderedQuantity, double newReceivedQuantity,
            bool HandleLotAdjustments, SqlConnection connection)
        {
            //Note that we have to update both the purchased parts group level and the purchased parts level quantities and cost.  We don't bother
            //to update the part level QuantityAllocated; that should be done elsewhere

            if (purchasedPartsGroup.PurchasedPartsGroupID != 0)
            {
                // Lot control is considered only when advanced lot control is turned on in the
                // configuration; otherwise the item is treated as not lot-controlled.
                bool itemMasterLotControlled = false;
                if (dataAccess.SchedulerConfiguration.EnableAdvancedLotControl)
                {
                    itemMasterLotControlled = dataAccess.IsItemMasterLotControlled(purchasedPartsGroup.ItemMasterID, connection);
                }

                // The item's units are loaded so that a lot's displayed unit name can be mapped to
                // a UnitID below.
                DataTable UnitsOfMeasure = dataAccess.GetUnitsOfMeasureForItemMaster(purchasedPartsGroup.ItemMasterID, true, connection);
                // Keeps only lots for this item and group, and for lot-controlled items also those
                // for the order's shipping branch; branch 0 is passed when the item is not
                // lot-controlled.
                PurchaseLotList filteredLotList = purchaseOrder.PurchaseLots.FilteredList(purchasedPartsGroup.ItemMasterID, purchasedPartsGroup.PurchasedPartsGroupID, (itemMasterLotControlled ? purchaseOrder.ShippingAddressID : 0));
                // This is the change against what the group already records, in ordering units.
                // For example, with 4 previously received and 2 currently received, a new total of
                // 10 gives +4 and a new total of 3 gives -3.
                double quantityDifference = newReceivedQuantity - (purchasedPartsGroup.PreviousQuantityReceived + purchasedPartsGroup.QuantityReceived);
                // With a rate of 1.0, costs stay as they are; with multiple currencies, each
                // per-unit cost below is divided by the order currency's current rate.
                double exchange = 1.0;
                if (dataAccess.SchedulerConfiguration.UseMultipleCurrencies)
                {
                    exchange = dataAccess.GetCurrentExchangeRate(purchaseOrder.CurrencyID, connection);
                }
                // Adds, for each item linked for costing, ServiceQuantity times that item's
                // standard cost. For example, rows of 2 at 1.50 and 1 at 4.00 give 7.00.
                decimal associatedPartsCost = new decimal();
                if (dataAccess.SchedulerConfiguration.EnableLinkedParts)
                {
                    DataTable dt = dataAccess.GetAssociatedItemMastersForItemMaster(purchasedPartsGroup.ItemMasterID, AssociatedItemMasterType.Costing, true, connection);
                    foreach (DataRow dr in dt.Rows)
                    {
                        decimal costAdjustment = dataAccess.GetStandardCostForItemMaster(dr["SecondaryItemMasterID"].ToString(), connection);
                        associatedPartsCost += Convert.ToDecimal(dr["ServiceQuantity"]) * costAdjustment;
                    }
                }
                // In this branch, existing lots are only recomputed from their displayed values
                // and re-costed; no lot is created or reduced.
                if (!HandleLotAdjustments)
                {
                    // If no explicit quantity has been received or the user does not want us to handle subtractions, just update the cost of all existing PurchaseLots
                    foreach (PurchaseLot lot in filteredLotList)
                    {
                        // Converts the displayed quantity into stock units; for example, 3 of a
                        // 12-per unit gives 36.
                        lot.ReceivedQuantity = lot.DisplayedReceivedQuantity * lot.DisplayedReceivedUnitConversionFactor;
                        if (!string.IsNullOrEmpty(lot.DisplayedReceivedUnit))
                        {
                            // The unit name is passed through the quote helper before it is placed
                            // in the DataTable filter. Rows are sorted by Status descending, and
                            // the first row is the one used.
                            DataRow[] dr = UnitsOfMeasure.Select("UnitName = '" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(lot.DisplayedReceivedUnit) + "'", "Status DESC");
                            if (dr.Length > 0)
                            {
                                lot.DisplayedReceivedUnitID = Convert.ToInt32(dr[0]["UnitID"]);
                            }
                        }
                        // Per-stock-unit cost is NetCost divided by ConversionFactor, plus the
                        // linked cost, all divided by the exchange rate. For example, NetCost 24,
                        // factor 12, linked 0.50 and rate 1.25 give (2 + 0.5) / 1.25 = 2.0.
                        lot.ReceivedCost = ((Convert.ToDouble(purchasedPartsGroup.NetCost) / (purchasedPartsGroup.ConversionFactor)) + Convert.ToDouble(associatedPartsCost)) / exchange;
                        // The service cost keeps the linked cost as summed, without the exchange
                        // division applied above.
                        lot.ReceivedServiceCost = associatedPartsCost;
                        // Lot-controlled lots take the shipping branch, and their stock quantity
                        // is set to match the received quantity.
                        if (itemMasterLotControlled)
                        {
                            lot.BranchID = purchaseOrder.ShippingAddressID;
                            lot.StockQuantity = Convert.ToDecimal(lot.ReceivedQuantity);
                        }
                    }
                }
                else
                {
                    // A decrease is taken from the filtered lots front to back; lots are zeroed,
                    // never removed.
                    if (quantityDifference < 0)
                    {
                        // Converts the decrease into stock units; for example, a difference of -3
                        // with factor 12 gives 36 to remove.
                        double qtyToSubtract = (-1 * quantityDifference) * purchasedPartsGroup.ConversionFactor;
                        int i;
                        // Stops when nothing is left to remove or the lots run out; i is kept so
                        // the loop below knows where untouched lots begin.
                        for (i = 0; qtyToSubtract > 0 && i < filteredLotList.Count; i++)
                        {
                            // Update Cost
                            PurchaseLot lot = filteredLotList[i];
                            lot.ReceivedCost = ((Convert.ToDouble(purchasedPartsGroup.NetCost) / (purchasedPartsGroup.ConversionFactor)) + Convert.ToDouble(associatedPartsCost)) / exchange;
                            lot.ReceivedServiceCost = associatedPartsCost;

                            // Update ReceivedQuantity
                            if (qtyToSubtract < filteredLotList[i].ReceivedQuantity)
                            {
                                // This lot holds more than what remains, so it absorbs the rest.
                                // For example, lots of 20 and 30 with 36 to remove: the first is
                                // zeroed, leaving 16, and the second drops to 14.
                                lot.ReceivedQuantity = lot.ReceivedQuantity + (-1 * qtyToSubtract);
                                if (itemMasterLotControlled)
                                {
                                    lot.StockQuantity = Convert.ToDecimal(lot.ReceivedQuantity);
                                }
                                qtyToSubtract = 0;
                            }
                            else
                            {
                                // The whole lot is consumed and its quantity is carried to the
                                // next lot; stock quantity is zeroed here whether or not the item
                                // is lot-controlled.
                                qtyToSubtract = qtyToSubtract - lot.ReceivedQuantity;
                                lot.StockQuantity = 0;
                                lot.ReceivedQuantity = 0;
                            }
                        }
                        // Lots the loop never reached go back to OriginalReceivedQuantity, so only
                        // the lots consumed above keep reduced values. When every lot was reached,
                        // j starts at Count and nothing is reset.
                        for (int j = i; j < filteredLotList.Count; j++)
                        {
                            // Reset all unused lots affected to original quantity received
                            filteredLotList[j].ReceivedQuantity = filteredLotList[j].OriginalReceivedQuantity;
                        }
                    }
                    else if (quantityDifference > 0)
                    {
                        // An increase creates one new lot and leaves existing lots alone. The sum
                        // of on-hand quantity across the item's locations is passed to Create,
                        // while the new lot's received quantity is set from the difference below.
                        // No lot is created when the inventory item is not found.
                        double qtyToAdd = 0;
                        InventoryItem invItem = dataAccess.GetInventoryItem(purchasedPartsGroup.ItemMasterID, connection);
                        if (invItem != null)
                        {
                            foreach (ItemLocation itemLoc in invItem.ItemLocations)
                            { qtyToAdd += itemLoc.QuantityOnHand; }

                            PurchaseLot newLot = purchaseOrder.PurchaseLots.Create(purchaseOrder.PurchaseOrderID, purchasedPartsGroup.ItemMasterID, qtyToAdd, dataAccess.GetServerTime(connection), purchasedPartsGroup.PurchasedPartsGroupID, itemMasterLotControlled ? purchaseOrder.ShippingAddressID : 0, dataAccess.User.UserID, dataAccess.User.UserName);
                            // The increase is converted to stock units; for example, +4 with
                            // factor 12 gives 48.
                            newLot.ReceivedQuantity = quantityDifference * purchasedPartsGroup.ConversionFactor;
                            newLot.ReceivedCost = ((Convert.ToDouble(purchasedPartsGroup.NetCost) / (purchasedPartsGroup.ConversionFactor)) + Convert.ToDouble(associatedPartsCost)) / exchange;
                            newLot.ReceivedServiceCost = associatedPartsCost;
                            if (itemMasterLotControlled)
                            {
                                newLot.StockQuantity = Convert.ToDecimal(newLot.ReceivedQuantity);
                            }
                        }
                    }
                    else
                    {
                        // With no change in quantity, only the first lot is re-costed; the other
                        // lots and all quantities are left as they are.
                        if (filteredLotList != null && filteredLotList.Count > 0)
                        {
                            PurchaseLot lot = filteredLotList[0];
                            lot.ReceivedCost = ((Convert.ToDouble(purchasedPartsGroup.NetCost) / (purchasedPartsGroup.ConversionFactor)) + Convert.ToDouble(associatedPartsCost)) / exchange;
                            lot.ReceivedServiceCost = associatedPartsCost;
                        }
                    }
                }
            }

            // Starts at 0. The new quantity is used when the group is still under its ordered
            // quantity or is Received or CompletedUnderRecieved; Canceled gives 0. A fully
            // received group of any other status also stays at 0; for example, 10 of 10 received
            // while Active gives 0.
            double stockReceivedQuantity = 0;
            if (purchasedPartsGroup.QuantityReceived < purchasedPartsGroup.Quantity || purchasedPartsGroup.Status == PurchasedPartStatusEnum.Received)
            { stockReceivedQuantity = newReceivedQuantity; }
            else if (purchasedPartsGroup.Status == PurchasedPartStatusEnum.Canceled)
            { stockReceivedQuantity = 0; }
            else if (purchasedPartsGroup.Status == PurchasedPartStatusEnum.CompletedUnderRecieved)
            { stockReceivedQuantity = newReceivedQuantity; }

            // For Stock-type groups, the ordered quantity is written onto the first PurchasedPart,
            // so such a group must have at least one part.
            if (purchasedPartsGroup.Type == PurchaseOrderType.Stock)
            {	// for Stock Orders (referenced as "Spec" thru code), we need to set the ordered quantity a few places
                purchasedPartsGroup.PurchasedParts[0].Quantity = orderedQuantity;
            }

            // set the quantity stock on the group
            purchasedPartsGroup.QuantityStock = purchasedPartsGroup.Quantity * purchasedPartsGroup.ConversionFactor;

            // Set the stock quantity received
            purchasedPartsGroup.QuantityStockReceived = stockReceivedQuantity * purchasedPartsGroup.ConversionFactor;

            // set the quantity received of each part as needed
            double qtyDiff = stockReceivedQuantity - purchasedPartsGroup.PreviousQuantityReceived;

            // Spreads qtyDiff, the new stock-received quantity minus the previously received
            // quantity, across the parts in order. Each part's QuantityReceived is reset to 0
            // first and then takes its share.
            foreach (PurchasedPart ppart in purchasedPartsGroup.PurchasedParts)
            {
                // wipe out quantity received
                ppart.QuantityReceived = 0;

                if (qtyDiff > 0)
                {
                    // What a part can still take: its ordered quantity minus what it received
                    // before, rescaled from the previous conversion factor to the current one. For
                    // example, 6 received at factor 1 is 3 at factor 2, so a part ordering 5 can
                    // take 2 more.
                    double canReceiveQty = ppart.Quantity - ppart.PreviousQuantityReceived * purchasedPartsGroup.PreviousConversionFactor / purchasedPartsGroup.ConversionFactor;

                    if (canReceiveQty > 0)
                    {
                        // Caps each share at what the part can take. For example, qtyDiff 7 over
                        // parts that can take 2 and 4 gives 2 and 4, and the 1 left over goes to
                        // the first part at the end.
                        if (canReceiveQty < qtyDiff)
                        {
                            ppart.QuantityReceived += canReceiveQty;
                            qtyDiff -= canReceiveQty;
                        }
                        else
                        {
                            ppart.QuantityReceived += qtyDiff;
                            qtyDiff = 0;
                        }
                    }
                }
                else
                {
                    // For a decrease, each part gives back at most what it previously received,
                    // rescaled the same way. For example, qtyDiff -5 over parts that received 3
                    // and 4 gives -3, then -2. A qtyDiff of 0 adds nothing to any part.
                    double wasReceivedQty = ppart.PreviousQuantityReceived * purchasedPartsGroup.PreviousConversionFactor / purchasedPartsGroup.ConversionFactor;
                    if (wasReceivedQty > 0)
                    {
                        if (wasReceivedQty < -qtyDiff)
                        {
                            ppart.QuantityReceived -= wasReceivedQty;
                            qtyDiff += wasReceivedQty;
                        }
                        else
                        {
                            ppart.QuantityReceived += qtyDiff;
                            qtyDiff = 0;
                        }
                    }
                }
            }
            // if there's existing PurchasedParts, add the remaining qty received to the first one
            // if no PurchasedParts exist, this qty is lost, but that shouldn't happen - right?
            if (purchasedPartsGroup.PurchasedParts.Count > 0 && qtyDiff > 0)
            {
                // Any increase left after every part is capped goes to the first part, even beyond
                // its ordered quantity. A leftover decrease is not applied.
                purchasedPartsGroup.PurchasedParts[0].QuantityReceived += qtyDiff;
            }
        }

        /// <summary>
        /// Check the PurchasedPartsGroup statuses to determine if the PurchaseOrder status can be updated.
        /// Note - all groups must exist in the hierarchy or elsewhere for this to work - be careful!
        /// </summary>
        /// <param name="newStatus"></param>
        /// <returns></returns>
        public static bool POStatusUpdateNeeded(PurchaseOrder purchaseOrder, out PurchasedPartStatusEnum newStatus)
        {
            // newStatus starts as the order's current status and is returned unchanged when no
            // rule below matches.
            bool updateNeeded = false;
            newStatus = purchaseOrder.Status;
            if (purchaseOrder.Status != PurchasedPartStatusEnum.Active ||
                purchaseOrder.Status != PurchasedPartStatusEnum.CanceledCompleted)
            {
                // Counts the groups that take part in the rules: those not marked for deletion and
                // not CanceledCompleted. The counters below exclude groups marked for deletion.
                int has_items = 0;
                foreach (PurchasedPartsGroup ppg in purchaseOrder.PurchasedPartsGroups)
                {
                    if (!ppg.ToBeDeleted && ppg.Status != PurchasedPartStatusEnum.CanceledCompleted)
                    { has_items++; }
                }
                int full_received = 0;
                int canceled = 0;
                int active = 0;
                // The rules are checked after each group using running counts. Once a rule sets
                // updateNeeded it is never cleared, and later rules or groups can overwrite
                // newStatus. With at least one group but no countable ones, both zero counts
                // match, so the result is Canceled.
                foreach (PurchasedPartsGroup ppg in purchaseOrder.PurchasedPartsGroups)
                {
                    // A CompletedUnderRecieved group ends the scan at once with that status, even
                    // when the group is marked for deletion.
                    if (ppg.Status == PurchasedPartStatusEnum.CompletedUnderRecieved)
                    {	// special situation - one salectively received - overrides all
                        newStatus = PurchasedPartStatusEnum.CompletedUnderRecieved;
                        updateNeeded = true;
                        break;
                    }
                    else if (ppg.Status == PurchasedPartStatusEnum.Received && !ppg.ToBeDeleted)
                    { full_received++; }
                    else if (ppg.Status == PurchasedPartStatusEnum.Canceled && !ppg.ToBeDeleted)
                    { canceled++; }
                    else if (ppg.Status == PurchasedPartStatusEnum.Active && !ppg.ToBeDeleted)
                    { active++; }
                    // Received when every countable group is received, for example 3 of 3.
                    if (full_received == has_items)
                    {
                        newStatus = PurchasedPartStatusEnum.Received; updateNeeded = true;
                    }
                    // Canceled when every countable group is canceled. If the group being checked
                    // is Stock type, a mix of active and canceled groups with at least one active
                    // and none received also qualifies.
                    if (canceled == has_items ||
                        (ppg.Type == PurchaseOrderType.Stock &&		// stock pos with items status "active" or "canceled"
                         active > 0 &&								// and no received items outstanding
                         canceled + active == has_items &&			// could be either - we need to know if we can set this po to canceled
                         full_received <= 0
                        )
                       )
                    {
                        newStatus = PurchasedPartStatusEnum.Canceled; updateNeeded = true;
                    }
                    // A mix of received and unreceived groups gives CompletedUnderRecieved when
                    // received plus canceled covers every countable group; for example, 2 received
                    // and 1 canceled out of 3. For a Stock-type current group, active groups also
                    // count toward the total.
                    if (full_received > 0)
                    {
                        if (active > 0 || canceled > 0)	// some items were not received
                        {
                            if (full_received + canceled == has_items ||
                                (ppg.Type == PurchaseOrderType.Stock &&		// Type is stock
                                 full_received + canceled + active == has_items))
                            // some were received - the rest were either active or canceled
                            {
                                newStatus = PurchasedPartStatusEnum.CompletedUnderRecieved;
                                updateNeeded = true;
                            }
                        }
                    }
                }
            }
            return updateNeeded;
        }

        /// <summary>
        /// Given a PurchasedPartsGroup, with an associated vendor part location (if one exists),
        /// get the appropriate descripition for the PurchasedPartsGroup being created
        /// 
        /// </summary>
        /// <param name="ppg"></param>
        /// <param name="ppgWithDescriptionsSet"></param>
        /// <returns></returns>
        public static string GetDescriptionForPurchasedPartsGroup(PurchasedPartsGroup ppg, string vendorPartLocDescription, PurchaseOrder purchaseOrder, List<PurchasedPartsGroup> ppgWithDescriptionsSet)
        {
            // A new description is chosen only for an unsaved order (ID 0) and only the first time
            // a group is seen. Later calls, and saved orders, return the group's existing
            // Description.
            string outVal = "";
            if (purchaseOrder.PurchaseOrderID == 0 && !ppgWithDescriptionsSet.Contains(ppg))
            {
                // NOTE: Update CreatePersistantPurchasedPartsGroupDescription in BaseDataAccess if ths changes
                if (ppg.Type == PurchaseOrderType.Stock)
                {
                    // stock orders can only be for inventory items with TemplateParts, so no need to check part instructions or line items
                    if (vendorPartLocDescription.Length > 0)
                    { outVal = vendorPartLocDescription; }
                    else if (ppg.PurchaseDescription.Length > 0)
                    { outVal = ppg.PurchaseDescription; }
                    else
                    { outVal = ppg.ItemMasterDescription; }
                }
                else
                {
                    // Non-stock groups prefer the line item text, then the part instruction text,
                    // then the part description, then the vendor part location, then the purchase
                    // description, and finally the item master description.
                    if (ppg.LineItemDescription.Length > 0)
                    { outVal = ppg.LineItemDescription; }
                    else if (ppg.PartInstructionDescription.Length > 0)
                    { outVal = ppg.PartInstructionDescription; }
                    else if (ppg.PartDescription.Length > 0)
                    { outVal = ppg.PartDescription; }
                    else if (vendorPartLocDescription.Length > 0)
                    { outVal = vendorPartLocDescription; }
                    else if (ppg.PurchaseDescription.Length > 0)
                    { outVal = ppg.PurchaseDescription; }
                    else
                    { outVal = ppg.ItemMasterDescription; }
                }
                // Records the group in the caller's list, so the next call for the same group
                // returns its Description instead of choosing again.
                ppgWithDescriptionsSet.Add(ppg);
            }
            else
            { outVal = ppg.Description; }
            return outVal;
        }

        /// <summary>
        /// Calculates the ExpectedDate of a PurchaseOrder by determining the longest lead time on any line item's PurchasedPartsGroup
        /// Uses the PartInstructions and LineItemsGrid property for the PPG.  This means that this shouldn't ever be called on an already-saved
        /// PO; the assignment will be retroactive and therefore useless.
        /// 
        /// </summary>
        /// <param name="purchaseOrder"></param>
        /// <param name="dataAccess"></param>
        /// <returns></returns>
        public static DateTime GetExpectedDateForPurchaseOrder(PurchaseOrder purchaseOrder, BaseDataAccess dataAccess)
        {
            // Counts business days forward from the purchase date, keeping its time of day.
            DateTime expectedDate = purchaseOrder.PurchaseDate;

            // Holds the longest lead time of any group; groups marked for deletion or with no item
            // are skipped.
            int totalLeadTime = 0;
            bool shippingAddressValid = (purchaseOrder.ShippingAddressID != 0);
            bool vendorSpecified = (purchaseOrder.VendorID != 0);
            foreach (PurchasedPartsGroup group in purchaseOrder.PurchasedPartsGroups)
            {
                if (!group.ToBeDeleted && group.ItemMasterID != 0)
                {
                    int groupLeadTime = 0;
                    // The vendor part location can be looked up only when the order has both a
                    // shipping address and a vendor.
                    if (shippingAddressValid && vendorSpecified)
                    {
                        VendorPart vpl = dataAccess.GetVendorPartLocation(group.ItemMasterID, purchaseOrder.ShippingAddressID, purchaseOrder.VendorID);
                        if (vpl != null)
                        {
                            string leadTimeInstKey = vpl.LeadTimePartInstruction;
                            // For non-stock groups, the vendor part can name a part instruction
                            // whose value holds the lead time in whole days; for example, an
                            // instruction value of "7" gives 7. Text that does not parse is
                            // ignored.
                            if (group.Type != PurchaseOrderType.Stock && !string.IsNullOrEmpty(leadTimeInstKey))
                            {
                                string leadTimeInstDescription;
                                int instructionLeadTime;
                                if (group.PartInstructions.TryGetValue(leadTimeInstKey, out leadTimeInstDescription) && Int32.TryParse(leadTimeInstDescription, out instructionLeadTime)) { groupLeadTime = Math.Max(groupLeadTime, instructionLeadTime); }
                            }
                            // Falls back to the vendor part's own lead time when the instruction
                            // gave nothing or 0.
                            if (groupLeadTime == 0) { groupLeadTime = Math.Max(groupLeadTime, vpl.LeadTime); }
                        }
                    }
                    // As a last resort, uses the inventory item's purchase lead time, which is
                    // also used when no vendor or address is set.
                    if (groupLeadTime == 0)
                    {
                        InventoryItem ii = dataAccess.GetInventoryItem(group.ItemMasterID);
                        if (ii != null) { groupLeadTime = Math.Max(groupLeadTime, Convert.ToInt32(ii.PurchaseLeadTime)); }
                    }
                    totalLeadTime = Math.Max(totalLeadTime, groupLeadTime);
                }
            }

            // Each lead day advances at least one day and skips weekends. For example, a Friday
            // purchase with 2 days goes to Saturday, is moved to Monday, then to Tuesday. With a
            // lead time of 0, the purchase date is returned as is.
            for (int i = 0; i < totalLeadTime; i++)
            {
                expectedDate = expectedDate.AddDays(1);
                if (expectedDate.DayOfWeek == DayOfWeek.Saturday)
                { expectedDate = expectedDate.AddDays(2); }
                if (expectedDate.DayOfWeek == DayOfWeek.Sunday)
                { expectedDate = expectedDate.AddDays(1); }
            }

            return expectedDate;
        }

        /// <summary>
        /// Take the dataset returned by GetDefaultLandedCostTemplatesForPurchaseOrder
        /// and get the LandedCosts created from the templates in there.  Tables in the DataSet
        /// should be called Templates and Filters.
        /// </summary>
        /// <param name="purchaseOrder"></param>
        /// <param name="landedCostInfo"></param>
        /// <returns></returns>
        public static List<LandedCost> CreateDefaultLandedCosts(PurchaseOrder purchaseOrder, DataSet landedCostInfo)
        {
            List<LandedCost> outList = new List<LandedCost>();

            // Keeps the row order of the Templates table; each landed cost is built with the whole
            // Filters table and stamped with the order's ID, which is 0 for an unsaved order.
            foreach (DataRow dr in landedCostInfo.Tables["Templates"].Rows)
            {
                LandedCost newLC = LandedCostLib.CreateLandedCostFromDataRow(dr, landedCostInfo.Tables["Filters"]);
                newLC.PurchaseOrderID = purchaseOrder.PurchaseOrderID;
                outList.Add(newLC);
            }

            return outList;
        }

        /// <summary>
        /// Create a list of LandedCost objects for a PurchaseOrder.  Connects to the database using dataaccess 
        /// to get default landed cost templates for a vendorID
        /// </summary>
        /// <param name="VendorID"></param>
        /// <param name="purchaseOrder"></param>
        /// <param name="dataAccess"></param>
        /// <returns></returns>
        public static LandedCostList CreateDefaultLandedCosts(int vendorID, PurchaseOrder purchaseOrder, BaseDataAccess dataAccess)
        {
            LandedCostList theList = new LandedCostList();

            // The second argument is true for every order type except Stock. The filter table is
            // read once and shared by all templates.
            DataTable templateTable = dataAccess.GetLandedCostTemplatesThatApply(vendorID, (purchaseOrder.PurchaseOrderType != PurchaseOrderType.Stock));
            DataTable filterTable = dataAccess.GetLandedCostTemplateFiltersThatApply(vendorID);
            foreach (DataRow dr in templateTable.Rows)
            {
                LandedCost newLC = LandedCostLib.CreateLandedCostFromDataRow(dr, filterTable);
                newLC.PurchaseOrderID = purchaseOrder.PurchaseOrderID;                
                theList.Add(newLC);
            }

            return theList;
        }

        /// <summary>
        /// Take the DataSet returned by CreateDefaultLandedCosts and create VendorDiscount objects based on
        /// the Templates, Filters and RelatedItemMasterIDs DataTables
        /// </summary>
        /// <param name="purchaseOrder"></param>
        /// <param name="discountInfo"></param>
        /// <returns></returns>
        public static List<VendorDiscount> CreateDefaultDiscounts(PurchaseOrder purchaseOrder, DataSet discountInfo)
        {
            // Builds one discount per Templates row, each with the whole Filters and
            // RelatedItemMasterIDs tables, and stamps it with the order's ID.
            List<VendorDiscount> outList = new List<VendorDiscount>();

            foreach (DataRow dr in discountInfo.Tables["Templates"].Rows)
            {
                VendorDiscount newVD = VendorDiscountLib.CreateDiscountFromDataRow(dr, discountInfo.Tables["Filters"], discountInfo.Tables["RelatedItemMasterIDs"]);
                newVD.PurchaseOrderID = purchaseOrder.PurchaseOrderID;
                outList.Add(newVD);
            }

            return outList;
        }

        /// <summary>
        /// Create a list of VendorDiscount objects for a PurchaseOrder.  Connects to the database using dataaccess 
        /// to get default landed cost templates for a vendorID
        /// </summary>
        /// <param name="VendorID"></param>
        /// <param name="purchaseOrder"></param>
        /// <param name="dataAccess"></param>
        /// <returns></returns>
        public static VendorDiscountList CreateDefaultDiscounts(int VendorID, PurchaseOrder purchaseOrder, BaseDataAccess dataAccess)
        {
            VendorDiscountList theList = new VendorDiscountList();

            // One DataSet carries all three tables; the flag is true for every order type except
            // Stock, as for landed costs.
            DataSet discountInfo = dataAccess.GetDefaultDiscountTemplatesForVendor(VendorID, (purchaseOrder.PurchaseOrderType != PurchaseOrderType.Stock));

            foreach (DataRow dr in discountInfo.Tables["Templates"].Rows)
            {
                VendorDiscount newVD = VendorDiscountLib.CreateDiscountFromDataRow(dr, discountInfo.Tables["Filters"], discountInfo.Tables["RelatedItemMasterIDs"]);
                newVD.PurchaseOrderID = purchaseOrder.PurchaseOrderID;
                theList.Add(newVD);
            }

            return theList;
        }

        /// <summary>
        /// A total convenience function for setting the BaseCost field on a PurchasedPartsGroup from a VendorPartLocation.
        /// Pass in the PPG for the PO your working on, and the vendorPart location for that item; the function determines the proper
        /// value to assing to BaseCost by paying attention to PONumber, unit conversions and partinstructions.  No value
        /// is returned; the PPG passed in is changed after this is run
        /// </summary>
        /// <param name="currentPPG"></param>
        /// <param name="vendorpartLoc"></param>
        public static void SetPurchasedPartsGroupBaseCostFromVendorPartLocation(PurchasedPartsGroup PPG, VendorPart VendorPartLoc, bool ForStockPurchaseOrder)
        {
            // Has two modes. If the vendor part names a base-cost part instruction, the cost is
            // per piece and is multiplied by that instruction's numeric value. Otherwise, the cost
            // is rescaled between the two units of measure.
            if (VendorPartLoc.BaseCostPartInstruction != null)
            {
                if (!ForStockPurchaseOrder)
                {
                    string pieceCostInput = string.Empty;
                    if (PPG.PartInstructions.TryGetValue(VendorPartLoc.BaseCostPartInstruction, out pieceCostInput))
                    {
                        double pieceCost = 0;
                        if (Double.TryParse(pieceCostInput, out pieceCost))
                        {
                            // For example, a cost of 0.25 with an instruction value of "40" gives
                            // 10. A missing or non-numeric value, or a stock order, gives 0.
                            PPG.BaseCost = VendorPartLoc.Cost * pieceCost;
                        }
                        else { PPG.BaseCost = 0; }
                    }
                    else { PPG.BaseCost = 0; }
                }
                else { PPG.BaseCost = 0; }
            }
            else
            {
                // Rescales from the vendor's base-cost unit to the group's unit; for example, a
                // cost of 3 with vendor factor 1 and group factor 12 gives 36.
                PPG.BaseCost = VendorPartLoc.Cost * PPG.ConversionFactor / VendorPartLoc.BaseCostUnitConversionFactor;
            }
        }

        /// <summary>
        /// Re-Caclulate the TotalShipmentDiscount property of all the VendorDiscounts in the purchaseorder to match what is stored in the database.
        /// 
        /// </summary>
        /// <param name="purchaseOrder"></param>
        /// <param name="dataAccess"></param>
        public static void CalculateTotalShipmentDiscountsForPurchaseOrder(PurchaseOrder purchaseOrder, bool LookupVendorShipmentByName, BaseDataAccess dataAccess)
        {
            bool sameName = false;
            int vendorShipmentID = 0;
            // Finds the shipment either by the order's vendor and shipment name or by the ID
            // already on the order.
            if (LookupVendorShipmentByName)
            {
                vendorShipmentID = dataAccess.GetVendorShipmentIDForNameAndVendor(purchaseOrder.VendorID, purchaseOrder.VendorShipmentName, out sameName);
            }
            else
            {
                vendorShipmentID = purchaseOrder.VendorShipmentID;
            }

            if (vendorShipmentID != 0)
            {
                // Returns stored totals per discount template for the shipment; the first row
                // matching each discount's template is used, and a template with no row counts as
                // 0.
                DataTable Discounts = dataAccess.GetTotalDiscountsForVendorShipment(vendorShipmentID, purchaseOrder.PurchaseOrderID);
                decimal TotalDiscountsForCurrentDiscount = 0;
                DataRow[] Rows = null;
                foreach (VendorDiscount disc in purchaseOrder.Discounts)
                {
                    Rows = Discounts.Select("VendorDiscountTemplateID = " + disc.VendorDiscountTemplateID.ToString() + " ");
                    if (Rows.Length > 0)
                    {
                        TotalDiscountsForCurrentDiscount = Convert.ToDecimal(Rows[0]["TotalDiscountsForTemplate"]);
                    }
                    else
                    {
                        TotalDiscountsForCurrentDiscount = 0;
                    }
                    // The stored total is negated and added to this order's calculated amount; for
                    // example, a stored 15 and a calculated 5 give -10.
                    disc.TotalShipmentDiscount = (-1M * TotalDiscountsForCurrentDiscount) + disc.CalculatedAmount;
                }
            }
            else
            {
                // Without a shipment, each discount's total is just its own calculated amount.
                foreach (VendorDiscount disc in purchaseOrder.Discounts)
                {
                    disc.TotalShipmentDiscount = disc.CalculatedAmount;
                }
            }
        }

        /// <summary>
        /// /// Re-Caclulate the TotalShipmentLandedCost property of all the LandedCsots in the purchaseorder to match what is stored in the database.
        /// 
        /// </summary>
        /// <param name="purchaseOrder"></param>
        /// <param name="dataAccess"></param>
        public static void CalculateTotalShipmentLandedCostsForPurchaseOrder(PurchaseOrder purchaseOrder, bool LookupVendorShipmentByName, BaseDataAccess dataAccess)
        {
            bool sameName = false;
            int vendorShipmentID = 0;
            // Finds the shipment the same way as for discounts above.
            if (LookupVendorShipmentByName)
            {
                vendorShipmentID = dataAccess.GetVendorShipmentIDForNameAndVendor(purchaseOrder.VendorID, purchaseOrder.VendorShipmentName, out sameName);
            }
            else
            {
                vendorShipmentID = purchaseOrder.VendorShipmentID;
            }

            if (vendorShipmentID != 0)
            {
                // Returns stored totals per landed cost template for the shipment; the first
                // matching row is used, and a template with no row counts as 0.
                DataTable LandedCosts = dataAccess.GetTotalLandedCostsForVendorShipment(vendorShipmentID, purchaseOrder.PurchaseOrderID);
                decimal TotalCostsForCurrentLandedCost = 0;
                DataRow[] Rows = null;
                foreach (LandedCost lc in purchaseOrder.LandedCosts)
                {
                    Rows = LandedCosts.Select("LandedCostTemplateID = " + lc.LandedCostTemplateID.ToString() + " ");
                    if (Rows.Length > 0)
                    {
                        TotalCostsForCurrentLandedCost = Convert.ToDecimal(Rows[0]["TotalLandedCostsForTemplate"]);
                    }
                    else
                    {
                        TotalCostsForCurrentLandedCost = 0;
                    }
                    // The stored total is added to this order's calculated cost; for example, a
                    // stored 40 and a calculated 10 give 50. Discounts subtract their stored total
                    // instead.
                    lc.TotalShipmentLandedCost = TotalCostsForCurrentLandedCost + lc.CalculatedCost;
                }
            }
            else
            {
                // Without a shipment, each landed cost's total is just its own calculated cost.
                foreach (LandedCost lc in purchaseOrder.LandedCosts)
                {
                    lc.TotalShipmentLandedCost = lc.CalculatedCost;
                }
            }

        }

    }
}
