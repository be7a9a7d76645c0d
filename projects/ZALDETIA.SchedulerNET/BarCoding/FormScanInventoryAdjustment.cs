/*
 * Runs a barcode-scanning form that adjusts an item's on-hand or scrap quantity at a chosen
 * location, taking either one field per scan or several delimited fields in one scan. Keystrokes
 * collect in a buffer until Enter, when ProcessScan splits the input and moves a stage value from
 * part to quantity to lot, then reads optional sub-location and sales-order fields before
 * CommitScan posts the adjustment through the data-access object. The stage, item, item location,
 * quantity and lot fields persist between scans, so each failed step restores the stage held when
 * the scan began, and each commit ends in InitializeNewScan. Each commit also stores reversal data
 * per part code in a dictionary mirrored by the Undo context menu and trimmed to ten entries,
 * which UndoScan replays in the opposite direction. Initialize must run with the data-access
 * object before scanning, because it loads the reasons, locations and adjustment options that
 * every later step reads.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    using Branch = ZALDETIA.InventoryManager.Branch;
    public class FormScanInventoryAdjustment : System.Windows.Forms.Form
    {
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC =
            "CalnoVio/Barcoding_Module/Scan_Inventory_Adjustment_Form.htm";

        /// <summary>
        /// Most undo entries kept at once. CommitScan drops the oldest part code once the
        /// dictionary passes this count.
        /// </summary>
        private const int UNDO_LIMIT = 10;

        /// <summary>
        /// Data-access object supplied by Initialize. It supplies the configuration, lookups and
        /// adjustment calls used by nearly every method below.
        /// </summary>
        private BaseDataAccess m_oBDA;

        #region Scan tracking vars
        /// <summary>
        /// Current position in the scan sequence. ProcessScan advances it one field at a time, and
        /// it persists between Enter presses until a commit or reset.
        /// </summary>
        private InventoryAdjustmentScanStage m_eScanStage;
        /// <summary>
        /// Characters typed or scanned since the last Enter. ProcessScan splits it, and the status
        /// methods and SetError clear it.
        /// </summary>
        private string m_sInput = string.Empty;
        private InventoryItem m_oInventoryItem;
        private ItemLocation m_oItemLocation;
        /// <summary>
        /// Quantity exactly as scanned, with its sign. The chosen direction is applied only when
        /// previewing or committing.
        /// </summary>
        private double m_dScannedQuantity;
        /// <summary>
        /// Lot scanned for a lot-controlled item. It stays 0 when no lot was scanned, and
        /// InitializeNewScan sets it back to 0.
        /// </summary>
        private int m_iLot;
        /// <summary>
        /// Undo data keyed by part code, so each code holds at most one entry. Every key has a
        /// matching item in the Undo menu with the code as both text and name.
        /// </summary>
        private Dictionary<string, InventoryAdjustmentUndoData> m_dctUndo;
        /// <summary>
        /// Location entry whose sub-locations currently fill the sub-location dropdown.
        /// UpdateAvailableSublocations compares against it to avoid reloading the same list.
        /// </summary>
        private LocationEntry m_oCurrentLocationForSubLocationsDropdown;
        #endregion

        /// <summary>
        /// InitializeComponent builds the controls and wires their events. The undo dictionary is
        /// created here because the menu events and CommitScan use it before any other setup.
        /// </summary>
        public FormScanInventoryAdjustment()
        {
            InitializeComponent();

            m_dctUndo = new Dictionary<string, InventoryAdjustmentUndoData>();
        }

        /// <summary>
        /// Must be called before the form is shown for scanning. It returns false only when no
        /// adjustment reasons exist, and in that case it loads no locations or options.
        /// </summary>
        public bool Initialize(BaseDataAccess DataAccess)
        {
            m_oBDA = DataAccess;

            if (!LoadReasons())
            {
                return false;
            }

            // Hides the previous/new quantity group when the configuration asks for it. Values are
            // still written to the hidden text boxes.
            gbxQuantity.Visible = !m_oBDA.SchedulerConfiguration.HideQuantitiesOnInvAdjustmentScanForm;

            LoadLocations();
            LoadAdjustmentOptions();

            return true;
        }

        #region Process scan methods

        /// <summary>
        /// Enter runs ProcessScan with a wait cursor, and any exception restores the stage captured
        /// before the scan, then reports the message. Any other key edits the buffer: printable
        /// characters are appended, Backspace removes the last one, and other control characters
        /// are ignored. For example, A, B, Backspace, C leaves "AC".
        /// </summary>
        private void ctlScanStatus_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                InventoryAdjustmentScanStage eSavedScanStage = m_eScanStage;

                try
                {
                    Cursor = Cursors.WaitCursor;
                    ProcessScan();
                }
                catch (Exception ex)
                {
                    m_eScanStage = eSavedScanStage;
                    SetScanStatus();
                    SetError("An error has occurred: " + ex.Message);
                }
                finally
                {
                    Cursor = Cursors.Default;
                }
            }
            else
            {
                char cKeyChar = e.KeyChar;
                if (char.IsControl(cKeyChar))
                {
                    if (cKeyChar == (char)Keys.Back && m_sInput.Length > 0)
                    {
                        m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                    }
                }
                else
                {
                    m_sInput = m_sInput + cKeyChar;
                }
                ctlScanStatus.UpdateScanStatusLabel("Reading input...");
            }
        }

        /// <summary>
        /// Checks for input and for a chosen location, reason, type and direction, then consumes
        /// the split fields in stage order. Each stage block runs only when the previous one
        /// reached its stage, so one scan "part|qty|lot" can finish everything, or three separate
        /// scans can. Every failure path restores the saved stage and calls SetScanStatus. When
        /// that restores None, InitializeNewScan also clears the part found earlier in the same
        /// scan.
        /// </summary>
        private void ProcessScan()
        {
            if (m_sInput == null || m_sInput.Trim() == string.Empty)
            {
                ZALDETIABox.Show("Scan data has not been entered. Please enter scan data and try again.",
                    "Inventory Adjustment", MessageBoxButtons.OK);
                ctlScanStatus.Focus();
                return;
            }

            // Index 0 is the "--Not selected--" placeholder added by LoadLocations, so only a real
            // branch passes.
            if (cboLocation.SelectedIndex <= 0)
            {
                ZALDETIABox.Show("A location has not been selected. Please select a location and try again.", "Inventory Adjustment", MessageBoxButtons.OK);
                cboLocation.Focus();
                return;
            }

            if (cboReason.SelectedItem == null)
            {
                ZALDETIABox.Show("A reason has not been selected. Please select a reason and try again.", "Inventory Adjustment", MessageBoxButtons.OK);
                cboReason.Focus();
                return;
            }

            if (cboQtyType.SelectedItem == null)
            {
                ZALDETIABox.Show("An adjustment type has not been selected. Please select an adjustment type and try again.", "Inventory Adjustment", MessageBoxButtons.OK);
                cboQtyType.Focus();
                return;
            }

            if (cboDirection.SelectedItem == null)
            {
                ZALDETIABox.Show("An adjustment direction has not been selected. Please select an adjustment direction and try again.", "Inventory Adjustment", MessageBoxButtons.OK);
                cboDirection.Focus();
                return;
            }

            InventoryAdjustmentScanStage eSavedScanStage = m_eScanStage;
            // Falls back to "|" when no delimiter is configured. Split receives the delimiter as a
            // character array, so each character in the string separates fields on its own.
            string scanFormDelimiter = string.IsNullOrEmpty(m_oBDA.SchedulerConfiguration.ScanFormDelimiter) ? "|" : m_oBDA.SchedulerConfiguration.ScanFormDelimiter;
            string[] parts = m_sInput.Split(scanFormDelimiter.ToCharArray());
            // For example, "ABC123|5|42" with "|" gives three fields, and iPositionIndex walks
            // them left to right as each stage takes one.
            int iThisScan = parts.Length;
            int iPositionIndex = 0;
            string sErrorMessage;
            string salesOrderNumber;

            // A scan that is a single sub-location code selects the sub-location at any stage
            // without advancing the scan. ProcessSubLocation returns true for any prefixed input
            // and reports problems through sErrorMessage. A false result means the input was not a
            // sub-location, and it falls through to normal stage handling.
            if (iThisScan == 1 && ProcessSubLocation(parts[0], out sErrorMessage))
            {
                if (!string.IsNullOrEmpty(sErrorMessage))
                {
                    m_eScanStage = eSavedScanStage;
                    SetScanStatus();
                    SetError(sErrorMessage);
                    return;
                }
                SetScanStatusMessage();
                return;
            }

            // The first field of a fresh scan is the part code. It must exist and must be stocked
            // at the selected location.
            if (m_eScanStage == InventoryAdjustmentScanStage.None)
            {
                if (iPositionIndex < iThisScan)
                {
                    //Read the stock code
                    string sPartCode = parts[iPositionIndex];

                    if (string.IsNullOrEmpty(sPartCode))
                    {
                        m_eScanStage = eSavedScanStage;
                        SetScanStatus();
                        SetError("No part code has been entered.");
                        return;
                    }
                    m_oInventoryItem = m_oBDA.GetInventoryItemByCode(sPartCode);

                    if (m_oInventoryItem == null)
                    {
                        m_eScanStage = eSavedScanStage;
                        SetScanStatus();
                        SetError("Part " + sPartCode + " could not be found.");
                        return;
                    }
                    // SetLocation assigns only when it finds a match. Clearing the location first
                    // keeps a previous part's location from surviving a failed match.
                    m_oItemLocation = null;

                    if (!SetLocation())
                    {
                        //Part does NOT exist at THIS location
                        m_eScanStage = eSavedScanStage;
                        SetScanStatus();
                        SetError("Part " + sPartCode + " does not exist at the selected location.");
                        return;
                    }
                    m_eScanStage = InventoryAdjustmentScanStage.PartScanned;
                    UpdateQuantities();
                    ctlItemDetails.SetData(m_oInventoryItem);
                    SetScanStatus();

                    // A part scan that was abandoned before commit leaves its "-Current-"
                    // placeholder at the top of the menu. The menu then has more items than the
                    // dictionary has entries, so that placeholder is dropped before a new one is
                    // inserted.
                    if (m_dctUndo.Count < mnuUndo.Items.Count)
                    {
                        mnuUndo.Items.RemoveAt(0);
                    }
                    mnuUndo.Items.Insert(0, new ToolStripMenuItem("-Current-"));

                    iPositionIndex++;
                }
            }
            
            // The next field is the quantity. It is read in the same pass when the part was just
            // consumed, or on a later scan.
            if (m_eScanStage == InventoryAdjustmentScanStage.PartScanned)
            {
                //Read the quantity
                if (iPositionIndex < iThisScan)
                {
                    double dScannedQty;
                    string sQty = parts[iPositionIndex];
                    // Parsing uses the current culture. Zero is rejected, but a negative value
                    // such as "-2" is accepted and flips the effect of the chosen direction.
                    if (!double.TryParse(sQty, out dScannedQty) || dScannedQty == 0.0)
                    {
                        m_eScanStage = eSavedScanStage;
                        SetScanStatus();
                        SetError("'" + sQty + "' is not a valid quantity.");
                        return;
                    }

                    // The negative on-hand check runs only when the configured alert type is not
                    // NoAlert. BlockOperation refuses the scan. Any other type asks the user, and
                    // answering No restores the stage without showing an error.
                    if (m_oBDA.SchedulerConfiguration.NegativeQtyInventoryAdjustmentAlertType != NegativeQtyInventoryAdjustmentAlertType.NoAlert && ScanWillMakeOnHandQtyNegative(dScannedQty))
                    {
                        if (m_oBDA.SchedulerConfiguration.NegativeQtyInventoryAdjustmentAlertType == NegativeQtyInventoryAdjustmentAlertType.BlockOperation)
                        {
                            m_eScanStage = eSavedScanStage;
                            SetScanStatus();
                            SetError("The entered quantity will result in a negative on-hand quantity for the selected location.");
                            return;
                        }

                        if (MessageBox.Show("The entered quantity will result in a negative on-hand quantity for the selected location. Do you want to proceed?", "Warning", MessageBoxButtons.YesNo) == DialogResult.No)
                        {
                            m_eScanStage = eSavedScanStage;
                            SetScanStatus();
                            return;
                        }
                    }

                    // The quantity is stored and previewed only after it passes the alert check,
                    // so a refused quantity never reaches the boxes.
                    m_dScannedQuantity = dScannedQty;
                    UpdateQuantities();
                    m_eScanStage = InventoryAdjustmentScanStage.QtyScanned;
                    SetScanStatus();

                    iPositionIndex++;
                }
            }

            // For a lot-controlled item the lot comes next. Without a lot field in this scan, the
            // stage stays QtyScanned and the next scan is read as the lot.
            if (m_eScanStage == InventoryAdjustmentScanStage.QtyScanned)
            {
                //Read the lot
                if (m_oInventoryItem.IsLotControlled)
                {
                    if (iPositionIndex < iThisScan)
                    {
                        int iLot;
                        string sLot = parts[iPositionIndex];
                        // Lot numbers must parse as a non-zero integer, and the lot must belong to
                        // this item at the selected branch.
                        if (!int.TryParse(sLot, out iLot) || iLot == 0)
                        {
                            m_eScanStage = eSavedScanStage;
                            SetScanStatus();
                            SetError("'" + sLot + "' is not a valid lot number.");
                            return;
                        }
                        DateTime dtRcvd = DateTime.MinValue;

                        if (!ValidatePurchaseLot(iLot, false, ref dtRcvd))
                        {
                            m_eScanStage = eSavedScanStage;
                            SetScanStatus();
                            SetError("Lot " + iLot + " is not valid for the selected location.");
                            return;
                        }

                        m_iLot = iLot;
                        m_eScanStage = InventoryAdjustmentScanStage.AllScanned;
                        SetScanStatus();

                        iPositionIndex++;
                    }
                }
                else
                {
                    // Items without lot control go straight to AllScanned, so a scan of "part|qty"
                    // commits on the same Enter press.
                    m_eScanStage = InventoryAdjustmentScanStage.AllScanned;
                    SetScanStatus();
                }
            }

            // Reset here so CommitScan receives an empty sales order when none was scanned.
            salesOrderNumber = string.Empty;

            if (m_eScanStage == InventoryAdjustmentScanStage.AllScanned)
            {
                string subLocationInput = string.Empty;
                // Any remaining fields are checked for the sub-location and sales-order prefixes.
                // The loop stops once both are found or the fields run out. Fields matching
                // neither prefix are skipped, and a field matching both counts as a sub-location.
                while ((string.IsNullOrEmpty(subLocationInput) || string.IsNullOrEmpty(salesOrderNumber)) && iPositionIndex < iThisScan)
                {

                    string input = parts[iPositionIndex] ?? string.Empty;
                    if (input.StartsWith(m_oBDA.SchedulerConfiguration.SubLocationScanningPrefix))
                    {
                        subLocationInput = input;
                    }
                    else if (input.StartsWith(m_oBDA.SchedulerConfiguration.SalesOrderScanningPrefix))
                    {
                        salesOrderNumber = input;
                    }
                    iPositionIndex++;
                }

                // A sub-location field only changes the dropdown selection. The scan is refused
                // only when ProcessSubLocation returns an error message.
                if (!string.IsNullOrEmpty(subLocationInput) &&
                    ProcessSubLocation(subLocationInput, out sErrorMessage) &&
                    !string.IsNullOrEmpty(sErrorMessage))
                {
                    m_eScanStage = eSavedScanStage;
                    SetScanStatus();
                    SetError(sErrorMessage);
                    return;
                }

                // A prefixed sales-order field that fails the format check refuses the whole scan.
                if (!string.IsNullOrEmpty(salesOrderNumber) &&
                    !ProcessSalesOrderNumber(salesOrderNumber, out sErrorMessage) &&
                    !string.IsNullOrEmpty(sErrorMessage))
                {
                    m_eScanStage = eSavedScanStage;
                    SetScanStatus();
                    SetError(sErrorMessage);
                    return;
                }
            }

            // Commit happens only after every required field is in. A lot-controlled item still
            // waiting for its lot returns here with nothing posted.
            if (m_eScanStage == InventoryAdjustmentScanStage.AllScanned)
            {
                CommitScan(salesOrderNumber);
            }
        }

        /// <summary>
        /// Decides whether the scan would drive the location's on-hand quantity below zero.
        /// Same-sign cases (Add with a positive, Subtract with a negative) and scrap adjustments
        /// never do. With 3 on hand, Subtract 5 gives 3 - 5 = -2 and returns true. Add -5 gives 3 +
        /// (-5) = -2 and also returns true.
        /// </summary>
        private bool ScanWillMakeOnHandQtyNegative(double scanQty)
        {
            //if scanQty and quantity adjustment LOCATION direction are the same, positive quantity is being added to the location's on-hand qty and negative quantities are being added to the location's scrap qty - in either case the on-hand qty isn't going negative
            if (((QuantityAdjustmentDirection)cboDirection.SelectedItem == QuantityAdjustmentDirection.Add && scanQty > 0) ||
                ((QuantityAdjustmentDirection)cboDirection.SelectedItem == QuantityAdjustmentDirection.Subtract && scanQty < 0))
                return false;
            else if (m_oItemLocation == null)
                return false;
            else if ((QuantityAdjustType)cboQtyType.SelectedItem == QuantityAdjustType.ScrapQuantity)
                return false;
            else if ((QuantityAdjustmentDirection)cboDirection.SelectedItem == QuantityAdjustmentDirection.Subtract)
                return (m_oItemLocation.QuantityOnHand - scanQty < 0);
                //1 subtracted from a negative number = subtracting a negative number = adding a positive number
            else
                return (m_oItemLocation.QuantityOnHand + scanQty < 0);
                //1 added to a negative number = adding a negative number = subtracting a positive number
        }

        /// <summary>
        /// Accepts the configured prefix followed by a plain integer, two integers joined by one
        /// hyphen, or "INT" followed by an integer. With a prefix P, the values P1234, P12-3 and
        /// PINT45 pass, while P12-3-4 fails because the split yields three pieces. Input without
        /// the prefix also fails with the same message.
        /// </summary>
        private bool ProcessSalesOrderNumber(string input, out string errorMessage)
        {
            bool isSalesOrderNumber = false;
            errorMessage = null;
            string salesOrderScanningPrefix = m_oBDA.SchedulerConfiguration.SalesOrderScanningPrefix;
            if (input.StartsWith(salesOrderScanningPrefix))
            {
                string tmpValue = input.Substring(salesOrderScanningPrefix.Length);
                int result = -1;

                if (int.TryParse(tmpValue, out result))
                {
                    isSalesOrderNumber = true;
                }
                else if (tmpValue.Contains("-"))
                {
                    string[] tmpAry = tmpValue.Split(new[] { '-' });
                    if (tmpAry.Length == 2)
                    {
                        if (int.TryParse(tmpAry[0], out result) && int.TryParse(tmpAry[1], out result))
                        {
                            isSalesOrderNumber = true;
                        }
                    }
                }
                else if (tmpValue.StartsWith("INT"))
                {
                    string[] tmpAry = tmpValue.Split(new[] { "INT" }, StringSplitOptions.None);
                    if (tmpAry.Length == 2 && int.TryParse(tmpAry[1], out result))
                    {
                        isSalesOrderNumber = true;
                    }
                }
            }
            if (isSalesOrderNumber == false)
            {
                errorMessage = "Sales order value is not in a valid format";
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns true whenever the input starts with the sub-location prefix, whether or not the
        /// code is valid, and sets ErrorMessage when it is not. Returns false with a null message
        /// for anything else. On success it selects the matching entry in the sub-location
        /// dropdown.
        /// </summary>
        private bool ProcessSubLocation(String Input, out String ErrorMessage)
        {
            bool bProcessed = false;
            ErrorMessage = null;
            string subLocationScanningPrefix = m_oBDA.SchedulerConfiguration.SubLocationScanningPrefix;

            if (Input.StartsWith(subLocationScanningPrefix))
            {
                // A prefix with nothing after it is reported as invalid and still counts as
                // handled.
                if (Input.Length <= subLocationScanningPrefix.Length)
                {
                    ErrorMessage = "Invalid sub location " + Input;
                    return true;
                }
                        
                // Strips the prefix, so with a prefix X the input XA12 is looked up as A12.
                Input = Input.Substring(subLocationScanningPrefix.Length, Input.Length - subLocationScanningPrefix.Length);

                Branch location = ((LocationEntry)cboLocation.SelectedItem).Branch;
                
                // ProcessScan has already required a real location, so Branch is not null here.
                // The lookup is scoped to that branch's ID.
                int? subLocationID = m_oBDA.GetSubLocationIDByCode(Input, location.BranchID);
                if (subLocationID == null)
                {
                    ErrorMessage = "'" + Input + "' is not a valid sub location code for location " + location.BranchName;
                    return true;
                }

                SubLocation subLoc = null;
                // The code must also be present in the dropdown, which holds only the
                // sub-locations loaded for the current location. Entries without an ID, such as
                // the blank first entry, are skipped.
                foreach (SubLocation listItem in cboSubLocation.Items)
                {
                    if (listItem.ID.HasValue
                        && listItem.ID.Value == subLocationID.Value)
                    {
                        subLoc = listItem;
                        break;
                    }
                }

                if (subLoc == null)
                {
                    ErrorMessage = "Sub location " + Input + " is not valid for the selected location.";
                    return true;
                }

                cboSubLocation.SelectedItem = subLoc;

                bProcessed = true;
            }

            return bProcessed;
        }

        /// <summary>
        /// Posts the adjustment from the current scan fields and combo selections, then records
        /// undo data for the part code. It also updates the Undo menu, saves the location
        /// preference, calls the after-commit programming point and resets for the next scan.
        /// ProcessScan calls it only at AllScanned, so the item and its location are set.
        /// </summary>
        private void CommitScan(string salesOrderNumber)
        {
            //Save undo information
            InventoryAdjustmentUndoData oUndoData = new InventoryAdjustmentUndoData();

            QuantityAdjustType eAdjustmentType = (QuantityAdjustType)cboQtyType.SelectedItem;
            QuantityAdjustmentDirection eDirection = (QuantityAdjustmentDirection)cboDirection.SelectedItem;
            VarianceType oReason = (VarianceType)cboReason.SelectedItem;
            // The signed amount sent to AdjustInventory. Subtract with 4 scanned posts -4, and Add
            // with 4 posts 4.
            double dAdjustBy = ((QuantityAdjustmentDirection)cboDirection.SelectedItem == QuantityAdjustmentDirection.Subtract ? m_dScannedQuantity * -1.0 : m_dScannedQuantity);
            // Used as the lot received date unless the lot lookup below replaces it.
            DateTime dtPurchaseLotReceivedDate = DateTime.Now;

            if (m_oInventoryItem.IsLotControlled && eAdjustmentType == QuantityAdjustType.OnHandQuantity)
            {
                //If the user didn't scan in a lot then m_iLot will be zero and the system resolves the lot in the stored procedure.  However, we still need a lot outside that procedure in order to query the 'StartDate' value, which was not scanned but is needed for the 'Undo' function.
                ValidatePurchaseLot(m_iLot, true, ref dtPurchaseLotReceivedDate);
                oUndoData.StartDate = dtPurchaseLotReceivedDate;
            }

            // Sub-location information goes only with on-hand adjustments. Scrap adjustments pass
            // null.
            UpdateSubLocationInfo updSubLocInfo = null;

            if (eAdjustmentType == QuantityAdjustType.OnHandQuantity)
            {
                int? iSubLocationID = null;
                SubLocation selectedSubLocation = (SubLocation)cboSubLocation.SelectedItem;
                if (selectedSubLocation != null)
                {
                    iSubLocationID = selectedSubLocation.ID;
                }
                updSubLocInfo = new UpdateSubLocationInfo(iSubLocationID);
            }

            // A scanned sales order is appended to the reason name. For example, reason "Damaged"
            // with field P1234 is posted as "Damaged - P1234". The undo data keeps only the plain
            // reason name.
            string reasonName = string.IsNullOrEmpty(salesOrderNumber)
                ? ((VarianceType) cboReason.SelectedItem).VarianceName
                : ((VarianceType)cboReason.SelectedItem).VarianceName + " - " + salesOrderNumber;

            m_oBDA.AdjustInventory(dAdjustBy, eAdjustmentType, m_oItemLocation,
                m_oInventoryItem.IsLotControlled, m_iLot, oReason.AdjustScrap,
                dtPurchaseLotReceivedDate, reasonName, oReason.VarianceTypeID,
                updSubLocInfo);

            // The success beep is controlled by the same ErrorBeep setting as the warning beep in
            // SetError.
            if (m_oBDA.SchedulerConfiguration.ErrorBeep)
            {
                Scanning.MessageBeep(Resources.Ok);
            }

            oUndoData.ItemID = m_oInventoryItem.ItemID;
            oUndoData.AdjustmentType = eAdjustmentType;
            oUndoData.Direction = eDirection;
            oUndoData.ReasonName = oReason.VarianceName;
            oUndoData.ReasonAdjustScrap = oReason.AdjustScrap;
            oUndoData.PurchaseLotID = m_iLot;
            oUndoData.AdjustmentQuantity = m_dScannedQuantity;
            oUndoData.BranchID = m_oItemLocation.BranchID;
            oUndoData.ItemMasterID = m_oItemLocation.ItemMasterID;
            oUndoData.AdjustmentReasonID = oReason.VarianceTypeID;

            oUndoData.UpdateSubLocationInfo = updSubLocInfo;

            // Removes the "-Current-" placeholder that was inserted at the top of the menu when
            // this part was scanned.
            mnuUndo.Items.RemoveAt(0);

            // A part committed again replaces its earlier undo entry, so only the latest
            // adjustment per part code can be undone.
            if (m_dctUndo.ContainsKey(m_oInventoryItem.Code))
            {
                m_dctUndo.Remove(m_oInventoryItem.Code);
            }

            m_dctUndo.Add(m_oInventoryItem.Code, oUndoData);

            // Any older menu item for this code is removed, so the code moves to the end of the
            // menu. That keeps the menu ordered from oldest to newest.
            if (mnuUndo.Items.ContainsKey(m_oInventoryItem.Code))
            {
                mnuUndo.Items.RemoveByKey(m_oInventoryItem.Code);
            }

            mnuUndo.Items.Add(new ToolStripMenuItem(m_oInventoryItem.Code, null, null, m_oInventoryItem.Code));

            // Trims the oldest entry, which is now first in the menu. For example, an eleventh
            // distinct part code raises the count to 11, and the first code is removed from both
            // the dictionary and the menu, leaving 10.
            if (m_dctUndo.Count > UNDO_LIMIT
                && m_dctUndo.ContainsKey(mnuUndo.Items[0].Text))
            {
                m_dctUndo.Remove(mnuUndo.Items[0].Text);
                mnuUndo.Items.RemoveAt(0);
            }

            SavePreferences();

            // The hook gets the unsigned scanned quantity together with the direction, taken from
            // the undo data, rather than the signed amount that was posted.
            AfterInventoryAdjustmentCommitScanParams oParams = new AfterInventoryAdjustmentCommitScanParams();
            oParams.ItemLocation = m_oItemLocation;
            oParams.BDA = m_oBDA;
            oParams.AdjustmentQuantity = oUndoData.AdjustmentQuantity;
            oParams.AdjustType = oUndoData.AdjustmentType;
            oParams.Direction = oUndoData.Direction;
            oParams.ReasonName = oUndoData.ReasonName;
            oParams.ReasonAdjustScrap = oUndoData.ReasonAdjustScrap;
            oParams.UpdateSubLocationInfo = oUndoData.UpdateSubLocationInfo;
            oParams.SalesOrderNumber = salesOrderNumber;

            ACalnovioProgrammingPoints.Instance.AfterInventoryAdjustmentCommitScan(oParams);
            // A partial reset clears the scan state but keeps the item details and quantity
            // preview from this commit on screen.
            InitializeNewScan(false);
        }

        /// <summary>
        /// Returns true when the item's purchase lots include a row for this lot at the current
        /// item location's branch. If asked, it also copies that row's DateTimeReceived into
        /// receivedDate. With no item location, or no PurchaseLots table, it returns false and
        /// receivedDate is unchanged.
        /// </summary>
        private bool ValidatePurchaseLot(int lotID, bool getReceivedDate, ref DateTime receivedDate)
        {
            bool bValidated = false;

            if (m_oItemLocation != null)
            {
                using (DataSet dsLots = m_oBDA.GetPurchaseLotsByItem(m_oItemLocation.ItemMasterID))
                {
                    if (dsLots.Tables["PurchaseLots"] != null)
                    {
                        using (DataTable dtLots = dsLots.Tables["PurchaseLots"])
                        {
                            dtLots.DefaultView.RowFilter = "BranchID = '" + m_oItemLocation.BranchID.ToString() + "'";
                            // Select filters on both lot ID and branch, so a lot known only at
                            // another branch fails validation.
                            DataRow[] oRows = dtLots.Select("ID = '" + lotID.ToString() + "' AND BranchID = '" + m_oItemLocation.BranchID.ToString() + "'");
                            if (oRows.Length != 0)
                            {
                                bValidated = true;
                                if (getReceivedDate)
                                {
                                    receivedDate = Convert.ToDateTime(oRows[0]["DateTimeReceived"]);
                                }
                            }
                        }
                    }
                }
            }
            return bValidated;
        }

        #endregion

        #region Undo methods

        /// <summary>
        /// Opens the undo menu at the button's top-left corner. Choosing an item raises
        /// mnuUndo_ItemClicked.
        /// </summary>
        private void btnUndo_Click(object sender, EventArgs e)
        {
            mnuUndo.Show(btnUndo, new Point(0, 0));
        }

        /// <summary>
        /// A part code with undo data is reversed and removed from the dictionary. The "-Current-"
        /// placeholder has no data, so clicking it abandons the scan in progress with a full reset.
        /// Either way the clicked item is removed and a confirmation is shown. Errors are shown in
        /// a message, and then the item stays in the menu.
        /// </summary>
        private void mnuUndo_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            try
            {
                if (m_dctUndo.ContainsKey(e.ClickedItem.Text))
                {
                    UndoScan(m_dctUndo[e.ClickedItem.Text]);
                    m_dctUndo.Remove(e.ClickedItem.Text);
                    InitializeNewScan(false);
                }
                else
                {
                    InitializeNewScan(true);
                }
                mnuUndo.Items.Remove(e.ClickedItem);
                ZALDETIABox.Show("The scan for part " + e.ClickedItem.Text + " has been undone.", "Undo Inventory Adjustment", MessageBoxButtons.OK);
            }
            catch (Exception ex)
            {
                ZALDETIABox.Show("There was an error trying to undo scan " + e.ClickedItem.Text + ": " + ex.Message, "Undo Inventory Adjustment", MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Reverses a committed adjustment. It flips the stored direction, posts the opposite
        /// amount at the stored branch, and then reverses any recorded sub-location quantities.
        /// Nothing happens when the item can no longer be loaded.
        /// </summary>
        private void UndoScan(InventoryAdjustmentUndoData UndoData)
        {
            InventoryItem oInventoryItem = m_oBDA.GetInventoryItem(UndoData.ItemID);
            if (oInventoryItem != null)
            {
                ctlItemDetails.SetData(oInventoryItem);
                // Item locations are read from a clone of the loaded item, and those locations
                // feed both the preview and AdjustInventory.
                InventoryItem oTempInventoryItem = (InventoryItem)oInventoryItem.Clone();

                QuantityAdjustmentDirection eDirection = (UndoData.Direction == QuantityAdjustmentDirection.Add ? QuantityAdjustmentDirection.Subtract : QuantityAdjustmentDirection.Add);
                // An original Add of 5 is undone as Subtract and posts -5. An original Subtract of
                // 5 is undone as Add and posts 5.
                double dAdjustmentQuantity = (eDirection == QuantityAdjustmentDirection.Subtract ? UndoData.AdjustmentQuantity * -1.0 : UndoData.AdjustmentQuantity);
                ItemLocation oItemLocation = null;
                // There is no break, so the last location with a matching branch is used. The
                // preview is given stage AllScanned so the quantity boxes are cleared before they
                // are refilled.
                foreach (ItemLocation oLocation in oTempInventoryItem.ItemLocations)
                {
                    if (oLocation.BranchID == UndoData.BranchID)
                    {
                        UpdateQuantities(InventoryAdjustmentScanStage.AllScanned, oLocation, UndoData.AdjustmentQuantity, eDirection);
                        oItemLocation = oLocation;
                    }
                }

                // Undo data without a received date falls back to the current time.
                DateTime startDate = (UndoData.StartDate == DateTime.MinValue ? DateTime.Now : UndoData.StartDate);
                m_oBDA.AdjustInventory(dAdjustmentQuantity, UndoData.AdjustmentType, oItemLocation, oInventoryItem.IsLotControlled, UndoData.PurchaseLotID, UndoData.ReasonAdjustScrap, startDate, UndoData.ReasonName, UndoData.AdjustmentReasonID, null);
                // Sub-location quantities are reversed in a separate call, using the deltas held
                // in the stored sub-location information, only when that information and its
                // deltas exist.
                if (UndoData.UpdateSubLocationInfo != null && UndoData.UpdateSubLocationInfo.SubLocationQuantityDeltas != null)
                {
                    m_oBDA.UpdateMultipleSubLocationQuantities(UndoData.ItemID, oItemLocation.BranchID, UndoData.UpdateSubLocationInfo.SubLocationQuantityDeltas, true, TransactionSources.InventoryAdjustments, "Undo inventory adjustment", InventoryTransactionDocType.Custom, null);
                }
            }
        }

        #endregion

        #region UI methods

        /// <summary>
        /// Finds the scanned item's stock record whose branch name equals the selected location's
        /// name and stores it in m_oItemLocation. Returns false for the placeholder entry or when
        /// the item is not stocked there, and in both cases leaves m_oItemLocation unchanged.
        /// </summary>
        private bool SetLocation()
        {
            bool blnSet = false;
            LocationEntry location = (LocationEntry)cboLocation.SelectedItem;

            if (location.Branch != null)
            {
                string branchName = location.Branch.BranchName;
                foreach (ItemLocation oLocation in m_oInventoryItem.ItemLocations)
                {
                    if (oLocation.Branch == branchName)
                    {
                        m_oItemLocation = oLocation;
                        blnSet = true;
                        break;
                    }
                }
            }
            return blnSet;
        }

        /// <summary>
        /// Previews using the current scan state and direction combo. The combo change handlers
        /// call this overload.
        /// </summary>
        private void UpdateQuantities()
        {
            UpdateQuantities(m_eScanStage, m_oItemLocation, m_dScannedQuantity, (QuantityAdjustmentDirection)cboDirection.SelectedItem);
        }

        /// <summary>
        /// At any stage other than None, all six boxes are cleared first. The previous values are
        /// then filled from the location, and when a quantity is present the new on-hand or scrap
        /// value is computed. For example, 10 on hand with Subtract 2.5 shows 7.5. The format keeps
        /// at most four decimals, so 7.12345 shows as 7.1235.
        /// </summary>
        private void UpdateQuantities(InventoryAdjustmentScanStage eScanStage, ItemLocation oItemLocation, double dScannedQuantity, QuantityAdjustmentDirection eDirection)
        {
            if (eScanStage != InventoryAdjustmentScanStage.None)
            {
                txtOnHandPrevious.Clear();
                txtScrapPrevious.Clear();
                txtWIPPrevious.Clear();

                txtOnHandNew.Clear();
                txtScrapNew.Clear();
                txtWIPNew.Clear();
            }

            if (oItemLocation != null)
            {
                txtOnHandPrevious.Text = oItemLocation.QuantityOnHandDisplayString();
                txtScrapPrevious.Text = oItemLocation.ScrapQuantityDisplayString();
                txtWIPPrevious.Text = oItemLocation.WIPQuantityDisplayString();
            }

            if (dScannedQuantity != 0)
            {
                double dNewQty = (eDirection == QuantityAdjustmentDirection.Subtract ? dScannedQuantity * -1.0 : dScannedQuantity);

                // The quantity type selected in the combo decides which figure changes. The other
                // figure and WIP copy their previous text unchanged.
                if ((QuantityAdjustType)cboQtyType.SelectedItem == QuantityAdjustType.ScrapQuantity)
                {
                    txtScrapNew.Text = (oItemLocation.ScrapQuantity + dNewQty).ToString("0.####");
                    txtOnHandNew.Text = txtOnHandPrevious.Text;
                }
                else
                {
                    txtOnHandNew.Text = (oItemLocation.QuantityOnHand + dNewQty).ToString("0.####");
                    txtScrapNew.Text = txtScrapPrevious.Text;
                }

                txtWIPNew.Text = txtWIPPrevious.Text;
            }
        }

        #endregion

        #region Helper methods

        /// <summary>
        /// Clears the buffer, stage, item, location, quantity and lot, and shows the ready prompt.
        /// It then restores the saved location preference. FullReset also clears the item details
        /// and all quantity boxes, while a partial reset leaves them showing the last result.
        /// </summary>
        private void InitializeNewScan(bool FullReset)
        {
            m_sInput = string.Empty;
            m_eScanStage = InventoryAdjustmentScanStage.None;
            m_oInventoryItem = null;
            m_oItemLocation = null;
            m_dScannedQuantity = 0;
            m_iLot = 0;
            // The prompt lists the field order Part, Qty, Lot, SubLocation joined by the
            // configured delimiter.
            string scanFormDelimiter = m_oBDA.SchedulerConfiguration.ScanFormDelimiter;

            ctlScanStatus.UpdateInputLabel(m_sInput);
            ctlScanStatus.UpdateFormStatusLabel("Ready to scan (Part" + scanFormDelimiter + "Qty"  + scanFormDelimiter + "Lot" + scanFormDelimiter + "SubLocation)...");
            ctlScanStatus.UpdateScanStatusLabel("Ready for entry");
            ctlScanStatus.UpdateFormStatusPanelColor(Color.Green);
            ctlScanStatus.UpdateScanStatusPanelColor(Color.White);
            ctlScanStatus.Focus();

            if (FullReset)
            {
                ctlItemDetails.ClearData();

                txtOnHandPrevious.Clear();
                txtScrapPrevious.Clear();
                txtWIPPrevious.Clear();

                txtOnHandNew.Clear();
                txtScrapNew.Clear();
                txtWIPNew.Clear();
            }

            // Runs on every reset, so the location saved by SavePreferences is selected again
            // after each commit.
            LoadPreferences();
        }

        /// <summary>
        /// Fills the location combo with a "--Not selected--" placeholder at index 0 followed by
        /// the production locations. The placeholder is selected, and the sub-location list is
        /// refreshed to match.
        /// </summary>
        private void LoadLocations()
        {
            BranchList oLocations = m_oBDA.GetAllLocation(false, LocationType.UseForProduction);
            cboLocation.Items.Clear();
            cboLocation.Items.Add(new LocationEntry(null));
            for (int iIndex = 0; iIndex < oLocations.Count; iIndex++)
            {
                cboLocation.Items.Add(new LocationEntry(oLocations[iIndex]));
            }
            cboLocation.SelectedIndex = 0;
            // Users for whom this security check returns true cannot change the location by hand.
            cboLocation.Enabled = !BaseDataAccess.GetUserSecurity(m_oBDA.User, "MPScanDisableLocation");
            UpdateAvailableSublocations();
        }

        /// <summary>
        /// Both combos list every value of their enum and start on the first value.
        /// </summary>
        private void LoadAdjustmentOptions()
        {
            cboDirection.DataSource = Enum.GetValues(typeof(QuantityAdjustmentDirection));
            cboDirection.SelectedIndex = 0;

            cboQtyType.DataSource = Enum.GetValues(typeof(QuantityAdjustType));
            cboQtyType.SelectedIndex = 0;
        }

        /// <summary>
        /// Loads the adjustment reasons into the combo. With none, it shows a message, sets the
        /// dialog result to Cancel and returns false, which makes Initialize stop. Otherwise it
        /// selects the reason named in the configuration, or index 0 when no name matches.
        /// </summary>
        private bool LoadReasons()
        {
            cboReason.Items.Clear();
            List<VarianceType> reasons = m_oBDA.GetAllReason();
            if (reasons.Count == 0)
            {
                ZALDETIABox.Show("No adjustment reasons have been defined. You must add a reason before adjusting inventory.", "Missing Adjustment Reasons", MessageBoxButtons.OK);
                DialogResult = DialogResult.Cancel;
                return false;
            }
            else
            {
                int iDefaultReason = 0;
                for (int iIndex = 0; iIndex < reasons.Count; iIndex++)
                {
                    VarianceType reason = reasons[iIndex];
                    cboReason.Items.Add(reason);

                    // The comparison ignores case. A configured name matching the reason at index
                    // 0 leaves the index at 0 and lets the search continue.
                    if (iDefaultReason == 0
                        && !string.IsNullOrEmpty(m_oBDA.SchedulerConfiguration.DefaultInventoryAdjustmentScanReason)
                        && reason.VarianceName.Equals(m_oBDA.SchedulerConfiguration.DefaultInventoryAdjustmentScanReason, StringComparison.InvariantCultureIgnoreCase))
                    {
                        iDefaultReason = iIndex;
                    }
                }

                cboReason.SelectedIndex = iDefaultReason;
            }

            return true;
        }

        /// <summary>
        /// Reads the saved scanning preferences and selects the location whose branch name matches
        /// the stored value. It refreshes sub-locations when it does. Any exception is swallowed,
        /// leaving the current selection in place.
        /// </summary>
        private void LoadPreferences()
        {
            try
            {
                //
                // Load saved preferences
                //
                if (m_oBDA != null) //NOTE: This can be NULL if load preferences is called before Initialize (ex: Load Event)
                {
                    ScanPreferencesList oCollection = m_oBDA.LoadPreferencesScanning(ScanPreferencesEnum.BarCodingInvAdjustment);
                    if (oCollection != null && oCollection.Count > 0)
                    {
                        ScanPreferences oPref;
                        // Preferences are keyed by the location label's text, the same key
                        // SavePreferences writes.
                        oPref = oCollection[this.lblLocation.Text];
                        if (oPref != null)
                        {
                            string strVal = oPref.Value;
                            // Starting at 1 skips the placeholder, whose Branch is null.
                            for (int i = 1; i < cboLocation.Items.Count; i++)
                            {
                                LocationEntry item = (LocationEntry)cboLocation.Items[i];
                                if (String.Equals(strVal, item.Branch.BranchName))
                                {
                                    cboLocation.SelectedIndex = i;
                                    UpdateAvailableSublocations();
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Stores the selected location's branch name under the location label's text. When the
        /// placeholder is selected, an empty collection is saved. Exceptions are swallowed.
        /// </summary>
        private void SavePreferences()
        {
            try
            {
                if (m_oBDA != null) //NOTE: This can be NULL if save preferences is called before Initialize
                {
                    ScanPreferencesList oCollection = new ScanPreferencesList();
                    oCollection.ScanPreferencesEnum = ScanPreferencesEnum.BarCodingInvAdjustment;

                    //Save Location selection
                    if (this.cboLocation.SelectedIndex > 0)
                    {
                        ScanPreferences oPref = new ScanPreferences();
                        oPref.Name = lblLocation.Text;
                        oPref.Value = ((LocationEntry)this.cboLocation.SelectedItem).Branch.BranchName;
                        oCollection.Add(oPref);
                    }
                    m_oBDA.SavePreferencesScanning(oCollection);
                }
            }
            catch
            {

            }
        }

        #region Scan status UI methods

        /// <summary>
        /// Called after a lone sub-location scan. It shows labels for the current stage without
        /// resetting state. For stage None it shows the ready prompt directly rather than going
        /// through InitializeNewScan.
        /// </summary>
        private void SetScanStatusMessage()
        {
            m_sInput = string.Empty;

            ctlScanStatus.UpdateInputLabel(m_sInput);
            ctlScanStatus.UpdateScanStatusPanelColor(Color.White);

            switch (m_eScanStage)
            {
                case InventoryAdjustmentScanStage.PartScanned:
                    {
                        ctlScanStatus.UpdateScanStatusLabel("Part scanned");
                        ctlScanStatus.UpdateFormStatusLabel("Ready to scan quantity...");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                        break;
                    }
                case InventoryAdjustmentScanStage.QtyScanned:
                    {
                        ctlScanStatus.UpdateScanStatusLabel("Part and quantity scanned");
                        ctlScanStatus.UpdateFormStatusLabel("Ready to scan lot...");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                        break;
                    }
                case InventoryAdjustmentScanStage.AllScanned:
                    {
                        ctlScanStatus.UpdateScanStatusLabel("All data scanned");
                        ctlScanStatus.UpdateFormStatusLabel("Committing scan...");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                        break;
                    }
                default:
                    {
                        string scanFormDelimiter = m_oBDA.SchedulerConfiguration.ScanFormDelimiter;
                        ctlScanStatus.UpdateInputLabel(m_sInput);
                        ctlScanStatus.UpdateFormStatusLabel("Ready to scan (Part" + scanFormDelimiter + "Qty" + scanFormDelimiter + "Lot" + scanFormDelimiter + "SubLocation)...");
                        ctlScanStatus.UpdateScanStatusLabel("Ready for entry");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.Green);
                        ctlScanStatus.UpdateScanStatusPanelColor(Color.White);
                        break;
                    }
            }
            ctlScanStatus.Focus();
        }

        /// <summary>
        /// Shows labels for the current stage and clears the input buffer, and it redisplays the
        /// scanned item if there is one. Unlike SetScanStatusMessage, stage None goes through
        /// InitializeNewScan, which clears any item, location, quantity and lot left from the
        /// failed scan.
        /// </summary>
        private void SetScanStatus()
        {
            m_sInput = string.Empty;

            ctlScanStatus.UpdateInputLabel(m_sInput);
            ctlScanStatus.UpdateScanStatusPanelColor(Color.White);

            switch (m_eScanStage)
            {
                case InventoryAdjustmentScanStage.PartScanned:
                    {
                        ctlScanStatus.UpdateScanStatusLabel("Part scanned");
                        ctlScanStatus.UpdateFormStatusLabel("Ready to scan quantity...");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                        break;
                    }
                case InventoryAdjustmentScanStage.QtyScanned:
                    {
                        ctlScanStatus.UpdateScanStatusLabel("Part and quantity scanned");
                        ctlScanStatus.UpdateFormStatusLabel("Ready to scan lot...");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                        break;
                    }
                case InventoryAdjustmentScanStage.AllScanned:
                    {
                        ctlScanStatus.UpdateScanStatusLabel("All data scanned");
                        ctlScanStatus.UpdateFormStatusLabel("Committing scan...");
                        ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                        break;
                    }
                default:
                    {
                        InitializeNewScan(false);
                        break;
                    }
            }

            if (m_oInventoryItem != null)
            {
                ctlItemDetails.SetData(m_oInventoryItem);
            }

            ctlScanStatus.Focus();
        }

        /// <summary>
        /// Clears the input and turns both status panels red, marks the item details as an error
        /// and plays the warning beep when ErrorBeep is on. It does not touch the stage, so callers
        /// restore that first.
        /// </summary>
        private void SetError(string Message)
        {
            m_sInput = string.Empty;

            ctlScanStatus.UpdateScanStatusLabel(Message);
            ctlScanStatus.UpdateScanStatusPanelColor(Color.Red);
            ctlScanStatus.UpdateFormStatusPanelColor(Color.Red);
            ctlScanStatus.UpdateInputLabel(string.Empty);

            ctlItemDetails.SetError();

            if (m_oBDA.SchedulerConfiguration.ErrorBeep)
            {
                Scanning.MessageBeep(Resources.Warning);
            }
        }

        #endregion

        #endregion

        #region Component methods

        /// <summary>
        /// With a part already scanned, the new location must stock that part. If it does, the
        /// preview is refreshed. If not, an error is shown and the combo goes back to the previous
        /// item location's branch, or to the placeholder. The sub-location list is refreshed in
        /// every case.
        /// </summary>
        private void cboLocation_SelectionChangeCommitted(object sender, EventArgs e)
        {
            if (m_oInventoryItem != null)
            {
                if (SetLocation())
                {
                    UpdateQuantities();
                }
                else
                {
                    SetError(cboLocation.Text + " is not a valid location for the part that was scanned.");
                    // SetLocation leaves m_oItemLocation unchanged on failure, so it still names
                    // the branch to return to.
                    if (m_oItemLocation != null)
                    {
                        cboLocation.Text = m_oItemLocation.Branch;
                    }
                    else
                    {
                        cboLocation.SelectedIndex = 0;
                    }
                }
            }

            UpdateAvailableSublocations();
        }

        /// <summary>
        /// Reloads the sub-location dropdown only when the selected location entry differs from the
        /// cached one. The dropdown keeps a blank entry first, followed by the branch's sorted
        /// sub-locations, and the placeholder location gets only the blank entry.
        /// </summary>
        private void UpdateAvailableSublocations()
        {
            LocationEntry entryAfter = (LocationEntry)cboLocation.SelectedItem;

            // LocationEntry does not override equality, so this compares references. Entries
            // rebuilt by LoadLocations always count as changed.
            if (entryAfter != m_oCurrentLocationForSubLocationsDropdown)
            {
                cboSubLocation.Items.Clear();
                cboSubLocation.Items.Add(SubLocation.GetBlankEntry());

                if (entryAfter != null && entryAfter.Branch != null)
                {
                    foreach (SubLocation oSubLocation in m_oBDA.GetSubLocationsSorted(entryAfter.Branch.BranchID))
                    {
                        cboSubLocation.Items.Add(oSubLocation);
                    }
                }

                m_oCurrentLocationForSubLocationsDropdown = entryAfter;
            }
        }

        /// <summary>
        /// Changing the quantity type moves the previewed change between the on-hand and scrap
        /// figures.
        /// </summary>
        private void cboQtyType_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateQuantities();
        }

        /// <summary>
        /// Changing the direction flips the sign of the previewed change.
        /// </summary>
        private void cboDirection_SelectedValueChanged(object sender, EventArgs e)
        {
            UpdateQuantities();
        }

        /// <summary>
        /// Every showing of the form starts from a full reset.
        /// </summary>
        private void FormScanInventoryAdjustment_Load(object sender, EventArgs e)
        {
            InitializeNewScan(true);
        }

        /// <summary>
        /// Adding or removing undo menu items keeps the Undo button enabled only while the menu has
        /// at least one item.
        /// </summary>
        private void mnuUndo_ItemAdded(object sender, ToolStripItemEventArgs e)
        {
            btnUndo.Enabled = mnuUndo.Items.Count > 0;
        }

        private void mnuUndo_ItemRemoved(object sender, ToolStripItemEventArgs e)
        {
            btnUndo.Enabled = mnuUndo.Items.Count > 0;
        }

        #endregion

        #region Internal class

        /// <summary>
        /// Wraps a branch for the location combo. A null Branch stands for the "--Not selected--"
        /// entry at index 0.
        /// </summary>
        private class LocationEntry
        {
            public Branch Branch;

            public LocationEntry(Branch Branch)
            {
                this.Branch = Branch;
            }

            /// <summary>
            /// Supplies the combo's display text. A branch with a null name shows as empty.
            /// </summary>
            public override string ToString()
            {
                return Branch == null ? "--Not selected--" : Branch.BranchName ?? string.Empty;
            }
        }

#endregion
        #region Windows Form Designer generated code

        /// <summary>
        /// Stage values that ProcessScan compares against in order as a scan advances.
        /// SetScanStatus and SetScanStatusMessage choose their labels from them.
        /// </summary>
        protected enum InventoryAdjustmentScanStage
        {
            None,
            PartScanned,
            QtyScanned,
            LotScanned,
            AllScanned
        }

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Button btnUndo;
        private System.Windows.Forms.Button btnClose;
        /// <summary>
        /// Undo menu. Its items are part codes with undo data plus, during a scan, a "-Current-"
        /// placeholder at the top.
        /// </summary>
        private System.Windows.Forms.ContextMenuStrip mnuUndo;
        /// <summary>
        /// Input control whose key presses feed ctlScanStatus_KeyPress and whose labels and panel
        /// colors show scan progress.
        /// </summary>
        private ScanStatusControl ctlScanStatus;
        private System.Windows.Forms.SplitContainer splitMain;
        private System.Windows.Forms.GroupBox gbxQuantity;
        private System.Windows.Forms.GroupBox gbxAdjustments;
        private System.Windows.Forms.ComboBox cboReason;
        private System.Windows.Forms.Label lblReason;
        private System.Windows.Forms.ComboBox cboDirection;
        private System.Windows.Forms.Label lblDirection;
        private System.Windows.Forms.ComboBox cboQtyType;
        private System.Windows.Forms.Label lblQtyType;
        private System.Windows.Forms.ComboBox cboLocation;
        private System.Windows.Forms.Label lblLocation;
        private System.Windows.Forms.Label lblWIP;
        private System.Windows.Forms.Label lblScrap;
        private System.Windows.Forms.Label lblOnHand;
        private System.Windows.Forms.Label lblNew;
        private System.Windows.Forms.Label lblPrevious;
        /// <summary>
        /// Shows the details of the scanned item, and is cleared on a full reset or set to an error
        /// state by SetError.
        /// </summary>
        private ItemMasterDetails ctlItemDetails;
        private System.Windows.Forms.TextBox txtScrapNew;
        private System.Windows.Forms.TextBox txtWIPNew;
        private System.Windows.Forms.TextBox txtOnHandNew;
        private System.Windows.Forms.TextBox txtScrapPrevious;
        private System.Windows.Forms.TextBox txtWIPPrevious;
        private System.Windows.Forms.TextBox txtOnHandPrevious;
        private ComboBox cboSubLocation;
        private Label lblSubLocation;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer-created container, which owns the undo context menu.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormScanInventoryAdjustment));
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnUndo = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.mnuUndo = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.splitMain = new System.Windows.Forms.SplitContainer();
            this.gbxAdjustments = new System.Windows.Forms.GroupBox();
            this.cboSubLocation = new System.Windows.Forms.ComboBox();
            this.lblSubLocation = new System.Windows.Forms.Label();
            this.cboReason = new System.Windows.Forms.ComboBox();
            this.lblReason = new System.Windows.Forms.Label();
            this.cboDirection = new System.Windows.Forms.ComboBox();
            this.lblDirection = new System.Windows.Forms.Label();
            this.cboQtyType = new System.Windows.Forms.ComboBox();
            this.lblQtyType = new System.Windows.Forms.Label();
            this.cboLocation = new System.Windows.Forms.ComboBox();
            this.lblLocation = new System.Windows.Forms.Label();
            this.gbxQuantity = new System.Windows.Forms.GroupBox();
            this.txtScrapNew = new System.Windows.Forms.TextBox();
            this.txtWIPNew = new System.Windows.Forms.TextBox();
            this.txtOnHandNew = new System.Windows.Forms.TextBox();
            this.txtScrapPrevious = new System.Windows.Forms.TextBox();
            this.txtWIPPrevious = new System.Windows.Forms.TextBox();
            this.txtOnHandPrevious = new System.Windows.Forms.TextBox();
            this.lblWIP = new System.Windows.Forms.Label();
            this.lblScrap = new System.Windows.Forms.Label();
            this.lblOnHand = new System.Windows.Forms.Label();
            this.lblNew = new System.Windows.Forms.Label();
            this.lblPrevious = new System.Windows.Forms.Label();
            this.ctlItemDetails = new ZALDETIA.SchedulerNET.BarCoding.ItemMasterDetails();
            this.ctlScanStatus = new ZALDETIA.SchedulerNET.BarCoding.ScanStatusControl();
            this.pnlBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitMain)).BeginInit();
            this.splitMain.Panel1.SuspendLayout();
            this.splitMain.Panel2.SuspendLayout();
            this.splitMain.SuspendLayout();
            this.gbxAdjustments.SuspendLayout();
            this.gbxQuantity.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnUndo);
            this.pnlBottom.Controls.Add(this.btnClose);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 493);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(580, 36);
            this.pnlBottom.TabIndex = 2;
            // 
            // btnUndo
            // 
            this.btnUndo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnUndo.Location = new System.Drawing.Point(412, 6);
            this.btnUndo.Name = "btnUndo";
            this.btnUndo.Size = new System.Drawing.Size(75, 23);
            this.btnUndo.TabIndex = 0;
            this.btnUndo.Text = "Undo";
            this.btnUndo.UseVisualStyleBackColor = true;
            this.btnUndo.Click += new System.EventHandler(this.btnUndo_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnClose.Location = new System.Drawing.Point(493, 6);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // mnuUndo
            // 
            this.mnuUndo.Name = "mnuUndo";
            this.mnuUndo.Size = new System.Drawing.Size(61, 4);
            this.mnuUndo.ItemAdded += new System.Windows.Forms.ToolStripItemEventHandler(this.mnuUndo_ItemAdded);
            this.mnuUndo.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.mnuUndo_ItemClicked);
            this.mnuUndo.ItemRemoved += new System.Windows.Forms.ToolStripItemEventHandler(this.mnuUndo_ItemRemoved);
            // 
            // splitMain
            // 
            this.splitMain.BackColor = System.Drawing.SystemColors.Window;
            this.splitMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitMain.Location = new System.Drawing.Point(0, 83);
            this.splitMain.Name = "splitMain";
            this.splitMain.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitMain.Panel1
            // 
            this.splitMain.Panel1.Controls.Add(this.gbxAdjustments);
            this.splitMain.Panel1.Controls.Add(this.gbxQuantity);
            // 
            // splitMain.Panel2
            // 
            this.splitMain.Panel2.Controls.Add(this.ctlItemDetails);
            this.splitMain.Size = new System.Drawing.Size(580, 410);
            this.splitMain.SplitterDistance = 175;
            this.splitMain.TabIndex = 1;
            // 
            // gbxAdjustments
            // 
            this.gbxAdjustments.Controls.Add(this.cboSubLocation);
            this.gbxAdjustments.Controls.Add(this.lblSubLocation);
            this.gbxAdjustments.Controls.Add(this.cboReason);
            this.gbxAdjustments.Controls.Add(this.lblReason);
            this.gbxAdjustments.Controls.Add(this.cboDirection);
            this.gbxAdjustments.Controls.Add(this.lblDirection);
            this.gbxAdjustments.Controls.Add(this.cboQtyType);
            this.gbxAdjustments.Controls.Add(this.lblQtyType);
            this.gbxAdjustments.Controls.Add(this.cboLocation);
            this.gbxAdjustments.Controls.Add(this.lblLocation);
            this.gbxAdjustments.Location = new System.Drawing.Point(3, 6);
            this.gbxAdjustments.Name = "gbxAdjustments";
            this.gbxAdjustments.Size = new System.Drawing.Size(297, 159);
            this.gbxAdjustments.TabIndex = 0;
            this.gbxAdjustments.TabStop = false;
            this.gbxAdjustments.Text = "Adjustments";
            // 
            // cboSubLocation
            // 
            this.cboSubLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSubLocation.FormattingEnabled = true;
            this.cboSubLocation.Location = new System.Drawing.Point(97, 47);
            this.cboSubLocation.Name = "cboSubLocation";
            this.cboSubLocation.Size = new System.Drawing.Size(194, 21);
            this.cboSubLocation.TabIndex = 3;
            // 
            // lblSubLocation
            // 
            this.lblSubLocation.AutoSize = true;
            this.lblSubLocation.Location = new System.Drawing.Point(6, 50);
            this.lblSubLocation.Name = "lblSubLocation";
            this.lblSubLocation.Size = new System.Drawing.Size(73, 13);
            this.lblSubLocation.TabIndex = 2;
            this.lblSubLocation.Text = "Sub Location:";
            // 
            // cboReason
            // 
            this.cboReason.DisplayMember = "VarianceName";
            this.cboReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboReason.FormattingEnabled = true;
            this.cboReason.Location = new System.Drawing.Point(97, 128);
            this.cboReason.Name = "cboReason";
            this.cboReason.Size = new System.Drawing.Size(194, 21);
            this.cboReason.TabIndex = 9;
            this.cboReason.ValueMember = "VarianceTypeID";
            // 
            // lblReason
            // 
            this.lblReason.AutoSize = true;
            this.lblReason.Location = new System.Drawing.Point(6, 131);
            this.lblReason.Name = "lblReason";
            this.lblReason.Size = new System.Drawing.Size(47, 13);
            this.lblReason.TabIndex = 8;
            this.lblReason.Text = "Reason:";
            // 
            // cboDirection
            // 
            this.cboDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDirection.FormattingEnabled = true;
            this.cboDirection.Location = new System.Drawing.Point(97, 102);
            this.cboDirection.Name = "cboDirection";
            this.cboDirection.Size = new System.Drawing.Size(194, 21);
            this.cboDirection.TabIndex = 7;
            this.cboDirection.SelectedValueChanged += new System.EventHandler(this.cboDirection_SelectedValueChanged);
            // 
            // lblDirection
            // 
            this.lblDirection.AutoSize = true;
            this.lblDirection.Location = new System.Drawing.Point(6, 105);
            this.lblDirection.Name = "lblDirection";
            this.lblDirection.Size = new System.Drawing.Size(52, 13);
            this.lblDirection.TabIndex = 6;
            this.lblDirection.Text = "Direction:";
            // 
            // cboQtyType
            // 
            this.cboQtyType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboQtyType.FormattingEnabled = true;
            this.cboQtyType.Location = new System.Drawing.Point(97, 75);
            this.cboQtyType.Name = "cboQtyType";
            this.cboQtyType.Size = new System.Drawing.Size(194, 21);
            this.cboQtyType.TabIndex = 5;
            this.cboQtyType.SelectedIndexChanged += new System.EventHandler(this.cboQtyType_SelectedIndexChanged);
            // 
            // lblQtyType
            // 
            this.lblQtyType.AutoSize = true;
            this.lblQtyType.Location = new System.Drawing.Point(6, 78);
            this.lblQtyType.Name = "lblQtyType";
            this.lblQtyType.Size = new System.Drawing.Size(72, 13);
            this.lblQtyType.TabIndex = 4;
            this.lblQtyType.Text = "Quantity type:";
            // 
            // cboLocation
            // 
            this.cboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLocation.FormattingEnabled = true;
            this.cboLocation.Location = new System.Drawing.Point(97, 20);
            this.cboLocation.Name = "cboLocation";
            this.cboLocation.Size = new System.Drawing.Size(194, 21);
            this.cboLocation.TabIndex = 1;
            this.cboLocation.SelectionChangeCommitted += new System.EventHandler(this.cboLocation_SelectionChangeCommitted);
            // 
            // lblLocation
            // 
            this.lblLocation.AutoSize = true;
            this.lblLocation.Location = new System.Drawing.Point(6, 23);
            this.lblLocation.Name = "lblLocation";
            this.lblLocation.Size = new System.Drawing.Size(51, 13);
            this.lblLocation.TabIndex = 0;
            this.lblLocation.Text = "Location:";
            // 
            // gbxQuantity
            // 
            this.gbxQuantity.Controls.Add(this.txtScrapNew);
            this.gbxQuantity.Controls.Add(this.txtWIPNew);
            this.gbxQuantity.Controls.Add(this.txtOnHandNew);
            this.gbxQuantity.Controls.Add(this.txtScrapPrevious);
            this.gbxQuantity.Controls.Add(this.txtWIPPrevious);
            this.gbxQuantity.Controls.Add(this.txtOnHandPrevious);
            this.gbxQuantity.Controls.Add(this.lblWIP);
            this.gbxQuantity.Controls.Add(this.lblScrap);
            this.gbxQuantity.Controls.Add(this.lblOnHand);
            this.gbxQuantity.Controls.Add(this.lblNew);
            this.gbxQuantity.Controls.Add(this.lblPrevious);
            this.gbxQuantity.Location = new System.Drawing.Point(328, 7);
            this.gbxQuantity.Name = "gbxQuantity";
            this.gbxQuantity.Size = new System.Drawing.Size(230, 159);
            this.gbxQuantity.TabIndex = 1;
            this.gbxQuantity.TabStop = false;
            this.gbxQuantity.Text = "Quantities";
            // 
            // txtScrapNew
            // 
            this.txtScrapNew.Enabled = false;
            this.txtScrapNew.Location = new System.Drawing.Point(143, 128);
            this.txtScrapNew.Name = "txtScrapNew";
            this.txtScrapNew.Size = new System.Drawing.Size(57, 20);
            this.txtScrapNew.TabIndex = 10;
            // 
            // txtWIPNew
            // 
            this.txtWIPNew.Enabled = false;
            this.txtWIPNew.Location = new System.Drawing.Point(143, 92);
            this.txtWIPNew.Name = "txtWIPNew";
            this.txtWIPNew.Size = new System.Drawing.Size(57, 20);
            this.txtWIPNew.TabIndex = 9;
            // 
            // txtOnHandNew
            // 
            this.txtOnHandNew.Enabled = false;
            this.txtOnHandNew.Location = new System.Drawing.Point(143, 55);
            this.txtOnHandNew.Name = "txtOnHandNew";
            this.txtOnHandNew.Size = new System.Drawing.Size(57, 20);
            this.txtOnHandNew.TabIndex = 8;
            // 
            // txtScrapPrevious
            // 
            this.txtScrapPrevious.Enabled = false;
            this.txtScrapPrevious.Location = new System.Drawing.Point(70, 129);
            this.txtScrapPrevious.Name = "txtScrapPrevious";
            this.txtScrapPrevious.Size = new System.Drawing.Size(57, 20);
            this.txtScrapPrevious.TabIndex = 7;
            // 
            // txtWIPPrevious
            // 
            this.txtWIPPrevious.Enabled = false;
            this.txtWIPPrevious.Location = new System.Drawing.Point(70, 93);
            this.txtWIPPrevious.Name = "txtWIPPrevious";
            this.txtWIPPrevious.Size = new System.Drawing.Size(57, 20);
            this.txtWIPPrevious.TabIndex = 6;
            // 
            // txtOnHandPrevious
            // 
            this.txtOnHandPrevious.Enabled = false;
            this.txtOnHandPrevious.Location = new System.Drawing.Point(70, 56);
            this.txtOnHandPrevious.Name = "txtOnHandPrevious";
            this.txtOnHandPrevious.Size = new System.Drawing.Size(57, 20);
            this.txtOnHandPrevious.TabIndex = 5;
            // 
            // lblWIP
            // 
            this.lblWIP.AutoSize = true;
            this.lblWIP.Location = new System.Drawing.Point(6, 96);
            this.lblWIP.Name = "lblWIP";
            this.lblWIP.Size = new System.Drawing.Size(31, 13);
            this.lblWIP.TabIndex = 4;
            this.lblWIP.Text = "WIP:";
            // 
            // lblScrap
            // 
            this.lblScrap.AutoSize = true;
            this.lblScrap.Location = new System.Drawing.Point(6, 129);
            this.lblScrap.Name = "lblScrap";
            this.lblScrap.Size = new System.Drawing.Size(38, 13);
            this.lblScrap.TabIndex = 3;
            this.lblScrap.Text = "Scrap:";
            // 
            // lblOnHand
            // 
            this.lblOnHand.AutoSize = true;
            this.lblOnHand.Location = new System.Drawing.Point(6, 59);
            this.lblOnHand.Name = "lblOnHand";
            this.lblOnHand.Size = new System.Drawing.Size(51, 13);
            this.lblOnHand.TabIndex = 2;
            this.lblOnHand.Text = "On-hand:";
            // 
            // lblNew
            // 
            this.lblNew.AutoSize = true;
            this.lblNew.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNew.Location = new System.Drawing.Point(157, 23);
            this.lblNew.Name = "lblNew";
            this.lblNew.Size = new System.Drawing.Size(29, 13);
            this.lblNew.TabIndex = 1;
            this.lblNew.Text = "New";
            // 
            // lblPrevious
            // 
            this.lblPrevious.AutoSize = true;
            this.lblPrevious.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPrevious.Location = new System.Drawing.Point(74, 23);
            this.lblPrevious.Name = "lblPrevious";
            this.lblPrevious.Size = new System.Drawing.Size(48, 13);
            this.lblPrevious.TabIndex = 0;
            this.lblPrevious.Text = "Previous";
            // 
            // ctlItemDetails
            // 
            this.ctlItemDetails.Location = new System.Drawing.Point(3, 6);
            this.ctlItemDetails.Name = "ctlItemDetails";
            this.ctlItemDetails.Size = new System.Drawing.Size(552, 216);
            this.ctlItemDetails.TabIndex = 0;
            // 
            // ctlScanStatus
            // 
            this.ctlScanStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.ctlScanStatus.InputBoxLeft = 53;
            this.ctlScanStatus.Location = new System.Drawing.Point(0, 0);
            this.ctlScanStatus.Name = "ctlScanStatus";
            this.ctlScanStatus.Size = new System.Drawing.Size(580, 83);
            this.ctlScanStatus.StatusInputLabelLeft = 8;
            this.ctlScanStatus.TabIndex = 0;
            this.ctlScanStatus.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ctlScanStatus_KeyPress);
            this.ctlScanStatus.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.ctlScanStatus_KeyPress);
            // 
            // FormScanInventoryAdjustment
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(580, 529);
            this.Controls.Add(this.splitMain);
            this.Controls.Add(this.ctlScanStatus);
            this.Controls.Add(this.pnlBottom);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(586, 549);
            this.Name = "FormScanInventoryAdjustment";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Scan Inventory Adjustment";
            this.Load += new System.EventHandler(this.FormScanInventoryAdjustment_Load);
            this.pnlBottom.ResumeLayout(false);
            this.splitMain.Panel1.ResumeLayout(false);
            this.splitMain.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitMain)).EndInit();
            this.splitMain.ResumeLayout(false);
            this.gbxAdjustments.ResumeLayout(false);
            this.gbxAdjustments.PerformLayout();
            this.gbxQuantity.ResumeLayout(false);
            this.gbxQuantity.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        #endregion
    }
}
