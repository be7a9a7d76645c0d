/*
 * Drives a barcode scan screen for receiving returned units. Keystrokes from the scan status
 * control build up a work order number, and Enter looks the order up; if it is a return, its
 * returned unit data is loaded into the details control for editing. Commit validates and saves
 * that data, links the unit to the work order and moves the order to the location the details
 * control supplies, recording enough prior state to reverse it. The enabled state of the Commit
 * button doubles as the flag that a scan is pending, so a new scan is refused until the current
 * one is committed or undone. Undo records live in a dictionary keyed by work order number,
 * mirrored item for item by the context menu, which may also carry one leading placeholder for an
 * uncommitted scan.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormScanReceiveReturns : Form
    {
        //Help file constants-
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_Receive_Returns_Form.htm";

        /// <summary>
        /// Most committed scans kept for undo; once the count passes this, the oldest entry is
        /// dropped from both the dictionary and the menu.
        /// </summary>
        private const int UNDO_LIMIT = 10;

        private BaseDataAccess m_oBDA;
        /// <summary>
        /// Characters typed or scanned since the last reset; cleared after a successful lookup, on
        /// error and by InitializeNewScan.
        /// </summary>
        private string m_sInput = string.Empty;
        /// <summary>
        /// Work order from the last successful lookup; CommitReturn reads it together with
        /// m_oReturnData.
        /// </summary>
        private WorkOrder m_oWorkOrder;
        /// <summary>
        /// Stays null when the order row has no ReturnedUnitID, in which case CommitReturn creates
        /// a new unit.
        /// </summary>
        private ReturnedUnit m_oReturnData;

        /// <summary>
        /// Undo snapshots keyed by work order number; each key also names an item in mnuUndo, so
        /// the two are added and removed together. Committing the same order again replaces its
        /// entry, keeping only the latest snapshot.
        /// </summary>
        private Dictionary<string, ScanReceiveReturnsUndoData> m_dctUndo;

        private IContainer components;
        private Panel pnlBottom;
        private Button btnClose;
        private ScanStatusControl ctlScanStatus;
        private Button btnCommit;
        private Button btnUndo;
        private HelpProvider hpHelpProvider;
        private ReturnDetails ctlReturnDetails;
        /// <summary>
        /// Committed work orders in commit order, oldest at index 0, optionally preceded by one
        /// "Current (...)" item for a scan not yet committed.
        /// </summary>
        private ContextMenuStrip mnuUndo;

        public FormScanReceiveReturns(BaseDataAccess DataAccess)
        {
            InitializeComponent();

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);

            m_dctUndo = new Dictionary<string, ScanReceiveReturnsUndoData>();

            m_oBDA = DataAccess;
            // The last argument is the user's MPScanDisableLocation security setting, handed to
            // the details control along with the returned-unit scan mask.
            ctlReturnDetails.Initialize(m_oBDA, ScanPreferencesEnum.RETURNED_UNIT_SCAN_MASK, BaseDataAccess.GetUserSecurity(m_oBDA.User, "MPScanDisableLocation"));
        }

        /// <summary>
        /// Resets to the waiting-for-scan state. Disabling btnCommit here is what lets the next
        /// Enter start a lookup in ctlScanStatus_KeyPress.
        /// </summary>
        private void InitializeNewScan()
        {
            m_sInput = string.Empty;
            ctlScanStatus.UpdateInputLabel(m_sInput);

            ctlScanStatus.UpdateScanStatusLabel("Ready for entry");
            ctlScanStatus.UpdateFormStatusLabel("Ready to scan work order...");

            ctlScanStatus.UpdateFormStatusPanelColor(Color.Green);
            ctlScanStatus.UpdateScanStatusPanelColor(Color.White);

            ctlScanStatus.Focus();
            ctlReturnDetails.ClearData();

            ctlReturnDetails.Enabled = false;
            btnCommit.Enabled = false;
        }

        /// <summary>
        /// Builds the input one key at a time and treats Enter as the end of a scan; both KeyPress
        /// and KeyPressEvent of the scan control are routed here.
        /// </summary>
        private void ctlScanStatus_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                try
                {
                    Cursor = Cursors.WaitCursor;

                    // An enabled Commit button means a looked-up order is still pending, so a new
                    // scan is refused until it is committed or undone.
                    if (!btnCommit.Enabled)
                    {
                        // Cleared first so nothing from the previous scan survives a failed
                        // lookup.
                        m_oWorkOrder = null;
                        m_oReturnData = null;

                        if (m_sInput != null && m_sInput.Trim() != string.Empty)
                        {
                            m_sInput = m_sInput.Trim();
                            // A bare order number is looked up as piece one of one, e.g. "12345"
                            // becomes "12345 1of1"; input that already contains a space is left as
                            // is.
                            if (m_sInput.IndexOf(" ") < 0) m_sInput += " 1of1";

                            using (DataSet ds = m_oBDA.GetWorkOrderDataFromNumber(m_sInput))
                            {
                                if (ds != null && ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
                                {
                                    // Only the first matching row is used; its WorkOrderID loads
                                    // the full order.
                                    m_oWorkOrder = m_oBDA.GetWorkOrderByOrderID(Convert.ToInt32(ds.Tables[0].Rows[0]["WorkOrderID"]));
                                    if (m_oWorkOrder != null)
                                    {
                                        if (m_oWorkOrder.IsReturn)
                                        {
                                            // The line item image is fetched only when the order
                                            // has none, at the configured resolution.
                                            if (string.IsNullOrEmpty(m_oWorkOrder.LineItemImage))
                                            {
                                                m_oWorkOrder.LineItemImage =
                                                    m_oBDA.GetImageForWorkOrder(m_oWorkOrder.LineItemID,
                                                                                m_oBDA.SchedulerConfiguration.
                                                                                    ResolutionWidth,
                                                                                m_oBDA.SchedulerConfiguration.
                                                                                    ResolutionHeight);
                                            }

                                            // A DBNull ReturnedUnitID leaves m_oReturnData null; a
                                            // lookup that returns null falls back to an empty
                                            // ReturnedUnit.
                                            if (ds.Tables[0].Rows[0]["ReturnedUnitID"] != DBNull.Value)
                                            {
                                                m_oReturnData =
                                                    m_oBDA.GetReturnedUnitInfo(
                                                        Convert.ToInt32(ds.Tables[0].Rows[0]["ReturnedUnitID"])) ??
                                                    new ReturnedUnit();
                                            }

                                            ctlReturnDetails.Enabled = true;
                                            ctlReturnDetails.SetData(m_oWorkOrder, m_oReturnData);

                                            // The menu holds one item more than the dictionary
                                            // when a "Current" placeholder is still left at index
                                            // 0; removing it keeps at most one placeholder.
                                            if (m_dctUndo.Count < mnuUndo.Items.Count)
                                            {
                                                mnuUndo.Items.RemoveAt(0);
                                            }

                                            // Placeholder for the pending scan; choosing it from
                                            // the menu discards the scan, since its text has no
                                            // dictionary entry.
                                            mnuUndo.Items.Insert(0,
                                                                 new ToolStripMenuItem("Current (" +
                                                                                       m_oWorkOrder.WorkOrderNumber +
                                                                                       ")"));

                                            // From here on the enabled Commit button marks this
                                            // scan as pending.
                                            btnCommit.Enabled = true;

                                            m_sInput = string.Empty;
                                            ctlScanStatus.UpdateInputLabel(m_sInput);

                                            ctlScanStatus.UpdateFormStatusLabel("Waiting to commit work order...");
                                            ctlScanStatus.UpdateScanStatusLabel("Work order " +
                                                                                m_oWorkOrder.WorkOrderNumber +
                                                                                " scanned");

                                            ctlScanStatus.UpdateFormStatusPanelColor(Color.White);
                                            ctlScanStatus.UpdateScanStatusPanelColor(Color.White);

                                            ctlReturnDetails.Focus();
                                        }
                                        else
                                        {
                                            SetError("Work order " + m_oWorkOrder.WorkOrderNumber +
                                                     " is not a valid return unit.");
                                        }
                                    }
                                    else
                                    {
                                        SetError("Work order " + m_sInput + " could not be found.");
                                    }
                                }
                                else
                                {
                                    SetError("Work order " + m_sInput + " could not be found.");
                                }
                            }
                        }
                        else
                        {
                            ZALDETIABox.Show("Please enter a work order to scan for.", "Scan Receive Returns", MessageBoxButtons.OK);

                            ctlScanStatus.Focus();
                        }
                    }
                    else
                    {
                        ZALDETIABox.Show("You must commit or undo the current scan before scanning a new item.",
                                     "Scan Receive Returns", MessageBoxButtons.OK);
                    }
                }
                catch (Exception exc)
                {
                    // Any exception during lookup is shown as a scan error with its message.
                    SetError("An error has occurred: " + exc.Message);
                }
                finally
                {
                    Cursor = Cursors.Default;
                }
            }
            else
            {
                // Control characters are dropped except backspace (8), which removes the last
                // character when there is one.
                if (Char.IsControl(e.KeyChar))
                {
                    if (e.KeyChar == (char)8 && m_sInput.Length > 0)
                    {
                        m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                    }
                }
                else
                {
                    m_sInput += e.KeyChar.ToString();
                }
                ctlScanStatus.UpdateScanStatusLabel("Reading input...");
            }
        }

        /// <summary>
        /// Shows a failed scan in red and clears the input; it does not touch btnCommit, so the
        /// form stays in whichever scan state it was in.
        /// </summary>
        private void SetError(string Message)
        {
            m_sInput = string.Empty;
            ctlScanStatus.UpdateScanStatusLabel(Message);

            ctlScanStatus.UpdateScanStatusPanelColor(Color.Red);
            ctlScanStatus.UpdateFormStatusPanelColor(Color.Red);

            ctlScanStatus.UpdateInputLabel(string.Empty);
            ctlReturnDetails.SetError();

            // The warning sound plays only when ErrorBeep is configured.
            if (m_oBDA.SchedulerConfiguration.ErrorBeep) Scanning.MessageBeep(SchedulerNET.Properties.Resources.Warning);
        }

        /// <summary>
        /// The details control owns the field rules; on failure its message is shown and the caller
        /// saves nothing.
        /// </summary>
        private bool ValidateData()
        {
            string sMessage;
            if (!ctlReturnDetails.ValidateData(out sMessage))
            {
                ZALDETIABox.Show(sMessage, "Data Validation");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Saves the pending return and records an undo snapshot. The snapshot has to be taken
        /// before UpdateReturnUnit and the saves change the unit and the order's location.
        /// </summary>
        private void CommitReturn()
        {
            m_oReturnData = m_oReturnData ?? new ReturnedUnit();
            ScanReceiveReturnsUndoData oUndoData = new ScanReceiveReturnsUndoData();
            // Only an already stored unit (ID above zero) is cloned; a null OriginalReturnedUnit
            // later tells UndoScan to delete the unit instead of restoring it.
            if (m_oReturnData.ReturnedUnitID > 0) oUndoData.OriginalReturnedUnit = m_oReturnData.Clone();

            // Location before the move, which UndoScan restores.
            oUndoData.OriginalLocation = m_oWorkOrder.Location;
            oUndoData.WorkOrderID = m_oWorkOrder.WorkOrderID;
            oUndoData.WorkOrderNumber = m_oWorkOrder.WorkOrderNumber;
            
            m_oReturnData.LineItemID = m_oWorkOrder.LineItemID;

            string sLocationCode;
            // The details control writes its edited values into the unit and returns the location
            // code the order is moved to.
            ctlReturnDetails.UpdateReturnUnit(m_oReturnData, out sLocationCode);

            m_oBDA.SaveReturnedUnitInfo(m_oReturnData, ReturnedUnitSaveAction.WorkOrder);
            // Runs after the save so the order is linked to the ID the save leaves on the unit;
            // that same ID is stored in the undo record below.
            m_oBDA.UpdateWorkOrderReturnedUnit(m_oWorkOrder.WorkOrderID, m_oReturnData.ReturnedUnitID);
            m_oBDA.UpdateAllLocation(m_oWorkOrder.WorkOrderNumber,
                                     (byte)WODestinationsEnum.WhereIAm,
                                     sLocationCode, String.Empty);

            if (m_oBDA.SchedulerConfiguration.ErrorBeep) Scanning.MessageBeep(SchedulerNET.Properties.Resources.Ok);

            oUndoData.ReturnedUnitID = m_oReturnData.ReturnedUnitID;

            // Index 0 is the "Current" placeholder inserted when this order was scanned.
            mnuUndo.Items.RemoveAt(0);
            // Committing the same order again replaces both its dictionary entry and its menu
            // item, so only the newest snapshot can be undone.
            if (m_dctUndo.ContainsKey(oUndoData.WorkOrderNumber))
            {
                m_dctUndo.Remove(oUndoData.WorkOrderNumber);
            }
            
            m_dctUndo.Add(oUndoData.WorkOrderNumber, oUndoData);
            
            if (mnuUndo.Items.ContainsKey(oUndoData.WorkOrderNumber))
            {
                mnuUndo.Items.RemoveByKey(oUndoData.WorkOrderNumber);
            }
            
            // The item's name is the work order number, which ContainsKey and RemoveByKey above
            // rely on; new items go to the end, so index 0 holds the oldest.
            mnuUndo.Items.Add(new ToolStripMenuItem(oUndoData.WorkOrderNumber, null, null, oUndoData.WorkOrderNumber));

            // Trims to UNDO_LIMIT: with 10 entries stored, an 11th distinct order makes the count
            // 11, and the oldest, at index 0, is dropped from both collections.
            if (m_dctUndo.Count > UNDO_LIMIT && m_dctUndo.ContainsKey(mnuUndo.Items[0].Text))
            {
                m_dctUndo.Remove(mnuUndo.Items[0].Text);
                mnuUndo.Items.RemoveAt(0);
            }
            
            InitializeNewScan();
        }

        private void btnCommit_Click(object sender, EventArgs e)
        {
            // A validation failure leaves the scan pending, so the user can correct the details
            // and commit again.
            if (ValidateData()) CommitReturn();
        }

        private void FormScanReceiveReturns_Load(object sender, EventArgs e)
        {
            InitializeNewScan();
        }

        private void btnUndo_Click(object sender, EventArgs e)
        {
            // Opens the undo menu at the button's top-left corner; the choice is handled in
            // mnuUndo_ItemClicked.
            mnuUndo.Show(btnUndo, new Point(0,0));
        }

        /// <summary>
        /// Reverses a commit from its snapshot. A prior unit is saved back and relinked to the
        /// order; otherwise the unit the commit created is deleted and the order's link set to 0.
        /// In both cases the order is moved back to its recorded location.
        /// </summary>
        private void UndoScan(ScanReceiveReturnsUndoData UndoData)
        {
            if (UndoData.OriginalReturnedUnit != null)
            {
                m_oBDA.SaveReturnedUnitInfo(UndoData.OriginalReturnedUnit, ReturnedUnitSaveAction.WorkOrder);
                m_oBDA.UpdateWorkOrderReturnedUnit(UndoData.WorkOrderID, UndoData.ReturnedUnitID);
            }
            else
            {
                m_oBDA.DeleteReturnedUnitInfo(UndoData.ReturnedUnitID);
                m_oBDA.UpdateWorkOrderReturnedUnit(UndoData.WorkOrderID, 0);
            }

            m_oBDA.UpdateAllLocation(UndoData.WorkOrderNumber,
                                     (byte)WODestinationsEnum.WhereIAm,
                                     UndoData.OriginalLocation, String.Empty);
        }

        private void mnuUndo_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Placeholder items have no dictionary entry, so clicking one only removes it; both
            // paths then reset the screen, discarding any pending scan.
            if (m_dctUndo.ContainsKey(e.ClickedItem.Text))
            {
                UndoScan(m_dctUndo[e.ClickedItem.Text]);
                m_dctUndo.Remove(e.ClickedItem.Text);
            }
            mnuUndo.Items.Remove(e.ClickedItem);
            InitializeNewScan();


            ZALDETIABox.Show(e.ClickedItem.Text + " has been undone.", "Undo Receive Returns", MessageBoxButtons.OK);
        }

        private void mnuUndo_ItemAdded(object sender, ToolStripItemEventArgs e)
        {
            // The Undo button is enabled only while the menu has items; the removal handler
            // repeats the same check.
            btnUndo.Enabled = mnuUndo.Items.Count > 0;
        }

        private void mnuUndo_ItemRemoved(object sender, ToolStripItemEventArgs e)
        {
            btnUndo.Enabled = mnuUndo.Items.Count > 0;
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the designer components, which include the undo menu created on the
            // components container.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: scan status on top, details filling the middle, buttons along the
        /// bottom. Close returns DialogResult.OK and is also the CancelButton, so Escape closes the
        /// form.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormScanReceiveReturns));
            pnlBottom = new Panel();
            btnCommit = new Button();
            btnUndo = new Button();
            btnClose = new Button();
            hpHelpProvider = new HelpProvider();
            ctlReturnDetails = new ReturnDetails();
            ctlScanStatus = new ScanStatusControl();
            mnuUndo = new ContextMenuStrip(components);
            pnlBottom.SuspendLayout();
            SuspendLayout();
            // 
            // pnlBottom
            // 
            pnlBottom.Controls.Add(btnCommit);
            pnlBottom.Controls.Add(btnUndo);
            pnlBottom.Controls.Add(btnClose);
            pnlBottom.Dock = DockStyle.Bottom;
            pnlBottom.Location = new Point(0, 418);
            pnlBottom.Name = "pnlBottom";
            pnlBottom.Size = new Size(659, 36);
            pnlBottom.TabIndex = 2;
            // 
            // btnCommit
            // 
            btnCommit.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCommit.Location = new Point(410, 6);
            btnCommit.Name = "btnCommit";
            btnCommit.Size = new Size(75, 23);
            btnCommit.TabIndex = 0;
            btnCommit.Text = "Commit";
            btnCommit.UseVisualStyleBackColor = true;
            btnCommit.Click += new EventHandler(btnCommit_Click);
            // 
            // btnUndo
            // 
            btnUndo.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnUndo.Location = new Point(491, 6);
            btnUndo.Name = "btnUndo";
            btnUndo.Size = new Size(75, 23);
            btnUndo.TabIndex = 1;
            btnUndo.Text = "Undo";
            btnUndo.UseVisualStyleBackColor = true;
            btnUndo.Click += new EventHandler(btnUndo_Click);
            // 
            // btnClose
            // 
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.DialogResult = DialogResult.OK;
            btnClose.Location = new Point(572, 6);
            btnClose.Name = "btnClose";
            btnClose.Size = new Size(75, 23);
            btnClose.TabIndex = 2;
            btnClose.Text = "Close";
            btnClose.UseVisualStyleBackColor = true;
            // 
            // ctlReturnDetails
            // 
            ctlReturnDetails.BackColor = SystemColors.Window;
            ctlReturnDetails.Dock = DockStyle.Fill;
            ctlReturnDetails.Location = new Point(0, 83);
            ctlReturnDetails.Name = "ctlReturnDetails";
            ctlReturnDetails.Size = new Size(659, 335);
            ctlReturnDetails.TabIndex = 1;
            // 
            // ctlScanStatus
            // 
            ctlScanStatus.Dock = DockStyle.Top;
            ctlScanStatus.InputBoxLeft = 53;
            ctlScanStatus.Location = new Point(0, 0);
            ctlScanStatus.Name = "ctlScanStatus";
            ctlScanStatus.Size = new Size(659, 83);
            ctlScanStatus.StatusInputLabelLeft = 8;
            ctlScanStatus.TabIndex = 0;
            ctlScanStatus.KeyPressEvent += new KeyPressEventHandler(ctlScanStatus_KeyPress);
            ctlScanStatus.KeyPress += new KeyPressEventHandler(ctlScanStatus_KeyPress);
            // 
            // mnuUndo
            // 
            mnuUndo.Name = "mnuUndo";
            mnuUndo.Size = new Size(61, 4);
            mnuUndo.ItemAdded += new ToolStripItemEventHandler(mnuUndo_ItemAdded);
            mnuUndo.ItemClicked += new ToolStripItemClickedEventHandler(mnuUndo_ItemClicked);
            mnuUndo.ItemRemoved += new ToolStripItemEventHandler(mnuUndo_ItemRemoved);
            // 
            // FormScanReceiveReturns
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            CancelButton = btnClose;
            ClientSize = new Size(659, 454);
            Controls.Add(ctlReturnDetails);
            Controls.Add(ctlScanStatus);
            Controls.Add(pnlBottom);
            HelpButton = true;
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "FormScanReceiveReturns";
            hpHelpProvider.SetShowHelp(this, true);
            StartPosition = FormStartPosition.CenterParent;
            Text = "Scan Receive Returns";
            Load += new EventHandler(FormScanReceiveReturns_Load);
            pnlBottom.ResumeLayout(false);
            ResumeLayout(false);
        }
    }

    /// <summary>
    /// Snapshot of a work order's state before a commit, holding enough for UndoScan to reverse it.
    /// </summary>
    public class ScanReceiveReturnsUndoData
    {
        public string WorkOrderNumber { get; set; }

        public int WorkOrderID { get; set; }
        /// <summary>
        /// ID of the unit after the commit; on undo it is deleted when there was no original unit,
        /// or relinked otherwise.
        /// </summary>
        public int ReturnedUnitID { get; set; }

        /// <summary>
        /// Copy of the stored unit taken before the commit, or null when the commit created a new
        /// unit.
        /// </summary>
        public ReturnedUnit OriginalReturnedUnit { get; set; }
        public string OriginalLocation { get; set; }
    }
}
