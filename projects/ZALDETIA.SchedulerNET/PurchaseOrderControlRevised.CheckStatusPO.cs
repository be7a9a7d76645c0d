/*
 * Holds part of a purchase order editing control: it matches stored variance records to order
 * lines, sets stock units and stock quantities from item master data, reacts to ship-to branch and
 * vendor changes, runs the add, remove, edit and cancel actions for lines, and writes a quoted,
 * comma-separated glass export file. Nearly every method reads or changes the shared
 * m_oPurchaseOrder and its PurchasedPartsGroups, and reaches data through m_oDA. The flags
 * m_InitialLoadInProgress, m_UpdatingDataGrid and _currentlyCancelingPPG are raised around work
 * that would otherwise start nested handlers or repeat a rebuild. Closing through the cancel
 * button saves preferences, then releases the record lock, and only then closes the parent form.
 */
namespace ZALDETIA.SchedulerNET
{
    using TormeVex;
    using TormeVex.Inventory;
    using TormeVex.Purchasing;
    using TormeVex.Scheduling;
    using ZALDETIA.Errorhandler;
    using ZALDETIA.InventoryManager;
    using ZALDETIA.SchedulerNET.Data;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Windows.Forms;

    public partial class PurchaseOrderControlRevised : UserControl
    {
        /// <summary>
        /// Fetches the variances stored for this purchase order, labels each one that matches a
        /// part on the order with a line number and adds it to m_alVariance, then calls
        /// GetVarianceForPO and finally sets the Outstanding checkbox from the selected status.
        /// </summary>
        private void CheckStatusPO()
        {
            List<POVariance> lVariance = m_oDA.GetVariance(m_oPurchaseOrder.PurchaseOrderID);
            // A null or empty result skips the matching step, but GetVarianceForPO and the
            // checkbox logic below still run.
            if (lVariance != null && lVariance.Count != 0)
            {
                // The list is built only when it is null or empty, so later calls keep the first
                // list and ignore any newly fetched variances.
                if (m_alVariance == null || m_alVariance.Count == 0)
                {
                    m_alVariance = new List<POVariance>();

                    // The order of groups and parts here sets the order of entries in
                    // m_alVariance, because matches are appended as they are found.
                    foreach (PurchasedPartsGroup purchasedPartsGroup in m_oPurchaseOrder.PurchasedPartsGroups)
                    {
                        foreach (PurchasedPart purchasedPart in purchasedPartsGroup.PurchasedParts)
                        {
                            for (int pVCount = 0; pVCount < lVariance.Count; pVCount++)
                            {
                                // Variances are matched by PurchasedPartID, and a variance whose
                                // part is not on the order is never added.
                                if (lVariance[pVCount].PurchasedPartID == purchasedPart.PurchasedPartID)
                                {
                                    // Item lines are numbered from one and part lines use
                                    // PartOrder as it stands, so a group with PartOrder 2 gets
                                    // LineNumber "3" if it is an Item and "2" otherwise.
                                    if (purchasedPartsGroup.Type == PurchaseOrderType.Item)
                                    {
                                        //against Item on the PO - position #
                                        lVariance[pVCount].LineNumber = (purchasedPartsGroup.PartOrder + 1).ToString();
                                    }
                                    else
                                    {
                                        //against Part on the PO - Step #
                                        lVariance[pVCount].LineNumber = purchasedPartsGroup.PartOrder.ToString();//step(PO) = position#(TO),
                                    }
                                    // Each matched variance is marked Closed here, whatever status
                                    // was loaded with it.
                                    lVariance[pVCount].Status = PurchasedPartStatusEnum.Closed;
                                    m_alVariance.Add(lVariance[pVCount]);
                                    // Stops at the first variance for this part, so each part adds
                                    // at most one variance even if several share its
                                    // PurchasedPartID.
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            GetVarianceForPO();

            //Check Status to enable chkOutstanding
            if (comboStatus.SelectedItem != null && m_oDA.SchedulerConfiguration.PurchaseOrderOutstandingFlag)
            {
                // Only the Open, None and PartialReceipt statuses allow the checkbox. With no
                // selected status, or with the configuration flag off, the checkbox is left
                // exactly as it was.
                if (IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.Open) ||
                    IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.None) ||
                    IsComboStatusSelectedItemSetTo(PurchasedPartStatusEnum.PartialReceipt))
                {
                    chkOutstanding.Enabled = true;
                }
                else
                {
                    chkOutstanding.Enabled = false;
                    // Unchecking as well as disabling means a status that rules out Outstanding
                    // cannot keep a checked box that the user can no longer change.
                    chkOutstanding.Checked = false;
                }
            }
        }

        /// <summary>
        /// Compares display strings rather than enum values, because the status combo holds
        /// description strings. comboStatus.SelectedItem must not be null, since ToString is called
        /// on it directly.
        /// </summary>
        private bool IsComboStatusSelectedItemSetTo(Enum val)
        {
            return comboStatus.SelectedItem.ToString() == GetEnumDisplayString(val);
        }

        private void SelectComboStatusEnumValue(Enum val)
        {
            // The flag is raised before SelectedItem is assigned, so it is already set when the
            // combo raises its selection events during the assignment.
            m_bChangingPOStatusInCode = true;
            comboStatus.SelectedItem = GetEnumDisplayString(val);
            // The cast requires val to be a PurchasedPartStatusEnum, and unboxing any other enum
            // type throws InvalidCastException.
            _previousPoStatus = (PurchasedPartStatusEnum)val;
        }

        private T GetEnumValueFromDisplayString<T>(string displayString)
        {
            // Reverse of GetEnumDisplayString, turning a description string back into a value of
            // T.
            return EnumDescriptionAttribute.GetValueFromDescription<T>(displayString);
        }

        private string GetEnumDisplayString(Enum val)
        {
            // Gives the description text used as the combo items, so both setting and testing the
            // selection go through this one conversion.
            return EnumDescriptionAttribute.ToDescriptionString(val);
        }

        //6800-1417 Added this function to get "PurchaseUoM" from ItemMaster table.
        private void GetPurchaseUoM()
        {
            // Caches item master lookups by ItemMasterID for this call only, so parts that share
            // an item cause one lookup. A null result is cached too, so a missing item is also
            // looked up only once.
            Dictionary<int, InventoryItem> dictInventoryItems = new Dictionary<int, InventoryItem>();
            foreach (PurchasedPartsGroup __purchasedPartsGroup in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                foreach (PurchasedPart __purchasedPart in __purchasedPartsGroup.PurchasedParts)
                {
                    // Item groups on an order that is neither Closed nor Cancel take this branch.
                    // Every other group, and every group on a closed or cancelled order, takes the
                    // else branch, which also clears the units when no item master exists.
                    if (__purchasedPartsGroup.Type == PurchaseOrderType.Item && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Closed && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Cancel)
                    {
                        InventoryItem itemMaster;
                        if (!dictInventoryItems.TryGetValue(__purchasedPartsGroup.ItemMasterID, out itemMaster))
                        {
                            itemMaster = m_oDA.GetInventoryItem(__purchasedPartsGroup.ItemMasterID);
                            dictInventoryItems.Add(__purchasedPartsGroup.ItemMasterID, itemMaster);
                        }
                        if (itemMaster != null)
                        {
                            // The stock unit is always refreshed from the item master, but the
                            // purchase unit and its factor are only filled when the group has no
                            // purchase unit yet, so a unit already on the line is kept.
                            __purchasedPart.StockUoM = itemMaster.UnitOfStock;
                            if (__purchasedPartsGroup.PurchaseUoM == null || __purchasedPartsGroup.PurchaseUoM.Length == 0)
                            {
                                __purchasedPartsGroup.PurchaseUoM = itemMaster.UnitOfPurchase;
                                // A zero factor in the item master is stored as 1 so that stock
                                // quantities never become zero.
                                if (itemMaster.PUOMConversionFactor == 0.0)
                                {
                                    __purchasedPartsGroup.ConversionFactor = 1;
                                }
                                else
                                {
                                    __purchasedPartsGroup.ConversionFactor = itemMaster.PUOMConversionFactor;
                                }
                            }
                        }

                        //6800-1417 Added this to connect to quantityStock in PartGrid with Quantity column in sql table.
                        __purchasedPart.QuantityStock = __purchasedPart.Quantity * __purchasedPartsGroup.ConversionFactor;
                        // Converts purchase quantities into stock units; for example Quantity 5
                        // with factor 12 gives QuantityStock 60. In this branch the conversion
                        // runs even when the item master is null, using whatever ConversionFactor
                        // the group already holds.
                        __purchasedPart.QuantityStockReceived = __purchasedPart.QuantityReceived * __purchasedPartsGroup.ConversionFactor;
                    }
                    else
                    {
                        InventoryItem itemMaster;
                        if (!dictInventoryItems.TryGetValue(__purchasedPartsGroup.ItemMasterID, out itemMaster))
                        {
                            itemMaster = m_oDA.GetInventoryItem(__purchasedPartsGroup.ItemMasterID);
                            dictInventoryItems.Add(__purchasedPartsGroup.ItemMasterID, itemMaster);
                        }
                        if (itemMaster != null)
                        {
                            // Same unit and factor rules as the Item branch above, but here the
                            // stock quantities are only converted when an item master was found.
                            __purchasedPart.StockUoM = itemMaster.UnitOfStock;
                            if (__purchasedPartsGroup.PurchaseUoM == null || __purchasedPartsGroup.PurchaseUoM.Length == 0)
                            {
                                __purchasedPartsGroup.PurchaseUoM = itemMaster.UnitOfPurchase;
                                if (itemMaster.PUOMConversionFactor == 0.0)
                                {
                                    __purchasedPartsGroup.ConversionFactor = 1;
                                }
                                else
                                {
                                    __purchasedPartsGroup.ConversionFactor = itemMaster.PUOMConversionFactor;
                                }
                            }
                            //6800-1417 Added this to connect to quantityStock in PartGrid with Quantity column in sql table.
                            __purchasedPart.QuantityStock = __purchasedPart.Quantity * __purchasedPartsGroup.ConversionFactor;
                            __purchasedPart.QuantityStockReceived = __purchasedPart.QuantityReceived * __purchasedPartsGroup.ConversionFactor;
                        }
                        else
                        {
                            // Without an item master both units are cleared and the factor is
                            // reset to 1, so the stock quantities simply equal the purchase
                            // quantities.
                            __purchasedPartsGroup.PurchaseUoM = string.Empty;
                            __purchasedPart.StockUoM = string.Empty;
                            __purchasedPart.QuantityStock = __purchasedPart.Quantity;
                            __purchasedPart.QuantityStockReceived = __purchasedPart.QuantityReceived;
                            __purchasedPartsGroup.ConversionFactor = 1;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Returns true only when a scheduler configuration exists and the lock ID that
        /// IxraRa.GetExistingLockID returns for this purchase order equals m_iLockID as text. A
        /// missing configuration returns false without asking for the lock.
        /// </summary>
        private bool ValidateLockID()
        {

            bool oValid = false;
            if (m_oDA.SchedulerConfiguration != null)
            {
                // CompareTo on strings is a culture-sensitive comparison, and a result of zero
                // counts as a match.
                oValid = IxraRa.GetExistingLockID(
                    m_oDA.SchedulerConfiguration, "CalnoVio", MasterTables.PurchaseOrder, m_oPurchaseOrder.PurchaseOrderID.ToString()).CompareTo(m_iLockID.ToString()) == 0;
            }

            return oValid;
        }

        private void PurchaseOrderControl_Load(object sender, EventArgs e)
        {
            // Clears the dirty flag once the control has loaded, so the order starts out
            // unmodified after its fields are filled.
            SetFlagIsDirty(false);
        }

        /// <summary>
        /// Copies the selected vendor's fields, then on new orders may default the currency, and
        /// rebuilds the lines and expected date when the order has both a ship-to location and a
        /// vendor.
        /// </summary>
        private void VendorChanged()
        {
            SetFieldsFromSelectedVendor();

            if (cboVendors.SelectedItem != null)
            {
                POVendor vendor = (POVendor)cboVendors.SelectedItem;
                // The currency is defaulted only for new orders with multiple currencies on. A
                // vendor whose CurrencyID is 0 leaves the current currency unchanged.
                if (m_oPurchaseOrder.IsNew && m_oDA.SchedulerConfiguration.UseMultipleCurrencies)
                {
                    Vendor __vendor = m_oDA.GetVendorInv(vendor.VendorID);
                    if (__vendor.CurrencyID != 0)
                    {
                        cboCurrencies.SelectedValue = __vendor.CurrencyID;
                        // Reads the ID and name back from the combo, so the order stores whatever
                        // the combo actually selected. Convert.ToInt32 turns a null SelectedValue
                        // into 0.
                        m_oPurchaseOrder.CurrencyID = Convert.ToInt32(cboCurrencies.SelectedValue);
                        m_oPurchaseOrder.CurrencyName = cboCurrencies.Text;
                    }
                }
                // Skipped while m_UpdatingDataGrid is set, as it is during line removal, so lines
                // are not rebuilt from vendor part locations in the middle of that update.
                if (m_oPurchaseOrder.HasShipToLocation && m_oPurchaseOrder.HasVendor && !m_UpdatingDataGrid)
                {
                    // Lines are rebuilt first, then shown in the grid, then totalled, so the grid
                    // and the total both come from the rebuilt lines.
                    PopulatePurchasedPartsGroupsFromVendorPartLocations();
                    PopulatePurchasedPartsGroupsToGrid();
                    CalculateTotalPartCost();

                    //C959-1817, customer would like the Expected Date to default to the Purchase Date
                    if (m_oPurchaseOrder.PurchaseDate >= dtpExpectedDate.MinDate &&
                        m_oPurchaseOrder.PurchaseDate <= dtpExpectedDate.MaxDate &&
                        m_oPurchaseOrder.PurchaseDate >= m_oPurchaseOrder.ExpectedDate)
                    {
                        // Moves the expected date to the purchase date only when the purchase date
                        // lies within the picker's MinDate and MaxDate, since DateTimePicker
                        // throws ArgumentOutOfRangeException outside that range, and only when the
                        // expected date is not later than the purchase date. An expected date a
                        // week after the purchase date is left alone; one a week before it is
                        // raised.
                        dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
                    }

                    // Runs after the expected date has been set, so it sees the updated value.
                    GetLeadTime();
                }
            }
        }

        /// <summary>
        /// Applies the selected ship-to branch to the order: it stores the branch name and ID,
        /// updates the tooltip, resolves GL accounts again for new orders, refreshes the vendor
        /// list and may pick a default vendor. With no branch selected, it clears the name, ID and
        /// tooltip instead.
        /// </summary>
        private void BranchChanged()
        {
            string Oldglacc = string.Empty;
            if (cboBranches.SelectedItem != null)
            {
                // This name is the location key for the GL account lookup below and for the check
                // in tlbAdd_Click that requires a location before adding lines.
                m_sSelectedLocation = ((POBranch)cboBranches.SelectedItem).Name;
                m_oPurchaseOrder.ShippingAddressID = ((POBranch)cboBranches.SelectedItem).BranchID;
                toolTip1.SetToolTip(cboBranches, ((POBranch)cboBranches.SelectedItem).ToString());

                // GL accounts are looked up again only for new orders; existing orders keep the
                // accounts already on their lines.
                if (m_oPurchaseOrder.IsNew)
                {
                    if (m_sSelectedLocation != null)
                    {
                        if (m_sSelectedLocation.Length > 0)
                        {
                            foreach (PurchasedPartsGroup oPurchasedPartsGroup in m_oPurchaseOrder.PurchasedPartsGroups)
                            {
                                Oldglacc = oPurchasedPartsGroup.GLAccountNumber;
                                oPurchasedPartsGroup.GLAccountNumber = m_oDA.GetGLAccountNumber(oPurchasedPartsGroup.ItemMasterID, m_sSelectedLocation);
                                if (string.IsNullOrEmpty(oPurchasedPartsGroup.GLAccountNumber))
                                {
                                    // An empty lookup result keeps the previous account, so a
                                    // branch without a mapping for an item does not blank that
                                    // line's account.
                                    oPurchasedPartsGroup.GLAccountNumber = Oldglacc;
                                }
                            }
                        }
                    }

                }
                // Runs for new and existing orders alike. A default vendor is chosen only when the
                // order has no vendor and nothing is selected in the vendor combo.
                PopulateVendorsCombo();
                if (!m_oPurchaseOrder.HasVendor && cboVendors.SelectedItem == null)
                {
                    SelectDefaultVendorForSelectedBranch();
                }
            }
            else
            {
                // With no branch selected, the order's ShippingAddressID becomes 0 and the
                // location name becomes empty.
                m_sSelectedLocation = string.Empty;
                m_oPurchaseOrder.ShippingAddressID = 0;
                toolTip1.SetToolTip(cboBranches, string.Empty);
            }
        }

        /// <summary>
        /// Ignores changes during initial load. For new orders it always applies the branch. For
        /// existing orders it applies it only when the selection differs from the stored
        /// ShippingAddressID and the user confirms the inventory warning.
        /// </summary>
        private void cboBranches_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_InitialLoadInProgress)
            {
                bool sndStepPostBranch = true;
                if (!m_oPurchaseOrder.IsNew) //if user doesn't change Ship to, then dont show msgbox
                {
                    if (cboBranches.SelectedItem != null && ((POBranch)cboBranches.SelectedItem).BranchID != m_oPurchaseOrder.ShippingAddressID)
                    {
                        // The parent form's title is used as the caption, so this handler assumes
                        // the control is hosted on a form.
                        DialogResult Oresult = MessageBox.Show("The ship to location is being changed. Inventory relieved at the previous location for parts on this purchase order will be reverted. Would you like to continue?", this.ParentForm.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk);
                        if (Oresult == DialogResult.No)
                        {
                            foreach (POBranch tbranch in cboBranches.Items)
                            {
                                if (tbranch.BranchID == m_oPurchaseOrder.ShippingAddressID)
                                {
                                    // Putting the stored branch back raises this handler again; on
                                    // that pass the branch equals ShippingAddressID, so the else
                                    // branch runs and nothing more happens.
                                    cboBranches.SelectedItem = tbranch;
                                    break;
                                }
                            }
                            sndStepPostBranch = false;
                        }
                        else
                        {
                            sndStepPostBranch = true;
                        }
                    }
                    else
                    {
                        // On an existing order, reselecting the same branch or clearing the
                        // selection changes nothing and leaves the dirty flag as it is.
                        sndStepPostBranch = false;
                    }
                }

                if (sndStepPostBranch)
                {
                    // The order is marked dirty before BranchChanged runs, so every branch change
                    // accepted here counts as an edit.
                    SetFlagIsDirty(true);
                    BranchChanged();
                }
            }
        }

        /// <summary>
        /// Walks the lines in order and, for each, looks up its item location at the ship-to
        /// branch. It selects the first vendor in the combo whose ID equals that location's
        /// DefaultVendorID and stops at the first line that yields a match. If the first line's
        /// default vendor is not in the list but the second line's is, the second line's vendor is
        /// chosen.
        /// </summary>
        private void SelectDefaultVendorForSelectedBranch()
        {
            bool vendorFound = false;
            foreach (PurchasedPartsGroup oPurchasedPartsGroup in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                int partID = 0;
                // ItemMasterID is preferred, and PartID is the key only when ItemMasterID is 0.
                if (oPurchasedPartsGroup.ItemMasterID != 0)
                {
                    partID = oPurchasedPartsGroup.ItemMasterID;
                }
                else
                {
                    partID = oPurchasedPartsGroup.PartID;
                }
                ItemLocation loc = m_oDA.GetItemLocationWithParentBranch(partID, m_oPurchaseOrder.ShippingAddressID);
                foreach (POVendor vendor in cboVendors.Items)
                {
                    // Only vendors already in the combo can be chosen, so a default vendor that is
                    // not listed is skipped.
                    if (vendor.VendorID == loc.DefaultVendorID)
                    {
                        cboVendors.SelectedItem = vendor;
                        vendorFound = true;
                        break;
                    }
                }
                if (vendorFound)
                {
                    break;
                }
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Saves preferences and releases the lock before the form closes, by calling the
            // closing handler directly.
            OnParentFormClosing(sender, EventArgs.Empty);
            this.ParentForm.Close();
        }

        private void Unlock()
        {
            // The lock identified by m_iLockID is released only when m_UnlockOnClose is set;
            // otherwise it is left in place.
            if (m_UnlockOnClose)
            {
                IxraRa.ReleaseLock(m_oDA.SchedulerConfiguration.FENMEROConnectionString, m_iLockID.ToString(), m_oDA.SchedulerConfiguration.UseFENMEROSchema);
            }
        }

        private void OnParentFormClosing(object sender, EventArgs e)
        {
            // Preferences are saved before the lock is released.
            SavePreferences();
            Unlock();
        }

        private void SavePreferences()
        {
            // Builds a list with a single entry named "SplitterBarLocation" under the
            // PurchaseOrders category and saves it under the application path.
            ScanPreferencesList scanPreferencesList = new ScanPreferencesList();
            scanPreferencesList.ScanPreferencesEnum = ScanPreferencesEnum.PurchaseOrders;
            ScanPreferences scanPreferences = new ScanPreferences();
            scanPreferences.Name = "SplitterBarLocation";
            scanPreferencesList.Add(scanPreferences);
            m_oDA.SavePreferencesScanning(scanPreferencesList, m_oDA.SchedulerConfiguration.ApplicationPath);
        }

        /// <summary>
        /// Asks for a target file, then writes one quoted, comma-separated line for every purchased
        /// part on every line. The values come from the order, the vendor, the work order and named
        /// assembly instructions, and the text is written in one pass after all lines are built.
        /// </summary>
        private void CreateGlassExportFile()
        {
            System.Windows.Forms.SaveFileDialog fileDialog = new SaveFileDialog();
            string fileName = string.Empty;
            fileDialog.InitialDirectory = ".";
            fileDialog.Filter = "TXT files (*.txt)|*.txt";
            fileDialog.FilterIndex = 1;
            // The suggested name comes from the order number text box; for example a number of
            // 1234 gives "PO1234.txt".
            fileDialog.FileName = "PO" + txtPurchaseOrderNumber.Text + ".txt";
            // Choosing an existing file asks the user to confirm, because the file is overwritten
            // when written.
            fileDialog.OverwritePrompt = true;

            if (fileDialog.ShowDialog(this) == DialogResult.OK)
            {
                if (fileDialog.FileName != string.Empty)
                {
                    fileName = fileDialog.FileName;
                }
            }

            // Cancelling the dialog, or getting an empty name, returns without writing anything.
            if (fileName == string.Empty)
            {
                return;
            }

            string fileContents = string.Empty;

            //"NUMBER","WINDOWNO","SONO","PODATE","CUST","CUSTPO","DESC","LVL_TU","QTY","SIDE","TEMP1","PTMP1","TEMP2","PTMP2","TEMP3","PTMP3","COATING","TCHARGE1","PCHARGE1","TCHARGE2","PCHARGE2","TCHARGE3","PCHARGE3","HORIZ","VERT","SHAPE","SASHRUNL","B","L","R","T","S","U","TYPE","PATTERN","FINISH","WORKNO","LIFFIT","FITWHT","LIFTNO","LITECODE","WINDIR","CUSTNAME","PO_GW_WINDOWNO","ORI","EDGESEAL","PURID","DRAIN","EDGEPIECE","QTYCHGE","PROFOUTPRICE","PROSALEPRICE","GASFILL","RUSH","SILESEARLY","SPACERCOLOR"

            int intPOsndStepExportLine = 0;
            // intPOsndStepExportLine counts parts across all lines, starting at zero, and is
            // written into each row; a line with two parts followed by a line with one gives 0, 1
            // and 2.
            foreach (PurchasedPartsGroup poLine in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                foreach (PurchasedPart poJob in poLine.PurchasedParts)
                {
                    string vendorName = string.Empty;
                    string workOrderName = string.Empty;
                    string shopOrderName = string.Empty;
                    string gwID = string.Empty;
                    string glassType1 = string.Empty;
                    string overall = string.Empty;
                    string spaceWidth = string.Empty;
                    string spaceType = string.Empty;
                    string glassType2 = string.Empty;
                    string glassType3 = string.Empty;
                    string glassThickness = string.Empty;
                    string spaceThickness = string.Empty;
                    string fitHt = string.Empty;
                    string fitWt = string.Empty;
                    string fertirackType = string.Empty;
                    string glassNumber = string.Empty;
                    string liteCode = string.Empty;
                    string windowOrientation = string.Empty;
                    string lowESurfaceLocation = string.Empty;
                    string gasName = string.Empty;
                    string spacerColor = string.Empty;
                    // The vendor is read again for every part, and GetVendor must return at least
                    // one row, because Rows[0] is read directly.
                    DataRow vendorRow = m_oDA.GetVendor(m_oPurchaseOrder.VendorID).Rows[0];
                    DataRow[] foundRows;

                    if (vendorRow["Name"] != System.DBNull.Value)
                    {
                        vendorName = Convert.ToString(vendorRow["Name"]);
                    }
                    else
                    {
                        vendorName = "";
                    }
                    // PartSequenceNumber must convert to an int, since both the work order and
                    // assembly lookups use it.
                    workOrderName = m_oDA.GetWorkOrderNumberGivenPartSequence(Convert.ToInt32(poJob.PartSequenceNumber));
                    DataTable assemblyInstructions = m_oDA.GetAssemblyInstructions(m_oDA.GetAssemblyIDGivenPartSequenceNumber(Convert.ToInt32(poJob.PartSequenceNumber)));
                    // With no assembly instructions, every instruction field stays an empty string
                    // and the row is written with blank columns.
                    if (assemblyInstructions.Rows.Count != 0)
                    {
                        // DataTable.Select filters rows by instruction name, and only the first
                        // matching row is used for each field.
                        foundRows = assemblyInstructions.Select("Name = 'OrdID'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            shopOrderName = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Glass 1'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            // Double quotes are removed from the glass types because they are
                            // written inside quoted columns.
                            glassType1 = Convert.ToString(foundRows[0]["InstructionValue"]).Replace("\"", "");
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Glass 2'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            glassType2 = Convert.ToString(foundRows[0]["InstructionValue"]).Replace("\"", "");
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Glass IG'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            glassType3 = Convert.ToString(foundRows[0]["InstructionValue"]).Replace("\"", "");
                        }
                        // For the dimension fields, a missing instruction leaves the column empty,
                        // while an instruction with a null value writes "0". An absent 'Horiz
                        // Dimension' gives an empty column; a present but null one gives 0.
                        foundRows = assemblyInstructions.Select("Name = 'Horiz Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                overall = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                overall = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Vert Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                spaceWidth = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                spaceWidth = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Shape Number'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                spaceType = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                spaceType = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'B Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                glassThickness = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                glassThickness = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'L Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                spaceThickness = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                spaceThickness = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'R Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                fitHt = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                fitHt = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'T Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                fitWt = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                fitWt = "0";
                            }
                        }
                        foundRows = assemblyInstructions.Select("Name = 'S Dimension'");
                        if (foundRows.Length != 0)
                        {
                            if (foundRows[0]["InstructionValue"] != System.DBNull.Value)
                            {
                                fertirackType = Convert.ToString(foundRows[0]["InstructionValue"]);
                            }
                            else
                            {
                                fertirackType = "0";
                            }
                        }
                        // From here on a null value leaves the field empty, the same as a missing
                        // instruction, instead of writing "0".
                        foundRows = assemblyInstructions.Select("Name = 'U Dimension'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            glassNumber = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'LiteCode'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            liteCode = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Window Orientation'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            windowOrientation = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Low E Surface Location'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            lowESurfaceLocation = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Gas Fill'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            gasName = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'Spacer Color'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            spacerColor = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                        foundRows = assemblyInstructions.Select("Name = 'GW ID'");
                        if (foundRows.Length != 0 && foundRows[0]["InstructionValue"] != System.DBNull.Value)
                        {
                            gwID = Convert.ToString(foundRows[0]["InstructionValue"]);
                        }
                    }

                    // Text fields are wrapped in quotes and numeric ones are not. Both dates are
                    // written with DateTime.ToString(), so they follow the current culture's
                    // format. workOrderName and gwID are joined into one column, several columns
                    // hold fixed literal values, and each row ends with a bare "\n".
                    fileContents = fileContents + "\"" + shopOrderName + "\"" + ",\"\"" + ",\"" + m_oPurchaseOrder.PurchaseOrderNumber.ToString() + "\"" + "," + m_oPurchaseOrder.PurchaseDate.ToString() + ",\"V-USA\"" + ",\"\"" + ",\"\"" + "," + "0" + "," + poLine.Quantity.ToString() + ",\"\"" + ",\"" + glassType1 + "\"" + ",$0.00" + ",\"" + glassType2 + "\"" + ",$0.00" + ",\"" + glassType3 + "\"" + ",\"\"" + ",\"\"" + "," + overall + "," + spaceWidth + "," + spaceType + ",\"\"" + "," + glassThickness + "," + spaceThickness + "," + fitHt + "," + fitWt + "," + fertirackType + "," + glassNumber + ",\"\"" + ",\"\"" + ",\"\"" + ",\"" + workOrderName + gwID + "\"" + ",\"\"" + ",\"\"" + "," + intPOsndStepExportLine + ",\"" + liteCode + "\"" + ",\"" + vendorName + "\"" + ",\"" + windowOrientation + "\"" + "," + lowESurfaceLocation + ",,0" + ",$0.00,$0.00" + ",\"" + gasName + "\"" + ",$0.00" + "," + m_oPurchaseOrder.ExpectedDate.ToString() + ",\"" + spacerColor + "\"\n";

                    intPOsndStepExportLine++;
                } // foreach (PurchasedPart poJob in poLine.PurchasedParts)
            }  // foreach (PurchasedPartsGroup poLine in m_oPurchaseOrder.PurchasedPartsGroups)

            // FileInfo.CreateText creates the file or overwrites an existing one, writing the
            // whole text at once.
            FileInfo fileInfo = new FileInfo(fileName);
            StreamWriter streamWriter = fileInfo.CreateText();
            streamWriter.Write(fileContents);
            streamWriter.Close();
        }

        /// <summary>
        /// Adds lines through the AddPurchasedPart delegate once both a branch and a vendor are
        /// set. Whether or not anything was added, it then sorts all lines by PartOrder, numbers
        /// them again from 1, redraws the grid and totals, and refreshes the optional discount and
        /// landed-cost grids.
        /// </summary>
        private void tlbAdd_Click(object sender, EventArgs e)
        {
            // Both fields are trimmed, so names made only of spaces count as missing.
            if (m_sSelectedLocation.Trim() != "" && m_sSelectedVendor.Trim() != "")
            {
                if (AddPurchasedPart != null)
                {
                    bool isStock = false;
                    // sender must be a ToolStripItem. The stock toolbar button and the stock menu
                    // item are the only names that mark the new line as stock.
                    if ((sender as ToolStripItem).Name == "tspStock" || (sender as ToolStripItem).Name == "mnuStockPart")
                    {
                        isStock = true;
                    }
                    AddPurchasedPart(m_sSelectedVendor, m_sSelectedLocation, isStock, m_oPurchaseOrder.VendorID, m_oAvailableVendors);
                    ResetPurchasedPartStatus();
                    //6800-1417 Added this function to call stockUoM.
                    GetPurchaseUoM();
                    // The expected date is reset to the purchase date here without the range and
                    // ordering checks used in VendorChanged.
                    dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
                    GetLeadTime();

                }
            }
            else
            {
                ZALDETIABox.Show("This purchase order does not have a vendor or branch set.", "Add", MessageBoxButtons.OK);
            }

            //  6800-1619 03/09/07
            m_oPurchaseOrder.PurchasedPartsGroups.Sort(delegate (PurchasedPartsGroup x, PurchasedPartsGroup y) { return x.PartOrder.CompareTo(y.PartOrder); });
            //Update the partorder
            for (int i = 1; i <= m_oPurchaseOrder.PurchasedPartsGroups.Count; i++)
            {
                // PartOrder becomes 1 to n in sorted order; orders 3, 7, 7 and 10 become 1, 2, 3
                // and 4. List.Sort is not stable, so two lines with equal PartOrder may come out
                // in either order.
                m_oPurchaseOrder.PurchasedPartsGroups[i - 1].PartOrder = i;
            }
            // END  6800-1619 03/09/07

            PopulatePurchasedPartsGroupsToGrid();
            // Totals are recalculated after renumbering and redrawing, so they reflect the final
            // set of lines.
            CalculateTotalPartCost();

            //R959-1122 Disable remove and delete until a different task is selected in the Tasks grid
            tlbRemove.Enabled = false;
            // These stay off until the grid selection changes and UpdateUIForSelectedPart runs
            // again.
            mnuDelete.Enabled = false;

            if (m_oDA.SchedulerConfiguration.VendorDiscounts)
            {
                // Each optional grid is refreshed only when its feature is on in the
                // configuration, so it picks up the lines just added.
                discountControl1.RefreshGrid();
            }

            if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                landedCostControl1.RefreshGrid();
            }
        }

        private void tlbUpdate_Click(object sender, EventArgs e)
        {
            EditSelectedPart();
        }

        private void tlbRemove_Click(object sender, EventArgs e)
        {
            //R919-1066 fixed the total labor and total parts cost issue when deleting random parts - added checking for (new task deletion)
            m_UpdatingDataGrid = true;
            // m_UpdatingDataGrid stays set through the whole removal, so VendorChanged does not
            // rebuild lines from vendor part locations while the branch and vendor lists below are
            // refilled.
            DeleteSelectedPart();
            //R959-1122 Disable remove and delete until a different task is selected in the Tasks grid
            tlbRemove.Enabled = false;
            mnuDelete.Enabled = false;

            //C959-1817, customer would like the Expected Date to default to the Purchase Date
            dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate;
            // The expected date and lead time are recalculated from the purchase date after the
            // line is gone.
            GetLeadTime();
            PopulateBranchesList();
            PopulateVendorsCombo();
            // The vendor is chosen again from the remaining lines after both lists are refilled.
            SetDefaultVendorFromLineItems();
            // Runs after the disabling above, so if exactly one row is still selected, Remove and
            // Delete are enabled again when that line's status is None.
            UpdateUIForSelectedPart();
            m_UpdatingDataGrid = false;
        }

        private void dgvParts_SelectionChanged(object sender, EventArgs e)
        {
            UpdateUIForSelectedPart();
        }

        /// <summary>
        /// Sets the toolbar and menu actions from the grid selection. More than one selected row
        /// disables every action, exactly one row enables actions for that line, and no selected
        /// rows leaves every button as it was.
        /// </summary>
        private void UpdateUIForSelectedPart()
        {
            if (dgvParts.SelectedRows != null)
            {
                // Multi-selection turns off Add, Refresh and variance editing as well, so every
                // action works on a single line.
                if (dgvParts.SelectedRows.Count > 1)
                {
                    tlbRemove.Enabled = false;
                    tlbCancel.Enabled = false;

                    tlbAdd.Enabled = false;
                    tlbUpdate.Enabled = false;
                    tlbEditVariance.Enabled = false;
                    tlbRefresh.Enabled = false;

                    mnuDelete.Enabled = false;
                    mnuCancel.Enabled = false;
                    //6800-1419 03/06/07: Add button needs to be gray when multiple part lines are selected
                    mnuAdd.Enabled = false;

                    mnuEdit.Enabled = false;
                    mnuEditVariance.Enabled = false;
                }
                else
                {
                    if (dgvParts.SelectedRows.Count == 1)
                    {
                        // Add follows m_bAddButtonCanBeEnabled instead of being switched on
                        // unconditionally.
                        tlbAdd.Enabled = m_bAddButtonCanBeEnabled;
                        mnuAdd.Enabled = m_bAddButtonCanBeEnabled;

                        tlbRefresh.Enabled = true;

                        // Only a line whose status is None can be removed; the menu Delete item
                        // mirrors the toolbar button.
                        tlbRemove.Enabled = IsSelectedStatusNone();
                        mnuDelete.Enabled = tlbRemove.Enabled;

                        PurchasedPartsGroup oPurchasedPartsGroup = (PurchasedPartsGroup)dgvParts.SelectedRows[0].Tag;
                        if (oPurchasedPartsGroup != null)
                        {
                            // A cancelled line turns the Cancel action into UnCancel and cannot be
                            // edited; any other status shows Cancel and allows editing.
                            // tlbCancel_Click relies on this label to tell the two cases apart.
                            if (oPurchasedPartsGroup.Status == PurchasedPartStatusEnum.Cancel)
                            {
                                tlbCancel.Text = "UnCancel";
                                mnuCancel.Text = "UnCancel";
                                tlbUpdate.Enabled = false;
                                mnuEdit.Enabled = false;
                            }
                            else
                            {
                                tlbCancel.Text = "Cancel";
                                mnuCancel.Text = "Cancel";
                                tlbUpdate.Enabled = true;
                                mnuEdit.Enabled = true;
                            }

                            // C801-1207 Enable edit variance using proper permissions if available
                            tlbEditVariance.Enabled = oPurchasedPartsGroup.VarianceReasonID != 0;
                            // Variance editing is available only when the line carries a variance
                            // reason, which is a non-zero VarianceReasonID.
                            mnuEditVariance.Enabled = oPurchasedPartsGroup.VarianceReasonID != 0;
                            // End C801-1207
                        }

                        // Remove and Cancel exclude each other: a line with status None can be
                        // removed but not cancelled, and any other line can be cancelled but not
                        // removed. If the row's Tag is not a group, the labels, editing and
                        // variance buttons keep their previous state.
                        if (tlbRemove.Enabled)
                        {
                            tlbCancel.Enabled = false;
                        }
                        else
                        {
                            tlbCancel.Enabled = true;
                        }
                        mnuCancel.Enabled = tlbCancel.Enabled;
                    }
                }
            }
        }

        private void dgvParts_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // Ignores header double-clicks (row -1), every double-click on a cancelled order, and
            // column index 1.
            if (e.RowIndex > -1 && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Cancel && e.ColumnIndex != 1)
            {
                // The loop body runs exactly once; it hides any active cell editor before the edit
                // dialog opens.
                do
                {
                    if (dgvParts.EditingControl != null)
                    {
                        dgvParts.EditingControl.Hide();
                    }
                }
                while (false); // Hack to prevent InvalidOperationException

                EditSelectedPart();
            }
        }

        private void dgvParts_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A right-click on a row that is not selected makes it the only selected row, so the
            // context menu acts on it. A right-click inside an existing selection keeps that
            // selection.
            if (e.Button == MouseButtons.Right && e.RowIndex > -1 && !dgvParts.Rows[e.RowIndex].Selected)
            {
                dgvParts.ClearSelection();
                dgvParts.Rows[e.RowIndex].Selected = true;
            }
        }

        private void btnPrintFax_Click(object sender, EventArgs e)
        {
            PrintPurchaseOrder();
        }

        /*6800-1417  01/06/07: Added new button - Electronic Print
               This event handler processes the Electronic Print button and
               create a text file for electronic versions of the purchase orders*/
        private void btnElectronic_Click(object sender, EventArgs e)
        {

            //6800-1417 03/16/07 Changed to move functionality to core library call.  This will allow electronic export to be called on a schedule and from other user interfaces.
            CreateElectronicPO();
        }

        private void btnBrarerel_Click(object sender, EventArgs e)
        {
            //6800-1417 03/16/07 moved code to the core.cs library in the Purchasing.cs to be callable from loader and scheduled export for end user ease of use.
            CreateDFXFile();
        }

        /// <summary>
        /// Toggles cancellation on the selected line and then recalculates which part columns can
        /// be edited or are hidden.
        /// </summary>
        private void tlbCancel_Click(object sender, EventArgs e)
        {
            //PO_922-1300, With status back to partially or fully cancelled, user can re-enter data for cancelled POline and PO.
            bool isSavePO = false;
            // Uncancelling a line on an order that was loaded as cancelled needs confirmation; OK
            // saves and closes after the toggle, and Cancel returns before anything changes.
            if (tlbCancel.Text == "UnCancel" && m_PurchaseOrderOriginalStatus == PurchasedPartStatusEnum.Cancel)
            {
                if (MessageBox.Show("You have uncancelled a line in a cancelled PO. To ensure the PO is in the correct status, the form will save and close. Reopen the PO to make further changes.\nClick OK to proceed or Cancel to go back.", "Uncancel confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.OK)
                {
                    isSavePO = true;
                }
                else
                {
                    return;
                }
            }
            CancelSelectedPart();
            // Get and set status for columns qty, qtyrcv, po line status
            GetPartsEditableAndHiddenFieldIndices(); //to reveiw and set status for columns qty, qtyrcv, and po line status, we need this statement calling AND SetPartsEditableAndHiddenFieldsProperties!
            // Called after GetPartsEditableAndHiddenFieldIndices, which prepares the column
            // indices these properties are applied to.
            SetPartsEditableAndHiddenFieldsProperties();

            if (isSavePO)
            {
                // Calls the save-and-close handler directly with null sender and event arguments.
                btnSaveAndClose_Click(null, null);
            }
        }

        /// <summary>
        /// Cancels every line whose status is neither Cancel nor Closed. The _currentlyCancelingPPG
        /// guard makes a nested call return at once.
        /// </summary>
        private void CancelAllParts()
        {
            // An early return here leaves the flag set, since its owner clears it when that work
            // ends.
            if (_currentlyCancelingPPG)
                return;

            _currentlyCancelingPPG = true;

            // Iterates over group IDs and finds each group by ID. With duplicate IDs,
            // FirstOrDefault always returns the first group that has that ID.
            foreach (var id in m_oPurchaseOrder.PurchasedPartsGroups.Select(p => p.PurchasedPartsGroupID))
            {
                var selPart = m_oPurchaseOrder.PurchasedPartsGroups.FirstOrDefault(p => p.PurchasedPartsGroupID == id);
                if (selPart != null)
                {
                    // Lines that are already cancelled or closed are skipped, so calling this
                    // twice cancels nothing more.
                    if (selPart.Status != PurchasedPartStatusEnum.Cancel && selPart.Status != PurchasedPartStatusEnum.Closed)
                        CancelPart(selPart);
                }
            }
            _currentlyCancelingPPG = false;
        }

        private void CancelSelectedPart()
        {
            try
            {
                // The flag is set here without being checked first, so a nested CancelAllParts
                // returns at once while this cancel runs.
                _currentlyCancelingPPG = true;

                PurchasedPartsGroup oPurchasedPartsGroup = GetSelectedPartGroup();

                // With no selected line, nothing is cancelled, but the optional grids are still
                // refreshed.
                if (oPurchasedPartsGroup != null)
                {
                    CancelPart(oPurchasedPartsGroup);
                }

                // Each optional grid is refreshed only when its feature is on, after the line
                // status has changed.
                if (m_oDA.SchedulerConfiguration.LandedCosts)
                {
                    landedCostControl1.RefreshGrid();
                }

                if (m_oDA.SchedulerConfiguration.VendorDiscounts)
                {
                    discountControl1.RefreshGrid();
                }
            }
            catch (Exception ex)
            {
                // Any error during the cancel or the refresh is shown in a modal error dialog,
                // which is disposed once it closes.
                ErrorHandler errorForm = new ErrorHandler(ex);
                errorForm.ShowDialog();
                errorForm.Dispose();
            }
            finally
            {
                // Clearing the flag in finally keeps it from staying set after an error.
                _currentlyCancelingPPG = false;
            }
        }
    }
}
