/*
 * Runs the rework scanning screen: the user picks whether a scan is a work order number, an
 * assembly sequence number or a part sequence number, and OnKeyEnter routes the input to
 * LoadWorkOrder, LoadAssembly or LoadPart. A successful load fills the assembly checklist (kept
 * index-for-index with m_oAssemblyList), the assembly sequence control, the parts grid with its
 * Reuse Part checkboxes, and the image. Rework then checks the comment and selection, writes part
 * reuse flags, and reworks either the whole work order or the checked assemblies, followed by
 * location, rush, back order and manufacturing status updates. The m_HasBeenReworked flag marks a
 * loaded scan that has not been reworked yet, and the rescan, option-change and closing prompts
 * all read it. Initialize must run before any scan, because it sets up the data access objects and
 * fills the combo boxes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.Properties;
using ZALDETIA.TrackingShared;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// Form used to rework work orders
    /// </summary>
    public class FormReworkOrder : FormScanBase
    {
        #region Class level variables
        /// <summary>
        /// Set from the BaseDataAccess passed to Initialize; rework, lookup, image, preference and
        /// location calls all go through it.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Created in Initialize from the FENMEROConnectionString of m_oDataAccess; used for the
        /// work order, assembly and sequence lookups made while loading a scan.
        /// </summary>
        private TrackingDataAccess m_oTrackingDataAccess;
        private SchedulerConfiguration m_oConfig;
        private clsApplicationObject m_oClsAppObj;
        /// <summary>
        /// The work order being reworked; it is set by LoadWorkOrder, and by LoadAssemblyHelper
        /// from the scanned sequence's WorkOrderID.
        /// </summary>
        private WorkOrder m_oWorkOrder;
        /// <summary>
        /// Holds one assembly per checklist item, in the same order, because GetSelectedAssemblies
        /// and chklstAssemblies_SelectedIndexChanged index it with checklist indexes.
        /// </summary>
        private List<Assembly> m_oAssemblyList;
        /// <summary>
        /// The assembly whose sequences the control shows; LoadWorkOrder leaves it on the first
        /// assembly, and selecting a checklist item replaces it.
        /// </summary>
        private Assembly m_oAssembly;
        /// <summary>
        /// The assembly instance found by an assembly or part scan; ClearInfo does not reset it,
        /// and Rework falls back to its WorkOrderID when m_oWorkOrder is null.
        /// </summary>
        private ZALDETIA.TrackingShared.AssemblySequence m_oAssemblySequence;
        private string m_sWorkOrderNumber;
        /// <summary>
        /// Set to true only while SetPreviousRadioButton restores the old option, so the re-raised
        /// CheckedChanged skips both the prompt and the clear.
        /// </summary>
        private bool m_IgnoreMessage = false;
        /// <summary>
        /// Starts true so that nothing prompts before the first scan; a successful load sets it to
        /// false, and a rework, clear or failed load sets it back to true.
        /// </summary>
        private bool m_HasBeenReworked = true;
        /// <summary>
        /// Part sequence IDs that are not to be reused; only LoadAssemblySequenceParts and the grid
        /// edit handlers maintain it, while Rework reads the control's PartSequencesNoReuse set
        /// instead.
        /// </summary>
        private HashSet<int> m_oPartSequenceNoReuse;
        /// <summary>
        /// The Reuse Part value captured in CellBeginEdit, so CellEndEdit can tell whether the edit
        /// really changed it.
        /// </summary>
        private bool m_bReuseValueBeforeEdit;
        /// <summary>
        /// While true, chkSelectAllAssemblies_CheckedChanged returns at once, so code can set the
        /// Select all box without checking or unchecking every assembly.
        /// </summary>
        private bool suppress_chkSelectAllAssemblies_CheckedChanged = false;
        /// <summary>
        /// Name of the last scanning option the user confirmed; SetPreviousRadioButton compares it
        /// with the radio button names.
        /// </summary>
        private string previousRadioButton;
        /// <summary>
        /// Assembly sequence ID whose parts the grid holds; LoadPartFromAssemblySequenceSelection
        /// skips the reload when the selected ID matches it.
        /// </summary>
        private int lastLoadedAssemblySequenceID;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grpScanOption;
        private System.Windows.Forms.RadioButton optWorkOrder;
        private System.Windows.Forms.RadioButton optAssembly;
        private System.Windows.Forms.GroupBox grpAssemblies;
        private System.Windows.Forms.CheckedListBox chklstAssemblies;
        private System.Windows.Forms.ComboBox cboCodes;
        private System.Windows.Forms.Label lblCode;
        private System.Windows.Forms.TextBox txtComment;
        private System.Windows.Forms.Label lblComment;
        private System.Windows.Forms.TextBox txtCause;
        private System.Windows.Forms.Label lblCause;
        private System.Windows.Forms.ComboBox cboEmployee;
        private System.Windows.Forms.Label lblEmployee;
        private System.Windows.Forms.Button btnRework;
        private System.Windows.Forms.CheckBox chkIncludeChildren;
        private System.Windows.Forms.CheckBox chkRushWorkOrder;
        private System.Windows.Forms.ComboBox cboReason;
        private System.Windows.Forms.TextBox txtReasonComment;
        private System.Windows.Forms.Label lblReason;
        private System.Windows.Forms.Label lblReasonComment;
        private System.Windows.Forms.CheckBox chkBackorder;
        private System.Windows.Forms.Label lblLocation;
        private System.Windows.Forms.ComboBox cboLocations;
        private System.Windows.Forms.Button btnBrowseReworkCodes;
        private System.Windows.Forms.Button btnBrowseBackorderCodes;
        private System.Windows.Forms.DataGridView dgvAssemblySequenceParts;
        private System.Windows.Forms.DataGridViewCheckBoxColumn ReusePart;
        private System.Windows.Forms.DataGridViewTextBoxColumn PartNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn PartSequenceNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn PartDescription;
        private System.Windows.Forms.RadioButton optPart;
        private System.Windows.Forms.CheckBox chkReworkParentAssm;
        private System.Windows.Forms.PictureBox pctImage;
        private WorkOrderAssemblySeqControl ctlWOAssemblySeq;
        private System.Windows.Forms.GroupBox gbParts;
        private System.Windows.Forms.CheckBox chkSelectAllAssemblies;

        #endregion

        #region Constructor
        /// <summary>
        /// default constuctor (for designer)
        /// </summary>
        public FormReworkOrder()
        {
            // The designer code must run first, because the lines below use ctlWOAssemblySeq and
            // the grid columns that it creates.
            InitializeComponent();
            // Clicking a row in the assembly sequence control reloads the parts grid and image for
            // that sequence; Dispose removes this handler.
            this.ctlWOAssemblySeq.AssemblySequenceClicked += new AssemblySequenceClickedEventHandler(this.ctlWOAssemblySeq_AssemblySequenceClicked);
            // Every column except the Reuse Part checkbox becomes read-only, so part number,
            // sequence and description cannot be edited in the grid.
            foreach (DataGridViewColumn column in this.dgvAssemblySequenceParts.Columns)
            {
                if (column.Name != "ReusePart")
                {
                    column.ReadOnly = true;
                }
            }

            // Matches the designer, which starts with optWorkOrder checked, so a cancelled first
            // option change can return to it.
            previousRadioButton = optWorkOrder.Name;
            lastLoadedAssemblySequenceID = 0;
        }

        #endregion

        #region Protected methods
        /// <summary>
        /// To be overriden by child classes, this is the code that gets executed when the user hits
        /// the 'enter' key.
        /// </summary>
        /// <param name="input">Raw input that should be validated into a message</param>
        protected override void OnKeyEnter(string input)
        {
            // Input reaches here when Enter is pressed; empty input is ignored, and otherwise the
            // user may be asked to confirm dropping an unreworked scan before the selected option
            // decides how the input is parsed.
            DialogResult result = DialogResult.No;
            if (string.IsNullOrEmpty(input))
            {
                return;
            }
            // AskNewScan returns Yes without prompting unless a scan with assemblies is loaded and
            // not yet reworked; with No, nothing is loaded, but the block below still refreshes
            // the previous assembly.
            result = this.AskNewScan();
            if (result == DialogResult.Yes)
            {
                try
                {
                    // Reset so the parts grid is always reloaded for the new scan, unless the load
                    // itself fills it, as LoadPart does.
                    lastLoadedAssemblySequenceID = 0;
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    if (this.optWorkOrder.Checked)
                    {
                        LoadWorkOrder(input);
                    }
                    else if (this.optAssembly.Checked)
                    {
                        int assemblySequenceNumber;
                        // Assembly and part sequence numbers must parse as integers after
                        // trimming; for example "12A" goes to SequenceNotFound and clears the
                        // form.
                        if (int.TryParse(input.Trim(), out assemblySequenceNumber))
                        {
                            LoadAssembly(assemblySequenceNumber);
                        }
                        else
                        {
                            SequenceNotFound(input);
                        }
                    }
                    else if (this.optPart.Checked)
                    {
                        int partSequenceNumber;
                        if (int.TryParse(input.Trim(), out partSequenceNumber))
                        {
                            LoadPart(partSequenceNumber);
                        }
                        else
                        {
                            SequenceNotFound(input);
                        }
                    }
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }

            // A failed load goes through ClearInfo, which sets m_oAssembly to null, so this
            // refresh only runs after a load that kept an assembly.
            if (m_oAssembly != null)
            {
                ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);

                if (this.optPart.Checked)
                {
                    // In part mode the control selects the scanned part's assembly sequence, so
                    // the selection check below finds the grid LoadPart just filled.
                    ctlWOAssemblySeq.SetSelectedRow(m_oAssemblySequence.AssemblySequenceID);
                }

                // After LoadPart, lastLoadedAssemblySequenceID already equals the selected
                // sequence, so this call does not rebuild the grid and the scanned part keeps its
                // unchecked reuse box.
                LoadPartFromAssemblySequenceSelection();

                // This runs even when the grid was not reloaded above, so rejected assemblies
                // always leave rework disabled.
                if (ctlWOAssemblySeq.IsSelectedAssemblyAReject())
                {
                    btnRework.Enabled = false;
                    EnableAssemblySequencePartsRows(false);
                }
                else
                {
                    btnRework.Enabled = true;
                    EnableAssemblySequencePartsRows(true);
                }
            }
        }

        /// <summary>
        /// Restyles every grid row: enabled rows become editable and get a white background, or
        /// DodgerBlue for special order parts; disabled rows become read-only and gray. Each row's
        /// Tag must hold a ReworkPartInfo, as LoadAssemblySequenceParts sets it.
        /// </summary>
        private void EnableAssemblySequencePartsRows(bool bEnable)
        {
            foreach (DataGridViewRow dataGridViewRow in dgvAssemblySequenceParts.Rows)
            {
                if (bEnable)
                {
                    DataGridViewCellStyle dataGridViewCellStyleEnabled = new DataGridViewCellStyle();
                    // The row's DefaultCellStyle is replaced here, so the special order color set
                    // during loading has to be applied again.
                    dataGridViewCellStyleEnabled.BackColor = ((ReworkPartInfo)dataGridViewRow.Tag).SpecialOrder ? Color.DodgerBlue : Color.White;
                    dataGridViewCellStyleEnabled.ForeColor = Color.Black;

                    dataGridViewRow.DefaultCellStyle = dataGridViewCellStyleEnabled;
                    dataGridViewRow.ReadOnly = false;
                }
                else
                {
                    DataGridViewCellStyle dataGridViewCellStyleEnabled = new DataGridViewCellStyle();
                    dataGridViewCellStyleEnabled.BackColor = Color.LightGray;
                    dataGridViewCellStyleEnabled.ForeColor = Color.DarkGray;

                    dataGridViewRow.DefaultCellStyle = dataGridViewCellStyleEnabled;
                    dataGridViewRow.ReadOnly = true;
                }
            }
        }

        /// <summary>
        /// Loads the parts and image of the assembly sequence selected in the assembly sequence control
        /// </summary>
        private void LoadPartFromAssemblySequenceSelection()
        {
            try
            {
                // Works only when the selected assembly instance differs from the one already in
                // the grid; for example, clicking the same row twice reloads the parts only on the
                // first click.
                int assemblySequenceID = ctlWOAssemblySeq.GetSelectedAssemblyInstanceID();
                if (this.lastLoadedAssemblySequenceID != assemblySequenceID)
                {
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                    // Passes 0 as the no-reuse sequence number, so no part row is preselected, and
                    // in part mode every reuse box starts unchecked.
                    this.LoadAssemblySequenceParts(assemblySequenceID, 0);

                    var currentSequenceNumber = ctlWOAssemblySeq.GetSelectedAssemblyInstanceNumber();
                    // The image lookup needs the line item, so the selected sequence number is
                    // turned into a scheduling AssemblySequence first.
                    var selectedAssSeq = m_oDataAccess.GetAssemblySequenceBySequenceNumber(currentSequenceNumber);

                    // Update picture
                    UpdateImage(selectedAssSeq);

                    // Enable/disable rework button and dgvPart based on rejected part status
                    if (ctlWOAssemblySeq.IsSelectedAssemblyAReject())
                    {
                        btnRework.Enabled = false;
                        EnableAssemblySequencePartsRows(false);
                    }
                    else
                    {
                        btnRework.Enabled = true;
                        EnableAssemblySequencePartsRows(true);
                    }
                }
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// To be overriden by child classes, this is the code that gets executed if the user presses
        /// the 'clear' button.
        /// </summary>
        protected override void OnClearClick()
        {
            // ClearInfo keeps the comment and cause text, so the Clear button also empties those
            // boxes and resets the code and employee choices to their first entries.
            ClearInfo();
            this.txtCause.Clear();
            this.txtComment.Clear();
            cboCodes.SelectedIndex = 0;
            cboEmployee.SelectedIndex = 0;
            // Marks nothing as pending, so closing or scanning right after Clear does not prompt.
            m_HasBeenReworked = true;
        }
        /// <summary>
        /// To be overriden by child classes, this is the code that gets executed if the user attempts
        /// to close the form.
        /// </summary>
        /// <returns>
        /// Returns 'true' if the form can close, otherwise returns 'false'
        /// </returns>
        protected override bool OnFormClosing()
        {
            // CanClose may run Rework, so the form can close only after a successful rework or
            // after the user declines it.
            return CanClose();
        }
        /// <summary>
        /// To be overriden by child classes, this is the code that gets executed when the form is activated
        /// </summary>
        protected override void OnFormActivated()
        {
            ResetLabels();
        }
        #endregion

        #region Public methods
        public void Initialize(SchedulerConfiguration oConfig, clsApplicationObject AppObject, BaseDataAccess poDA, int sequenceNumber, string workOrderNumber)
        {
            // Same as the full overload with no part sequence number to preload.
            Initialize(oConfig, AppObject, poDA, sequenceNumber, workOrderNumber, 0);
        }

        /// <summary>
        ///  Overloaded method for Intializing the class
        /// </summary>
        /// <param name="AppObject"></param>
        public void Initialize(SchedulerConfiguration oConfig, clsApplicationObject AppObject, BaseDataAccess poDA)
        {
            // Opens the form empty, with no assembly, work order or part preloaded.
            Initialize(oConfig, AppObject, poDA, 0, string.Empty, 0);
        }


        public void Initialize(SchedulerConfiguration oConfig, clsApplicationObject AppObject, BaseDataAccess poDA, int sequenceNumber, string workOrderNumber, int partSequenceNumber)
        {
            m_oClsAppObj = AppObject;
            m_oConfig = oConfig;
            // Created here, so Initialize must run before the parts grid is loaded or edited.
            m_oPartSequenceNoReuse = new HashSet<int>();

            if (poDA != null)
            {
                m_oDataAccess = poDA;
            }
            // creating tracking data asscess var
            m_oTrackingDataAccess = new TrackingDataAccess(m_oDataAccess.FENMEROConnectionString, m_oConfig.ResolutionHeight, m_oConfig.ResolutionWidth, m_oConfig.CommandTimeOut, AppObject.User, m_oConfig.DealerSystem);
            // Populate rework codes combo box
            LoadAllCodes();

            LoadAllEmployees();

            int selectedAssemblyInstanceNumber = 0;
            // Prepares the sequence control before any scan; each successful load initializes it
            // again with the scanned line item and work order.
            ctlWOAssemblySeq.Initialize(m_oClsAppObj, System.Guid.Empty, m_oDataAccess, m_oConfig, selectedAssemblyInstanceNumber);
            UpdateGroupBoxText();

            // The three preloads run in this order (assembly sequence, work order, part), and each
            // one replaces the state of the one before.
            if (sequenceNumber > 0)
            {
                // Checking the option first raises its CheckedChanged handler, which clears the
                // form before the load instead of after it; the same handler choice also sets how
                // LoadAssemblySequenceParts fills the reuse boxes.
                optAssembly.Checked = true;
                if (this.LoadAssembly(sequenceNumber))
                {
                    if (m_oAssembly != null)
                    {
                        ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);
                    }
                }
            }

            // The work order number is trimmed before the length test, so a null argument is not
            // accepted; callers with no work order pass string.Empty, as the shorter overloads do.
            if(workOrderNumber.Trim().Length > 0)
            {
                optWorkOrder.Checked = true;

                if (this.LoadWorkOrder(workOrderNumber))
                {
                    if (m_oAssembly != null)
                    {
                        ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);
                    }
                }
            }

            // A part preload must come after the option is set to Part, because
            // LoadAssemblySequenceParts only unchecks the scanned part's reuse box in part mode.
            if (partSequenceNumber > 0)
            {
                optPart.Checked = true;

                if (this.LoadPart(partSequenceNumber))
                {
                    if (m_oAssembly != null)
                    {
                        ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);
                    }
                }
            }


            // Initialize preferences
            LoadPreferences();
            // Runs after LoadPreferences, so the preference it saves back is the value just
            // loaded; setting that checkbox can itself raise chkReworkParentAssm_CheckedChanged
            // and reload an assembly that was preloaded above.
            this.UpdateReworkParentAssmEnabled();

            // Set the alternate row color per the color code
            dgvAssemblySequenceParts.AlternatingRowsDefaultCellStyle.BackColor = m_oConfig.AlternateRowColor;
            // Puts focus on the form itself to allow tabbing between controls
            this.Focus();

            LoadReasons();
            LoadLocations();


            // Attached only at the end, so the preloads above fill the checklist without queuing
            // Select all updates.
            chklstAssemblies.ItemCheck += chklstAssemblies_ItemCheck;
        }

        #endregion

        #region Private methods
        /// <summary>
        /// Checks to see if the current form can close. Called when form is closing
        /// </summary>
        private bool CanClose()
        {
            // A pending rework gives three choices: Yes runs Rework and keeps the form open if
            // Rework rejects the input, No closes without reworking, and Cancel keeps the form
            // open; No is the default button.
            DialogResult response;
            bool blnClose = true;

            if (!m_HasBeenReworked)
            {
                response = MessageBox.Show("The current assemblie(s) have not been reworked. Would you like to rework them before continuing?", "Rework", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2);
                if (response == DialogResult.Yes)
                {
                    if (!Rework())
                    {
                        blnClose = false;
                    }
                }
                else if (response == DialogResult.Cancel)
                {
                    blnClose = false;
                }
            }

            return blnClose;
        }

        /// <summary>
        /// Loads the reworkcodes from the database
        /// </summary>
        private void LoadAllCodes()
        {
            // Items are ReworkCode objects, which Rework casts back from SelectedItem; the browse
            // button also matches them by their display text.
            List<ReworkCode> codeList = m_oDataAccess.GetAllReworkCodes();
            this.cboCodes.Items.Clear();
            foreach (ReworkCode code in codeList)
            {
                cboCodes.Items.Add(code);
            }
            this.cboCodes.EndUpdate();

            // The first code is selected only when codes exist and nothing is selected yet, so an
            // empty code list leaves the combo with no selection.
            if (codeList.Count > 0 && this.cboCodes.SelectedIndex == -1)
            {
                this.cboCodes.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Loads all the employees from the database
        /// </summary>
        private void LoadAllEmployees()
        {
            List<Employee> employeeList = m_oDataAccess.GetAllEmployees();
            // Bound as a data source, so SelectedValue gives the EmployeeID, which Rework casts to
            // int.
            this.cboEmployee.DataSource = employeeList;
            this.cboEmployee.DisplayMember = "Name";
            this.cboEmployee.ValueMember = "EmployeeID";
        }

        /// <summary>
        /// Updates the group box label with A new name
        /// </summary>
        private void UpdateGroupBoxText()
        {
            ctlWOAssemblySeq.UpdateGroupBoxText("Assembly sequences");
        }

        /// <summary>
        /// Updates the group box label with a new name
        /// </summary>
        /// <param name="WONumber">Work order number</param>
        /// <param name="strAssmName">Assembly name</param>
        private void UpdateGroupBoxText(string strAssmName, string WONumber)
        {
            // For example, assembly "Frame" on work order "1001" shows "Assembly sequences
            // Name: Frame     Work order: 1001".
            ctlWOAssemblySeq.UpdateGroupBoxText("Assembly sequences     Name: " + strAssmName + "     Work order: " + WONumber);
        }
        private void ResetLabels()
        {
            string labelMessage;
            // Assembly mode falls through to the last branch, and so does any state where neither
            // other option is checked.
            if (this.optWorkOrder.Checked)
            {
                labelMessage = "work order...";
            }
            else if (this.optPart.Checked)
            {
                labelMessage = "part...";
            }
            else
            {
                labelMessage = "assembly sequence...";
            }
            UpdateScanStatus("Ready to scan " + labelMessage, Color.LightGreen);
        }

        /// <summary>
        /// Ask user for permission to scan a new sequence
        /// Used to prevent accidental clears
        /// </summary>
        /// <returns></returns>
        private DialogResult AskNewScan()
        {
            // All three conditions must hold: an unreworked scan, at least one assembly in the
            // checklist, and no option restore in progress; any other state counts as Yes without
            // prompting.
            if (!m_HasBeenReworked & chklstAssemblies.Items.Count > 0 & !m_IgnoreMessage)
            {
                return MessageBox.Show("You have not reworked work order " + m_sWorkOrderNumber + "\nWould you like to continue scanning?", "Rework Work Order", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            }
            return DialogResult.Yes;
        }

        /// <summary>
        /// Clears Assembly List and WO object and Assembly List, resets the assembly combo box, resets label
        /// </summary>
        private void ClearInfo()
        {
            // Resets the scan state and display but leaves m_HasBeenReworked, the comment, cause
            // and m_oAssemblySequence alone; callers set the flag themselves.
            chklstAssemblies.Items.Clear();
            // The suppress flag keeps unchecking Select all from running its loop over the
            // checklist items.
            suppress_chkSelectAllAssemblies_CheckedChanged = true;
            chkSelectAllAssemblies.Checked = false;
            suppress_chkSelectAllAssemblies_CheckedChanged = false;
            m_oAssembly = null;
            m_oAssemblyList = null;
            m_oWorkOrder = null;
            m_sWorkOrderNumber = "";
            ctlWOAssemblySeq.LoadAssemblySeq(0);
            this.UpdateGroupBoxText();
            ResetLabels();
            btnRework.Enabled = false;
            // An index of -1 leaves the back order reason empty until the user picks one again.
            cboReason.SelectedIndex = -1;
            txtReasonComment.Clear();
            this.chkBackorder.Checked = false;
            dgvAssemblySequenceParts.Rows.Clear();
            dgvAssemblySequenceParts.Refresh();
            pctImage.Image = null;
            pctImage.Refresh();
        }

        /// <summary>
        /// Returns true if any part is marked for reuse; parts not being reused are recorded
        /// </summary>
        /// <returns></returns>
        private bool CurrentPartAssemblyChecked()
        {
            // Returns true if at least one row has Reuse Part checked. As a side effect it adds
            // the PartSequenceID of every unchecked row to the control's PartSequencesNoReuse,
            // which UpdatePartSequenceReusePartBit reads later.
            bool bReturn = false;
            foreach (DataGridViewRow dataGridViewRow in dgvAssemblySequenceParts.Rows)
            {
                // Each row's Reuse Part value is a bool, because LoadAssemblySequenceParts sets
                // one on every row it adds.
                if ((bool)((DataGridViewCheckBoxCell)dataGridViewRow.Cells["ReusePart"]).Value)
                {
                    bReturn = true;
                    continue;
                }

                var partInfo = (ReworkPartInfo)dataGridViewRow.Tag;
                ctlWOAssemblySeq.PartSequencesNoReuse.Add(partInfo.PartSequenceID);
            }
            return bReturn;
        }

        /// <summary>
        /// Executes the rework routine
        /// </summary>
        /// <returns></returns>
        private bool Rework()
        {
            // Reads the inputs, checks for a comment and at least one checked assembly, then
            // reworks along one of three paths: the whole work order, the checked assemblies of a
            // work order, or the checked assemblies of an assembly or part scan. Returns false
            // only when those checks fail.
            int nReworkCode;
            string strComment = txtComment.Text;
            string strCause = this.txtCause.Text;
            bool bIncChildren = this.chkIncludeChildren.Checked;
            bool bReworkReusePartsSelected;
            // Runs before the checks below, so the control's no-reuse set already includes the
            // unchecked parts even when Rework returns false.
            bReworkReusePartsSelected = CurrentPartAssemblyChecked();
            int AuthorizingID;
            // The employee and rework code casts need a selection in both combo boxes.
            AuthorizingID = (int)cboEmployee.SelectedValue;

            nReworkCode = ((ReworkCode)cboCodes.SelectedItem).ID;
            if (txtComment.Text.Length == 0)
            {
                MessageBox.Show("A comment is required.", "Rework", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            // Counts checked items, not selected ones, so highlighting an assembly without
            // checking it is not enough.
            if (chklstAssemblies.CheckedItems.Count == 0)
            {
                MessageBox.Show("Please select at least one assembly.", "Rework", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            // Set before the database calls, so later prompts see the scan as reworked.
            m_HasBeenReworked = true;
            Cursor = Cursors.WaitCursor;

            bool bLoadNewAssemblyID = false;
            if (optWorkOrder.Checked)
            {
                // When every assembly on the work order is checked, the whole work order is
                // reworked in one call rather than assembly by assembly.
                if (chklstAssemblies.Items.Count == chklstAssemblies.CheckedItems.Count)
                {
                    // Reuse flags are written for every assembly on the work order, before the
                    // rework call that receives bReworkReusePartsSelected.
                    if (bReworkReusePartsSelected)
                    {
                        var lAssemblyIDs = new List<int>();

                        foreach (Assembly assy in m_oAssemblyList)
                            lAssemblyIDs.Add(assy.AssemblyID);

                        UpdatePartSequenceReusePartBit(lAssemblyIDs);
                    }

                    m_oDataAccess.ReworkWorkOrder(m_oWorkOrder.WorkOrderID,
                                                    nReworkCode,
                                                    strComment,
                                                    strCause,
                                                    bReworkReusePartsSelected,
                                                    AuthorizingID,
                                                    m_oClsAppObj.User.UserID,
                                                    m_oClsAppObj.User.MachineID,
                                                    this.chkBackorder.Checked);

                }
                else
                {
                    List<int> assemblyIdList = new List<int>();

                    // Fills assemblyIdList and returns the same IDs in a caret-separated form for
                    // ReworkAssemblies.
                    StringBuilder oAssemblyIdList = GetSelectedAssemblies(assemblyIdList);

                    if (bReworkReusePartsSelected)
                    {
                        UpdatePartSequenceReusePartBit(assemblyIdList);
                    }

                    m_oDataAccess.ReworkAssemblies(oAssemblyIdList.ToString(),
                                                    m_oWorkOrder.WorkOrderID,
                                                    nReworkCode,
                                                    strComment,
                                                    strCause,
                                                    bReworkReusePartsSelected,
                                                    AuthorizingID,
                                                    m_oClsAppObj.User.UserID,
                                                    m_oClsAppObj.User.MachineID,
                                                    this.chkBackorder.Checked);
                }
                
                // "--Not selected--" is the first item LoadLocations adds; any other choice moves
                // the whole work order, by number, to that manufacturing location.
                if(this.cboLocations.SelectedItem.ToString() != "--Not selected--")
                m_oDataAccess.UpdateAllLocation(this.m_sWorkOrderNumber,(byte)LocationType.Manufacturing,this.cboLocations.SelectedItem.ToString(),string.Empty);
                // In work order mode the control and grid are refreshed only when an assembly with
                // a positive ID is current.
                bLoadNewAssemblyID = m_oAssembly != null && m_oAssembly.AssemblyID > 0;
            }
            else
            {
                // Assembly and part scans always rework the checked assemblies individually, even
                // when all of them are checked.
                List<int> assemblyIdList = new List<int>();

                StringBuilder oAssemblyIdList = GetSelectedAssemblies(assemblyIdList);
                if (bReworkReusePartsSelected)
                {
                    UpdatePartSequenceReusePartBit(assemblyIdList);
                }

                m_oDataAccess.ReworkAssemblies(oAssemblyIdList.ToString(),
                                                m_oWorkOrder.WorkOrderID,
                                                nReworkCode,
                                                strComment,
                                                strCause,
                                                bReworkReusePartsSelected,
                                                AuthorizingID,
                                                m_oClsAppObj.User.UserID,
                                                m_oClsAppObj.User.MachineID,
                                                this.chkBackorder.Checked);

                //go through each assembly in the list and get the max last instance for the work order
                foreach (int iAssyId in assemblyIdList)
                {
                    // Keeps the highest instance number for this assembly on the work order; for
                    // example, instances 3, 7 and 5 give 7, and an empty result leaves 0, so no
                    // location update runs.
                    int iLastAssyInstance = 0;
                    //get the max last instance for the assembly
                    foreach (int i in m_oDataAccess.GetAssemblyInstanceNumbersForWorkOrderAndAssembly(m_oWorkOrder.WorkOrderID, iAssyId))
                    {
                        if (i > iLastAssyInstance)
                            iLastAssyInstance = i;
                    }
                    // Only the newest instance of each assembly gets the chosen location,
                    // identified by its instance number as text.
                    if (iLastAssyInstance > 0 && this.cboLocations.SelectedItem.ToString() != "--Not selected--")
                        m_oDataAccess.UpdateAllLocation(iLastAssyInstance.ToString(), (byte)LocationType.Assembly, this.cboLocations.SelectedItem.ToString(), string.Empty);
                }
                bLoadNewAssemblyID = true;
            }

            if (chkRushWorkOrder.Checked)
            {
                m_oDataAccess.RushWorkOrder(m_oWorkOrder.WorkOrderID, true);
            }

            // The refresh uses m_oAssembly; the parts grid reloads only if the selected sequence
            // differs from the one already shown.
            if (bLoadNewAssemblyID)
            {
                ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);
                LoadPartFromAssemblySequenceSelection();
            }

            Cursor = Cursors.Default;

            // The back order reason goes on the loaded work order, or on the scanned sequence's
            // work order when m_oWorkOrder is null.
            if (chkBackorder.Checked)
            {
                List<int> workOrders = new List<int>();
                if (m_oWorkOrder != null)
                    workOrders.Add(m_oWorkOrder.WorkOrderID);
                else
                    workOrders.Add(m_oAssemblySequence.WorkOrderID);
                // With no reason selected, SelectedValue is null and Convert.ToInt32 turns it into
                // 0.
                m_oDataAccess.AddBackOrderReasonToWorkOrders(workOrders, Convert.ToInt32(cboReason.SelectedValue), txtReasonComment.Text, 0);
            }

            // The work order's manufacturing status is recalculated after all the rework,
            // location, rush and back order calls above.
            if (m_oWorkOrder != null)
                m_oDataAccess.CalculateWOManufacturingStatus(m_oWorkOrder.WorkOrderID);
            else if(m_oAssemblySequence != null)
                m_oDataAccess.CalculateWOManufacturingStatus(m_oAssemblySequence.WorkOrderID);

            if (m_oConfig.ErrorBeep)
            {
                Scanning.MessageBeep(Resources.Ok);
            }

            return true;
        }


        /// <summary>
        /// Walks the checked indexes in order and looks up each assembly at the same index in
        /// m_oAssemblyList, so the list and checklist must stay aligned. Each ID is followed by a
        /// caret; for example, IDs 12 and 40 give "12^40^", and both IDs also go into the list
        /// passed in.
        /// </summary>
        private StringBuilder GetSelectedAssemblies(List<int> oSelectedAssemblyIDsList)
        {
            var oAssemblyIdList = new StringBuilder();
            foreach (int n in this.chklstAssemblies.CheckedIndices)
            {
                Assembly obj = this.m_oAssemblyList[n];
                oAssemblyIdList.Append(obj.AssemblyID.ToString());
                oAssemblyIdList.Append("^");
                oSelectedAssemblyIDsList.Add(obj.AssemblyID);
            }

            return oAssemblyIdList;
        }
        /// <summary>
        /// Updates the image for the given assembly sequence
        /// </summary>
        private void UpdateImage(TormeVex.Scheduling.AssemblySequence assSeq)
        {
            // Asks for a 160 by 160 image, the size of pctImage, for the sequence's line item.
            string ImageString =
                   m_oDataAccess.GetImageForWorkOrder(assSeq.LineItemID, 160, 160);
            // A 1x1 bitmap stands in when no image string comes back, so the picture box never
            // keeps the previous scan's image.
            Bitmap imageBitmap = new Bitmap(1, 1);
            if (!string.IsNullOrEmpty(ImageString))
            {
                // The string is decoded as Base64, and the bytes are read as a bitmap through a
                // memory stream.
                imageBitmap = new Bitmap(new MemoryStream(Convert.FromBase64String(ImageString)));
            }
            pctImage.Image = imageBitmap;
            pctImage.Refresh();

        }
        /// <summary>
        /// Saves preferences mapped to ScanPreferencesEnum.ScanRework
        /// </summary>
        private void SavePreferences()
        {
            // Saves a single preference, ReworkParentAssembly, as the checkbox's bool text ("True"
            // or "False"), which LoadPreferences parses back with Convert.ToBoolean.
            var scanPreferences = new ScanPreferencesList();
            scanPreferences.ScanPreferencesEnum = ScanPreferencesEnum.ScanRework;

            var scanPreference = new ScanPreferences();
            scanPreference.Name = "ReworkParentAssembly";
            scanPreference.Value = this.chkReworkParentAssm.Checked.ToString();
            scanPreferences.Add(scanPreference);
            m_oDataAccess.SavePreferencesScanning(scanPreferences);
        }

        /// <summary>
        /// Load preferences mapped to ScanPreferencesEnum.ScanRework
        /// </summary>
        private void LoadPreferences()
        {
            // A null or empty preference list leaves the checkbox as the designer set it.
            ScanPreferencesList scanPreferences = (m_oDataAccess.LoadPreferencesScanning(ScanPreferencesEnum.ScanRework));
            if (scanPreferences != null && scanPreferences.Count > 0)
            {
                try
                {
                    ScanPreferences scanPreference = null;
                    scanPreference = scanPreferences["ReworkParentAssembly"];
                    if (scanPreference != null)
                    {
                        // A changed value raises chkReworkParentAssm_CheckedChanged, which saves
                        // preferences and may reload the scanned assembly.
                        this.chkReworkParentAssm.Checked = Convert.ToBoolean(scanPreference.Value);
                    }
                }
                catch (Exception ex)
                {
                    // A bad stored value or a failed lookup is shown to the user instead of
                    // stopping Initialize.
                    ZALDETIABox.Show(ex.Message, "Error loading scan Preferences");
                }
                scanPreferences = null;
            }
        }

        private void UpdateReworkParentAssmEnabled()
        {
            // Adding parent assemblies happens only in LoadAssemblyHelper, which runs for assembly
            // and part scans, so the checkbox is disabled in work order mode.
            if (this.optWorkOrder.Checked)
            {
                this.chkReworkParentAssm.Enabled = false;
            }
            else
            {
                this.chkReworkParentAssm.Enabled = true;
            }
            // Runs on every option change as well as from Initialize, so the checkbox state is
            // saved each time.
            SavePreferences();
        }
        #endregion

        #region Event Handling

        /// <summary>
        /// Prompts user before clearing out old data when switching between scanning options 
        /// </summary>
        /// <remarks>Checks for Checked, not Focus, because when a radio button loses focus, it triggers the CheckedChanged event
        /// again.
        /// Whenever the user cancels their transition, it will cause the selected radio button to be the previous one.
        /// </remarks>
        private void optPart_CheckedChanged(object sender, EventArgs e)
        {
            // Both the option that loses its check and the one that gains it raise CheckedChanged;
            // only the newly checked one runs the prompt and clear.
            if (this.optPart.Checked)
            {
                DialogResult result = DialogResult.No;
                result = this.AskNewScan();
                // When the user declines, the old option is checked again with m_IgnoreMessage
                // true, so that option's own handler takes the else branch below and only records
                // itself as previous.
                if (!m_IgnoreMessage)
                {
                    // Clear info if they responded yes
                    if (result == DialogResult.Yes)
                    {
                        ClearInfo();
                        ClearInformation();
                        this.chkIncludeChildren.Enabled = true;
                        previousRadioButton = optPart.Name;
                    }
                    else
                    {
                        m_IgnoreMessage = true;
                        this.SetPreviousRadioButton();
                        m_IgnoreMessage = false;
                    }
                }
                else  // user clicked on OK after cancel had already took us back to previous radio button, so set new previous radio button
                {
                    // Reached while SetPreviousRadioButton restores this option after another
                    // option's change was declined.
                    previousRadioButton = optPart.Name;
                }
            }
            // Runs for both the checked and unchecked events, so the parent assembly checkbox
            // follows the final option either way.
            this.UpdateReworkParentAssmEnabled();
            ResetFocus();
        }

        /// <summary>
        /// Walks up the parent chain one lookup at a time until ParentAssemblyID is 0; for example,
        /// child A with parent B whose parent is C gives A, B, C in the list.
        /// </summary>
        private void AddParentAssembliesToList(Assembly childAssembly)
        {
            if (childAssembly.ParentAssemblyID != 0)
            {
                var parentAss = this.m_oTrackingDataAccess.GetAssembly(childAssembly.ParentAssemblyID);
                this.m_oAssemblyList.Add(parentAss);
                this.AddParentAssembliesToList(parentAss);
            }
        }

        /// <summary>
        /// Builds the form from m_oAssemblySequence, which the caller must set first: it fetches
        /// the work order, asks the BeforeReworkWorkOrder check whether to continue, blocks shipped
        /// or invoiced work orders unless the configuration allows them, then lists the assembly
        /// (and its parents when chosen) with every item checked. Returns false when the scan
        /// cannot be reworked.
        /// </summary>
        private bool LoadAssemblyHelper()
        {
            // Clears the old items and Select all before the new assemblies are added.
            chklstAssemblies.Items.Clear();
            suppress_chkSelectAllAssemblies_CheckedChanged = true;
            chkSelectAllAssemblies.Checked = false;
            suppress_chkSelectAllAssemblies_CheckedChanged = false;

            // Enable rework button
            btnRework.Enabled = true;
            /// set the work order number
            m_oAssembly = m_oAssemblySequence.Assembly;
            m_sWorkOrderNumber = m_oAssemblySequence.WorkOrderNumber;
            // The work order is fetched by the ID stored on the scanned sequence, not by the
            // scanned number.
            this.m_oWorkOrder = this.m_oTrackingDataAccess.GetWorkOrderIDBased(m_oAssemblySequence.WorkOrderID);

            var beforeReworkWOParams = new BeforeReworkWorkOrderParams
            {
                AppObject = m_oClsAppObj,
                WorkOrder = m_oWorkOrder
            };
            // A CancelRework result stops the load; SkipInfoClear then decides whether the
            // previous scan's display stays on the form.
            var beforeReworkWOResults = ACalnovioProgrammingPoints.Instance.BeforeReworkWorkOrder(beforeReworkWOParams);

            if (beforeReworkWOResults.CancelRework)
            {
                if (!beforeReworkWOResults.SkipInfoClear)
                {
                    ClearInfo();
                    m_HasBeenReworked = true;
                    ClearInformation();
                }
                return false;
            }

            // With reworking of shipped and invoiced work orders turned off, those two statuses
            // clear the form and end the load.
            if (m_oWorkOrder != null && !m_oConfig.EnableReworkOfInvoicedAndShippedWorkOrders)
            {
                if (m_oWorkOrder.Status == ScheduledStatus.WorkOrderShipped || m_oWorkOrder.Status == ScheduledStatus.WorkOrderInvoiced)
                {
                    MessageBox.Show(string.Format("Work Order {0} is in a status of {1} and cannot be reworked.", m_sWorkOrderNumber, m_oWorkOrder.Status.ToString()), "Rework", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    ClearInfo();
                    m_HasBeenReworked = true;
                    ClearInformation();
                    return false;
                }
            }

            /// Get all assembly sequence information for the parts
            m_oAssemblyList = new List<Assembly>();
            // The scanned assembly is always item 0, so SelectedIndex 0 below selects it.
            m_oAssemblyList.Add(m_oAssembly);
            if (this.chkReworkParentAssm.Checked)
            {
                this.AddParentAssembliesToList(m_oAssembly);
            }

            if (m_oAssemblyList != null && m_oAssemblyList.Count > 0)
            {
                // Unlike LoadWorkOrder, assembly and part scans add every assembly checked, so
                // Rework can run at once.
                for (int i = 0; i < m_oAssemblyList.Count; i++)
                {
                    var assy = m_oAssemblyList[i];
                    if (assy != null)
                    {
                        if (m_oClsAppObj.AppConfig.ShowAssemblyDescription && !(assy.Description == string.Empty))
                        {
                            // With assembly descriptions turned on, a non-empty description is
                            // appended to the name; for example, "Frame - Left side".
                            chklstAssemblies.Items.Add(assy.AssemblyName + " - " + assy.Description, CheckState.Checked);
                        }
                        else
                        {
                            chklstAssemblies.Items.Add(assy.AssemblyName, CheckState.Checked);
                        }
                    }
                }
                // Raises chklstAssemblies_SelectedIndexChanged, which reads m_oAssemblyList, so
                // the list must be filled before this line.
                chklstAssemblies.SelectedIndex = 0;
                // Select all is shown as checked to match the items without running its loop.
                suppress_chkSelectAllAssemblies_CheckedChanged = true;
                chkSelectAllAssemblies.Checked = true;
                suppress_chkSelectAllAssemblies_CheckedChanged = false;

            }


            // opening the control with the lineitemID
            ctlWOAssemblySeq.Initialize(m_oClsAppObj, m_oAssemblySequence.LineItemID, m_oDataAccess, m_oConfig, m_oAssemblySequence.WorkOrderID);
            UpdateGroupBoxText(m_oAssembly.AssemblyName, m_sWorkOrderNumber);
            ClearInformation();
            ResetLabels();
            // Marks the scan as pending, so a rescan, option change or close will prompt.
            m_HasBeenReworked = false;

            return true;
        }

        private bool LoadPart(int seqNum)
        {
            // A part scan loads the assembly instance that holds the part sequence.
            this.m_oAssemblySequence = this.m_oTrackingDataAccess.GetAssemblyInstanceFromPartSequenceNumber(seqNum);

            if (this.m_oAssemblySequence != null)
            {
                if (!this.LoadAssemblyHelper())
                {
                    return false;
                }

                // Passing the scanned number makes that part's row selected and unchecked, and
                // leaves the other rows checked for reuse.
                return this.LoadAssemblySequenceParts(this.m_oAssemblySequence.AssemblySequenceID, seqNum);
            }

            // A part number that does not match a sequence clears the form and shows an error in
            // red.
            SequenceNotFound(seqNum.ToString());
            return false;
        }

        private void SequenceNotFound(string seqNum)
        {
            // Clear the info
            this.ClearInfo();
            // Nothing is pending after a failed scan, so no rework prompt follows.
            this.m_HasBeenReworked = true;
            this.ClearInformation();
            UpdateScanStatus("Sequence " + seqNum + " was not found or invalid.", Color.Red);
            if (this.m_oDataAccess.SchedulerConfiguration.ErrorBeep)
            {
                Scanning.MessageBeep(Resources.Warning);
            }
        }

        private void dgvAssemblySequenceParts_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // Looks up the Reuse Part column by name, because edits to other columns are ignored.
            int reusePartColumnIndex = dgvAssemblySequenceParts.Columns["ReusePart"].Index;
            if (e.ColumnIndex == reusePartColumnIndex)
            {
                m_bReuseValueBeforeEdit = Convert.ToBoolean(dgvAssemblySequenceParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
            }
        }

        private void dgvAssemblySequenceParts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Acts only when the Reuse Part value actually changed since CellBeginEdit.
            int reusePartColumnIndex = dgvAssemblySequenceParts.Columns["ReusePart"].Index;
            if (e.ColumnIndex == reusePartColumnIndex && m_bReuseValueBeforeEdit != Convert.ToBoolean(dgvAssemblySequenceParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value))
            {
                var partInfo = (ReworkPartInfo)dgvAssemblySequenceParts.Rows[e.RowIndex].Tag;

                // Checking a part removes it from m_oPartSequenceNoReuse, and unchecking adds it,
                // so each ID appears at most once.
                if (Convert.ToBoolean(dgvAssemblySequenceParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value))
                {
                    if (m_oPartSequenceNoReuse.Contains(partInfo.PartSequenceID))
                    {
                        m_oPartSequenceNoReuse.Remove(partInfo.PartSequenceID);
                    }
                }
                else if (!m_oPartSequenceNoReuse.Contains(partInfo.PartSequenceID))
                {
                    m_oPartSequenceNoReuse.Add(partInfo.PartSequenceID);
                }

                // Stops at the first checked row; if no row is checked, the control is told
                // through SetReusePartsInformation with the edited row's index.
                bool anyPartsAreSelected = false;
                foreach (DataGridViewRow dataGridViewRow in dgvAssemblySequenceParts.Rows)
                {
                    if ((bool)((DataGridViewCheckBoxCell)dataGridViewRow.Cells["ReusePart"]).Value)
                    {
                        anyPartsAreSelected = true;
                        break;
                    }
                }

                if (!anyPartsAreSelected)
                {
                    ctlWOAssemblySeq.SetReusePartsInformation(e.RowIndex, true);
                }
            }
        }

        public bool LoadAssemblySequenceParts(int assemblySequenceID, int noReuseSequenceNumber)
        {

            // Rebuilds the grid for one assembly sequence: the grid and m_oPartSequenceNoReuse are
            // cleared first, and lastLoadedAssemblySequenceID is updated so repeated selections
            // skip the reload. Always returns true.
            dgvAssemblySequenceParts.Rows.Clear();
            dgvAssemblySequenceParts.Refresh();
            m_oPartSequenceNoReuse.Clear();

            lastLoadedAssemblySequenceID = assemblySequenceID;

            // Stays -1 unless a part's sequence number equals noReuseSequenceNumber; that row is
            // then selected and scrolled into view.
            int selectedGridRow = -1;

            List<ReworkPartInfo> lstReworkPartInfo = m_oDataAccess.GetReworkPartInfo(assemblySequenceID);
            foreach (ReworkPartInfo partInfo in lstReworkPartInfo)
            {

                int rowIndex = dgvAssemblySequenceParts.Rows.Add();
                DataGridViewRow dataGridViewRow = dgvAssemblySequenceParts.Rows[rowIndex];
                DataGridViewCheckBoxCell reusePartCell = (DataGridViewCheckBoxCell)dataGridViewRow.Cells["ReusePart"];

                if (partInfo.SequenceNumber == noReuseSequenceNumber)
                {
                    selectedGridRow = rowIndex;
                    // Only part scans force the matching part's reuse box off at this point; the
                    // branch below sets the final value for every mode.
                    if (optPart.Checked)
                    {
                        reusePartCell.Value = false;
                    }
                }

                // If the part info matches the sequence number, it should not be reusable.
                if (noReuseSequenceNumber != 0 && partInfo.SequenceNumber == noReuseSequenceNumber && !m_oPartSequenceNoReuse.Contains(partInfo.PartSequenceID))
                {
                    // A nonzero scanned number puts the scanned part into the no-reuse set, so the
                    // branch below leaves it unchecked.
                    m_oPartSequenceNoReuse.Add(partInfo.PartSequenceID);
                }

                // Set the reuse part bit to true or false based on
                // if this is not a part reuse and the part is a not a reject,
                // or if the part PartInfo is found in the not re-usable list.
                if (optAssembly.Checked || optWorkOrder.Checked)
                {
                    dataGridViewRow.Cells["ReusePart"].Value = false;
                }
                else if (m_oPartSequenceNoReuse.Contains(partInfo.PartSequenceID) || noReuseSequenceNumber == 0)
                {
                    // In part mode, passing 0 (as a sequence click does) leaves every row
                    // unchecked.
                    dataGridViewRow.Cells["ReusePart"].Value = false;
                }
                else
                {
                    // For example, scanning part 500 in a sequence with parts 500, 501 and 502
                    // leaves 500 unchecked and 501 and 502 checked for reuse.
                    dataGridViewRow.Cells["ReusePart"].Value = true;
                }


                // set current part      
                dataGridViewRow.Cells["PartNumber"].Value = partInfo.Code;
                dataGridViewRow.Cells["PartSequenceNumber"].Value = partInfo.SequenceNumber;
                dataGridViewRow.Tag = partInfo;
                // Clears the first cell's default selection; only the scanned part's row is
                // selected further down.
                dataGridViewRow.Cells[0].Selected = false; //Don't select part


                // Special order parts show the purchase description on a DodgerBlue row, which
                // EnableAssemblySequencePartsRows applies again when it restyles rows.
                if (partInfo.SpecialOrder)
                {
                    dataGridViewRow.DefaultCellStyle.BackColor = Color.DodgerBlue;
                    dataGridViewRow.Cells["PartDescription"].Value = partInfo.PurchaseDescription;
                }
                else
                {
                    dataGridViewRow.Cells["PartDescription"].Value = partInfo.Description;
                }
            }

            if (selectedGridRow > -1)
            {
                dgvAssemblySequenceParts.Rows[selectedGridRow].Selected = true;
                dgvAssemblySequenceParts.Rows[selectedGridRow].Cells[0].Selected = true;
                // Scrolls so the scanned part's row is the first one visible.
                dgvAssemblySequenceParts.FirstDisplayedScrollingRowIndex = selectedGridRow;
            }

            return true;
        }


        void ctlWOAssemblySeq_AssemblySequenceClicked(object sender, EventArgs e)
        {
            // Loads the clicked sequence's parts and image; an unchanged selection keeps the
            // current grid.
            LoadPartFromAssemblySequenceSelection();
        }

        /// <summary>
        /// Prompts user before clearing out old data when reworking parent assembly changes
        /// </summary>
        private void chkReworkParentAssm_CheckedChanged(object sender, EventArgs e)
        {
            // Changing the parent assembly choice rebuilds the checklist only for an assembly or
            // part scan, and only after the user agrees to drop unreworked work.
            if (m_oAssemblySequence != null)
            {
                if (AskNewScan() == DialogResult.Yes)
                {
                    LoadAssemblyHelper();
                }
                if (m_oAssembly != null)
                {
                    ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);
                }

            }
            // Saved on every change, including the changes LoadPreferences makes.
            SavePreferences();
        }

        /// <summary>
        /// Loads the assembly given
        /// </summary>
        /// <param name="seqNum">The assembly sequence number to load</param>
        /// <returns>
        /// Returns 'true' upon success, otherwise 'false'
        /// </returns>
        /// <remarks>
        /// Only loads assembly 
        /// </remarks>
        private bool LoadAssembly(int seqNum)
        {
            // Looks the instance up by its scanned sequence number; the rest of the load happens
            // in LoadAssemblyHelper.
            m_oAssemblySequence = this.m_oTrackingDataAccess.GetAssemblySequenceNumBased(seqNum);
            if (m_oAssemblySequence != null)
            {
                return LoadAssemblyHelper();
            }

            // Clear the info
            ClearInfo();
            // A missing sequence clears the form, leaves nothing pending, and shows an error.
            m_HasBeenReworked = true;
            ClearInformation();
            // Write error message to user
            UpdateScanStatus("Assembly sequence " + seqNum.ToString() + " was not found.", Color.Red);
            if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
            {
                Scanning.MessageBeep(Resources.Warning);
            }
            return false;
        }

        /// <summary>
        /// Loads the rework order based upon the work order number given
        /// </summary>
        /// <param name="WONum">The work order number to load</param>
        /// <returns>
        /// Returns 'true' upon success, otherwise 'false'
        /// </returns>
        private bool LoadWorkOrder(string WONum)
        {
            // Rejects input that contains "%", and input that is not an integer unless it contains
            // "of"; for example "1234" and "3 of 5" pass, while "12%" and "ABC" are rejected.
            int iTest = -1;

            if ((WONum.Length > 0 && WONum.IndexOf("%") != -1) || (!int.TryParse(WONum, out iTest) && WONum.IndexOf("of") == -1))
            {
                // Clear the info
                ClearInfo();
                m_HasBeenReworked = true;
                ClearInformation();
                // Write error message to user
                UpdateScanStatus("Invalid input: " + WONum, Color.Red);
                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
                return false;
            }

            // The lookup result goes to BeforeReworkWorkOrder before the null check below, so that
            // check can receive a null work order.
            m_oWorkOrder = m_oTrackingDataAccess.GetWorkOrderNumBased(WONum);

            var beforeReworkWOParams = new BeforeReworkWorkOrderParams
            {
                AppObject = m_oClsAppObj,
                WorkOrder = m_oWorkOrder
            };
            var beforeReworkWOResults = ACalnovioProgrammingPoints.Instance.BeforeReworkWorkOrder(beforeReworkWOParams);

            if (beforeReworkWOResults.CancelRework)
            {
                if (!beforeReworkWOResults.SkipInfoClear)
                {
                    ClearInfo();
                    m_HasBeenReworked = true;
                    ClearInformation();
                }
                return false;
            }

            // A null result or a WorkOrderID of 0 counts as not found.
            if (m_oWorkOrder != null && m_oWorkOrder.WorkOrderID != 0)
            {
                if (!m_oConfig.EnableReworkOfInvoicedAndShippedWorkOrders)
                {
                    if (m_oWorkOrder.Status == ScheduledStatus.WorkOrderShipped || m_oWorkOrder.Status == ScheduledStatus.WorkOrderInvoiced)
                    {
                        MessageBox.Show(string.Format("Work Order {0} is in a status of {1} and cannot be reworked.", WONum, m_oWorkOrder.Status.ToString()), "Rework", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        ClearInfo();
                        m_HasBeenReworked = true;
                        ClearInformation();
                        return false;
                    }
                }

                // Enable rework button
                btnRework.Enabled = true;
                //Populate Assembly List Array -- would like to henceforth locate in chlkList box
                chklstAssemblies.Items.Clear();
                // Copies the work order's Assemblies collection into a typed list that the
                // checklist follows item by item.
                m_oAssemblyList = new List<Assembly>((Assembly[])m_oWorkOrder.Assemblies.ToArray(typeof(Assembly)));
                if (m_oAssemblyList != null && m_oAssemblyList.Count > 0)
                {
                    for (int i = 0; i < m_oAssemblyList.Count; i++)
                    {
                        // m_oAssembly is reused as the loop variable and is then reset to the
                        // first assembly after the loop.
                        m_oAssembly = m_oAssemblyList[i];
                        if (m_oAssembly != null)
                        {
                            if (m_oClsAppObj.AppConfig.ShowAssemblyDescription && !(m_oAssembly.Description == string.Empty))
                            {
                                // Work order loads add every assembly unchecked, so the user
                                // chooses which to rework, or checks all of them to rework the
                                // whole order.
                                chklstAssemblies.Items.Add(m_oAssembly.AssemblyName + " - " + m_oAssembly.Description, CheckState.Unchecked);
                            }
                            else
                            {
                                chklstAssemblies.Items.Add(m_oAssembly.AssemblyName, CheckState.Unchecked);
                            }
                        }
                    }
                    // Raises chklstAssemblies_SelectedIndexChanged, which loads the first
                    // assembly's sequences before the control is initialized with the work order
                    // below.
                    chklstAssemblies.SelectedIndex = 0;
                    m_oAssembly = m_oAssemblyList[0];
                }

                // opening the control with the source work order ID
                ctlWOAssemblySeq.Initialize(m_oClsAppObj, m_oWorkOrder.LineItemID, m_oDataAccess, m_oConfig, m_oWorkOrder.WorkOrderID);
                // The number shown and used for location updates comes from the loaded work order,
                // not from the raw input.
                m_sWorkOrderNumber = m_oWorkOrder.WorkOrderNumber;
                if (m_oAssembly != null)
                {
                    UpdateGroupBoxText(m_oAssembly.AssemblyName, m_sWorkOrderNumber);
                }
                else
                {
                    UpdateGroupBoxText(string.Empty, m_sWorkOrderNumber);
                }
                ClearInformation();
                ResetLabels();
                // Marks the loaded work order as pending until it is reworked or cleared.
                m_HasBeenReworked = false;
            }
            else
            {
                // Clear the info
                ClearInfo();
                m_HasBeenReworked = true;
                ClearInformation();
                // Write error message to user
                UpdateScanStatus("Work order " + WONum + " was not found.", Color.Red);
                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Load back order reasons
        /// </summary>
        private void LoadReasons()
        {
            // Needs a table named BackOrderReasons with Reason and BackOrderReasonID columns;
            // without it, the reason combo stays unbound.
            DataSet ds = m_oDataAccess.LoadAllBackOrderReasons();
            if (ds != null && ds.Tables["BackOrderReasons"] != null)
            {
                this.cboReason.DataSource = ds.Tables["BackOrderReasons"];
                this.cboReason.DisplayMember = "Reason";
                this.cboReason.ValueMember = "BackOrderReasonID";
            }
        }

        /// <summary>
        /// Load branch locations
        /// </summary>
        private void LoadLocations()
        {
            BranchList crib = m_oDataAccess.GetAllLocation(false, LocationType.Manufacturing);
            // Rework compares the selected text with this placeholder, so the two strings must
            // stay identical.
            cboLocations.Items.Add("--Not selected--");
            for (int i = 0; i < crib.Count; i++)
                cboLocations.Items.Add(crib[i].BranchName);
            // Starts on the placeholder, so no location is changed unless the user picks one.
            this.cboLocations.SelectedIndex = 0;
        }

        /// <summary>
        /// Method that when rework is clicked determines if there are any options that 
        /// Should be altered prior to the rework event to update the ability to not 
        /// reuse certain parts in other assemblies.
        /// </summary>
        /// <param name="oAssemblyIDsList"></param>
        private void UpdatePartSequenceReusePartBit(List<int> oAssemblyIDsList)
        {
            // Sorts the part sequences of the work order's non-rejected instances of the given
            // assemblies into reuse and no-reuse lists, using the control's instance and part
            // no-reuse sets. For example, an allowed instance with parts 1 and 2 where 2 is marked
            // gives reuse [1] and no-reuse [2]; an excluded instance with parts 3 and 4 where 4 is
            // marked gives no-reuse [3] and puts 4 in neither list.
            List<ReworkAssemblyParts> lstReworkAssemblyParts = m_oDataAccess.GetPartSequencesForNonRejectedAssemblies(m_oWorkOrder.WorkOrderID, oAssemblyIDsList);
            List<int> lstPartSequencesReuse = new List<int>();
            List<int> lstPartSequencesNoReuse = new List<int>();
            foreach (ReworkAssemblyParts reworkAssemblyPart in lstReworkAssemblyParts)
            {
                // Instances outside AssemblyInstancesNoReuse follow each part's own marking.
                if (!ctlWOAssemblySeq.AssemblyInstancesNoReuse.Contains(reworkAssemblyPart.AssemblyInstanceID))
                {
                    foreach (int partSeqID in reworkAssemblyPart.PartSequenceIDs)
                    {
                        if (!ctlWOAssemblySeq.PartSequencesNoReuse.Contains(partSeqID))
                        {
                            lstPartSequencesReuse.Add(partSeqID);
                        }
                        else
                        {
                            lstPartSequencesNoReuse.Add(partSeqID);
                        }
                    }
                }
                else
                {
                    // For an excluded instance, unmarked parts go to the no-reuse list and marked
                    // parts are left out of both lists.
                    foreach (int partSeqID in reworkAssemblyPart.PartSequenceIDs)
                    {
                        if (!ctlWOAssemblySeq.PartSequencesNoReuse.Contains(partSeqID))
                        {
                            lstPartSequencesNoReuse.Add(partSeqID);
                        }
                    }
                }
            }

            // The database is called only when at least one list has entries.
            if (lstPartSequencesReuse.Count > 0 || lstPartSequencesNoReuse.Count > 0)
            {
                m_oDataAccess.SetPartSequenceReusePartBit(lstPartSequencesReuse, lstPartSequencesNoReuse);
            }
        }

        private void ctlWOAssemblySeq_Click(object sender, EventArgs e)
        {
            ResetFocus();
        }

        private void btnRework_Click(object sender, EventArgs e)
        {
            // The result of Rework is ignored here; failed checks have already shown their
            // message.
            Rework();
            ResetFocus();
        }

        private void optWorkOrder_CheckedChanged(object sender, EventArgs e)
        {
            // Make sure no unfinished business  business
            if (this.optWorkOrder.Checked)
            {
                DialogResult result = DialogResult.No;
                result = this.AskNewScan();
                // Same flow as optPart_CheckedChanged: the prompt and clear run unless an option
                // restore is in progress.
                if (!m_IgnoreMessage)
                {
                    // Clear info if they responded yes
                    if (result == DialogResult.Yes)
                    {
                        ClearInfo();
                        ClearInformation();
                        // Change the appearance for the selected option
                        this.chkIncludeChildren.Enabled = false;
                        // Child assemblies are not offered in work order mode, so the include
                        // children box is disabled.
                        previousRadioButton = optWorkOrder.Name;
                    }
                    else
                    {
                        // Putting the old option back raises its CheckedChanged; the flag makes
                        // that handler only record itself as previous.
                        m_IgnoreMessage = true;
                        this.SetPreviousRadioButton();
                        m_IgnoreMessage = false;
                    }
                }
                else  // user clicked on OK after cancel had already took us back to previous radio button, so set new previous radio button
                {
                    previousRadioButton = optWorkOrder.Name;
                }
            }
            this.UpdateReworkParentAssmEnabled();
            ResetFocus();
        }

        private void optAssembly_CheckedChanged(object sender, EventArgs e)
        {
            // Make sure no unfinished business  business
            if (this.optAssembly.Checked)
            {
                DialogResult result = DialogResult.No;
                result = this.AskNewScan();
                if (!m_IgnoreMessage)
                {
                    // Clear info if they responded yes
                    if (result == DialogResult.Yes)
                    {
                        ClearInfo();
                        ClearInformation();
                        // Change the appearance for the selected option
                        this.chkIncludeChildren.Enabled = true;
                        // Assembly scans allow the include children option, as part scans do.
                        previousRadioButton = optAssembly.Name;
                    }
                    else
                    {
                        m_IgnoreMessage = true;
                        this.SetPreviousRadioButton();
                        m_IgnoreMessage = false;
                    }
                }
                else  // user clicked on OK after cancel had already took us back to previous radio button, so set new previous radio button
                {
                    previousRadioButton = optAssembly.Name;
                }
            }
            this.UpdateReworkParentAssmEnabled();
            ResetFocus();
        }

        /// <summary>
        /// Sets the radio button based on what the previous radio button was
        /// Used in cases where you ask a user before deleting the form and they say no
        /// </summary>
        private void SetPreviousRadioButton()
        {
            // Checks the stored name against each option in turn; a name matching none of them
            // leaves the options as they are.
            if (previousRadioButton == optAssembly.Name)
            {
                optAssembly.Checked = true;
                return;
            }

            if (previousRadioButton == optPart.Name)
            {
                optPart.Checked = true;
                return;
            }

            if (previousRadioButton == optWorkOrder.Name)
            {
                optWorkOrder.Checked = true;
                return;
            }
        }

        private void chklstAssemblies_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Uses the selected index as the index into m_oAssemblyList, so the list must be
            // filled before any item is selected.
            m_oAssembly = m_oAssemblyList[chklstAssemblies.SelectedIndex];
            ctlWOAssemblySeq.LoadAssemblySeq(m_oAssembly.AssemblyID);
            UpdateGroupBoxText(m_oAssembly.AssemblyName, m_sWorkOrderNumber);
            // Reloads the parts and image only if the newly selected sequence differs from the one
            // shown.
            LoadPartFromAssemblySequenceSelection();
            ResetFocus();
        }

        private void txtComment_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Character 13 is Enter, which sends focus back through ResetFocus.
            if (e.KeyChar == (char)13)
            {
                ResetFocus();
            }
        }

        private void txtCause_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)13)
            {
                ResetFocus();
            }
        }

        private void chkBackorder_CheckedChanged(object sender, EventArgs e)
        {
            // The reason combo and comment are only enabled when the rework is also a back order.
            if (this.chkBackorder.Checked)
            {
                cboReason.Enabled = true;
                txtReasonComment.Enabled = true;
            }
            else
            {
                cboReason.Enabled = false;
                txtReasonComment.Enabled = false;
            }

            //Enable this button to simply allow the easy external addition of BO reasons
            //Logic being that if it's a BO/RW they should have an option to decide on Reasons
            btnBrowseBackorderCodes.Enabled = cboReason.Enabled;
        }

        private void btnBrowseReworkCodes_Click(object sender, EventArgs e)
        {
            // Opens the rework code dialog and, after OK, selects the matching code in cboCodes by
            // its exact display text.
            var frmSelectReworkCode = new FormAddEditReworkCodes();
            frmSelectReworkCode.Initialize(m_oDataAccess);
            if (frmSelectReworkCode.ShowSelectDialog() == DialogResult.OK)
            {
                // cboCodes is not reloaded here, so only codes already in the list can be matched;
                // with no match, the selection stays unchanged.
                int selectedIndex = cboCodes.FindStringExact(frmSelectReworkCode.SelectedReworkCode.ToString());
                if (selectedIndex >= 0)
                {
                    cboCodes.SelectedIndex = selectedIndex;
                }
            }
        }

        private void btnBrowseBackorderCodes_Click(object sender, EventArgs e)
        {
            var frmSelectedAddEditBackOrderReasons = new FormAddEditBackOrderReasons();

            frmSelectedAddEditBackOrderReasons.Initialize(m_oDataAccess);
            if (frmSelectedAddEditBackOrderReasons.ShowSelectDialog() == DialogResult.OK)
            {
                // Matches the chosen reason by exact display text against the reasons already
                // bound to cboReason.
                int selectedIndex = cboReason.FindStringExact(frmSelectedAddEditBackOrderReasons.SelectedBackOrderReason.ToString());
                if (selectedIndex >= 0)
                {
                    cboReason.SelectedIndex = selectedIndex;
                }
            }
        }

        private void chklstAssemblies_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // must use Begin invoke because it checkstate returns the state before the click
            this.BeginInvoke((Action)(() =>
            {
                // SetItemChecked calls from the Select all loop also arrive here, and each one
                // queues an update that sets Select all under the suppress flag.
                this.SetSelectAllBasedOnCheckedAssemblies();
            }));
        }

        /// <summary>
        /// Checks Select all only when every item is checked; an empty checklist matches too (0 of
        /// 0) and shows it as checked.
        /// </summary>
        private void SetSelectAllBasedOnCheckedAssemblies()
        {
            suppress_chkSelectAllAssemblies_CheckedChanged = true;
            if (chklstAssemblies.CheckedIndices.Count == chklstAssemblies.Items.Count)
            {
                chkSelectAllAssemblies.Checked = true;
            }
            else
            {
                chkSelectAllAssemblies.Checked = false;
            }
            suppress_chkSelectAllAssemblies_CheckedChanged = false;
        }

        private void chkSelectAllAssemblies_CheckedChanged(object sender, EventArgs e)
        {
            // Skips the loop while code is setting the box, so only a user click checks or
            // unchecks every assembly.
            if (suppress_chkSelectAllAssemblies_CheckedChanged)
                return;
            for (int i = 0; i < chklstAssemblies.Items.Count; i++)
            {
                // Each call raises ItemCheck, which queues the Select all update.
                chklstAssemblies.SetItemChecked(i, chkSelectAllAssemblies.Checked);
            }
        }

        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Removes the handler added in the constructor before the base class disposes the
            // form.
            this.ctlWOAssemblySeq.AssemblySequenceClicked -= ctlWOAssemblySeq_AssemblySequenceClicked;
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.grpScanOption = new System.Windows.Forms.GroupBox();
            this.optPart = new System.Windows.Forms.RadioButton();
            this.optAssembly = new System.Windows.Forms.RadioButton();
            this.optWorkOrder = new System.Windows.Forms.RadioButton();
            this.chklstAssemblies = new System.Windows.Forms.CheckedListBox();
            this.grpAssemblies = new System.Windows.Forms.GroupBox();
            this.chkSelectAllAssemblies = new System.Windows.Forms.CheckBox();
            this.ctlWOAssemblySeq = new ZALDETIA.SchedulerNET.BarCoding.WorkOrderAssemblySeqControl();
            this.cboCodes = new System.Windows.Forms.ComboBox();
            this.lblCode = new System.Windows.Forms.Label();
            this.txtComment = new System.Windows.Forms.TextBox();
            this.lblComment = new System.Windows.Forms.Label();
            this.txtCause = new System.Windows.Forms.TextBox();
            this.lblCause = new System.Windows.Forms.Label();
            this.cboEmployee = new System.Windows.Forms.ComboBox();
            this.lblEmployee = new System.Windows.Forms.Label();
            this.btnRework = new System.Windows.Forms.Button();
            this.chkIncludeChildren = new System.Windows.Forms.CheckBox();
            this.chkRushWorkOrder = new System.Windows.Forms.CheckBox();
            this.cboReason = new System.Windows.Forms.ComboBox();
            this.txtReasonComment = new System.Windows.Forms.TextBox();
            this.lblReason = new System.Windows.Forms.Label();
            this.lblReasonComment = new System.Windows.Forms.Label();
            this.chkBackorder = new System.Windows.Forms.CheckBox();
            this.lblLocation = new System.Windows.Forms.Label();
            this.cboLocations = new System.Windows.Forms.ComboBox();
            this.btnBrowseReworkCodes = new System.Windows.Forms.Button();
            this.btnBrowseBackorderCodes = new System.Windows.Forms.Button();
            this.dgvAssemblySequenceParts = new System.Windows.Forms.DataGridView();
            this.ReusePart = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.PartNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.PartSequenceNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.PartDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chkReworkParentAssm = new System.Windows.Forms.CheckBox();
            this.pctImage = new System.Windows.Forms.PictureBox();
            this.gbParts = new System.Windows.Forms.GroupBox();
            this.grpScanOption.SuspendLayout();
            this.grpAssemblies.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblySequenceParts)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctImage)).BeginInit();
            this.SuspendLayout();
            // 
            // btnDone
            // 
            this.btnDone.Location = new System.Drawing.Point(609, 698);
            this.btnDone.Size = new System.Drawing.Size(67, 24);
            this.btnDone.TabIndex = 21;
            // 
            // btnClear
            // 
            this.btnClear.Location = new System.Drawing.Point(536, 698);
            this.btnClear.TabIndex = 20;
            // 
            // grpScanOption
            // 
            this.grpScanOption.Controls.Add(this.optPart);
            this.grpScanOption.Controls.Add(this.optAssembly);
            this.grpScanOption.Controls.Add(this.optWorkOrder);
            this.grpScanOption.Location = new System.Drawing.Point(7, 80);
            this.grpScanOption.Name = "grpScanOption";
            this.grpScanOption.Size = new System.Drawing.Size(268, 41);
            this.grpScanOption.TabIndex = 1;
            this.grpScanOption.TabStop = false;
            this.grpScanOption.Text = "Scanning option";
            // 
            // optPart
            // 
            this.optPart.Location = new System.Drawing.Point(192, 17);
            this.optPart.Name = "optPart";
            this.optPart.Size = new System.Drawing.Size(65, 21);
            this.optPart.TabIndex = 4;
            this.optPart.Text = "Part";
            this.optPart.CheckedChanged += new System.EventHandler(this.optPart_CheckedChanged);
            // 
            // optAssembly
            // 
            this.optAssembly.Location = new System.Drawing.Point(99, 17);
            this.optAssembly.Name = "optAssembly";
            this.optAssembly.Size = new System.Drawing.Size(87, 21);
            this.optAssembly.TabIndex = 3;
            this.optAssembly.Text = "Assembly";
            this.optAssembly.CheckedChanged += new System.EventHandler(this.optAssembly_CheckedChanged);
            // 
            // optWorkOrder
            // 
            this.optWorkOrder.Checked = true;
            this.optWorkOrder.Location = new System.Drawing.Point(7, 17);
            this.optWorkOrder.Name = "optWorkOrder";
            this.optWorkOrder.Size = new System.Drawing.Size(86, 21);
            this.optWorkOrder.TabIndex = 2;
            this.optWorkOrder.TabStop = true;
            this.optWorkOrder.Text = "Work order";
            this.optWorkOrder.CheckedChanged += new System.EventHandler(this.optWorkOrder_CheckedChanged);
            // 
            // chklstAssemblies
            // 
            this.chklstAssemblies.HorizontalScrollbar = true;
            this.chklstAssemblies.Location = new System.Drawing.Point(6, 41);
            this.chklstAssemblies.Name = "chklstAssemblies";
            this.chklstAssemblies.Size = new System.Drawing.Size(156, 109);
            this.chklstAssemblies.TabIndex = 5;
            this.chklstAssemblies.SelectedIndexChanged += new System.EventHandler(this.chklstAssemblies_SelectedIndexChanged);
            // 
            // grpAssemblies
            // 
            this.grpAssemblies.Controls.Add(this.chkSelectAllAssemblies);
            this.grpAssemblies.Controls.Add(this.chklstAssemblies);
            this.grpAssemblies.Location = new System.Drawing.Point(8, 124);
            this.grpAssemblies.Name = "grpAssemblies";
            this.grpAssemblies.Size = new System.Drawing.Size(168, 159);
            this.grpAssemblies.TabIndex = 4;
            this.grpAssemblies.TabStop = false;
            this.grpAssemblies.Text = "Assemblies";
            // 
            // chkSelectAllAssemblies
            // 
            this.chkSelectAllAssemblies.AutoSize = true;
            this.chkSelectAllAssemblies.Location = new System.Drawing.Point(8, 19);
            this.chkSelectAllAssemblies.Name = "chkSelectAllAssemblies";
            this.chkSelectAllAssemblies.Size = new System.Drawing.Size(69, 17);
            this.chkSelectAllAssemblies.TabIndex = 6;
            this.chkSelectAllAssemblies.Text = "Select all";
            this.chkSelectAllAssemblies.UseVisualStyleBackColor = true;
            this.chkSelectAllAssemblies.CheckedChanged += new System.EventHandler(this.chkSelectAllAssemblies_CheckedChanged);
            // 
            // ctlWOAssemblySeq
            // 
            this.ctlWOAssemblySeq.Location = new System.Drawing.Point(182, 124);
            this.ctlWOAssemblySeq.Name = "ctlWOAssemblySeq";
            this.ctlWOAssemblySeq.Size = new System.Drawing.Size(502, 159);
            this.ctlWOAssemblySeq.TabIndex = 6;
            this.ctlWOAssemblySeq.Click += new System.EventHandler(this.ctlWOAssemblySeq_Click);
            // 
            // cboCodes
            // 
            this.cboCodes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCodes.Location = new System.Drawing.Point(464, 447);
            this.cboCodes.Name = "cboCodes";
            this.cboCodes.Size = new System.Drawing.Size(165, 21);
            this.cboCodes.TabIndex = 12;
            // 
            // lblCode
            // 
            this.lblCode.Location = new System.Drawing.Point(388, 447);
            this.lblCode.Name = "lblCode";
            this.lblCode.Size = new System.Drawing.Size(73, 18);
            this.lblCode.TabIndex = 11;
            this.lblCode.Text = "Rework code:";
            // 
            // txtComment
            // 
            this.txtComment.Location = new System.Drawing.Point(128, 447);
            this.txtComment.MaxLength = 100;
            this.txtComment.Multiline = true;
            this.txtComment.Name = "txtComment";
            this.txtComment.Size = new System.Drawing.Size(250, 52);
            this.txtComment.TabIndex = 8;
            this.txtComment.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtComment_KeyPress);
            // 
            // lblComment
            // 
            this.lblComment.Location = new System.Drawing.Point(11, 446);
            this.lblComment.Name = "lblComment";
            this.lblComment.Size = new System.Drawing.Size(96, 18);
            this.lblComment.TabIndex = 7;
            this.lblComment.Text = "Rework comment:";
            // 
            // txtCause
            // 
            this.txtCause.Location = new System.Drawing.Point(128, 503);
            this.txtCause.MaxLength = 100;
            this.txtCause.Multiline = true;
            this.txtCause.Name = "txtCause";
            this.txtCause.Size = new System.Drawing.Size(250, 52);
            this.txtCause.TabIndex = 9;
            this.txtCause.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtCause_KeyPress);
            // 
            // lblCause
            // 
            this.lblCause.Location = new System.Drawing.Point(11, 516);
            this.lblCause.Name = "lblCause";
            this.lblCause.Size = new System.Drawing.Size(86, 17);
            this.lblCause.TabIndex = 9;
            this.lblCause.Text = "Rework cause:";
            // 
            // cboEmployee
            // 
            this.cboEmployee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEmployee.Location = new System.Drawing.Point(464, 471);
            this.cboEmployee.Name = "cboEmployee";
            this.cboEmployee.Size = new System.Drawing.Size(192, 21);
            this.cboEmployee.TabIndex = 14;
            // 
            // lblEmployee
            // 
            this.lblEmployee.Location = new System.Drawing.Point(388, 471);
            this.lblEmployee.Name = "lblEmployee";
            this.lblEmployee.Size = new System.Drawing.Size(60, 18);
            this.lblEmployee.TabIndex = 13;
            this.lblEmployee.Text = "Employee:";
            // 
            // btnRework
            // 
            this.btnRework.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRework.BackColor = System.Drawing.SystemColors.ControlLight;
            this.btnRework.Enabled = false;
            this.btnRework.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnRework.Location = new System.Drawing.Point(463, 698);
            this.btnRework.Name = "btnRework";
            this.btnRework.Size = new System.Drawing.Size(66, 25);
            this.btnRework.TabIndex = 19;
            this.btnRework.Text = "Rework";
            this.btnRework.UseVisualStyleBackColor = true;
            this.btnRework.Click += new System.EventHandler(this.btnRework_Click);
            // 
            // chkIncludeChildren
            // 
            this.chkIncludeChildren.Enabled = false;
            this.chkIncludeChildren.Location = new System.Drawing.Point(388, 499);
            this.chkIncludeChildren.Name = "chkIncludeChildren";
            this.chkIncludeChildren.Size = new System.Drawing.Size(266, 17);
            this.chkIncludeChildren.TabIndex = 15;
            this.chkIncludeChildren.Text = "Include child assemblies";
            // 
            // chkRushWorkOrder
            // 
            this.chkRushWorkOrder.Location = new System.Drawing.Point(388, 561);
            this.chkRushWorkOrder.Name = "chkRushWorkOrder";
            this.chkRushWorkOrder.Size = new System.Drawing.Size(126, 20);
            this.chkRushWorkOrder.TabIndex = 17;
            this.chkRushWorkOrder.Text = "Rush work order";
            this.chkRushWorkOrder.UseVisualStyleBackColor = true;
            // 
            // cboReason
            // 
            this.cboReason.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboReason.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboReason.Enabled = false;
            this.cboReason.FormattingEnabled = true;
            this.cboReason.Location = new System.Drawing.Point(128, 572);
            this.cboReason.Name = "cboReason";
            this.cboReason.Size = new System.Drawing.Size(219, 21);
            this.cboReason.TabIndex = 10;
            // 
            // txtReasonComment
            // 
            this.txtReasonComment.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtReasonComment.Enabled = false;
            this.txtReasonComment.Location = new System.Drawing.Point(128, 597);
            this.txtReasonComment.Multiline = true;
            this.txtReasonComment.Name = "txtReasonComment";
            this.txtReasonComment.Size = new System.Drawing.Size(246, 37);
            this.txtReasonComment.TabIndex = 11;
            // 
            // lblReason
            // 
            this.lblReason.Location = new System.Drawing.Point(12, 572);
            this.lblReason.Name = "lblReason";
            this.lblReason.Size = new System.Drawing.Size(112, 17);
            this.lblReason.TabIndex = 23;
            this.lblReason.Text = "Back order reason:";
            // 
            // lblReasonComment
            // 
            this.lblReasonComment.Location = new System.Drawing.Point(12, 603);
            this.lblReasonComment.Name = "lblReasonComment";
            this.lblReasonComment.Size = new System.Drawing.Size(116, 17);
            this.lblReasonComment.TabIndex = 24;
            this.lblReasonComment.Text = "Back order comment:";
            // 
            // chkBackorder
            // 
            this.chkBackorder.Location = new System.Drawing.Point(388, 587);
            this.chkBackorder.Name = "chkBackorder";
            this.chkBackorder.Size = new System.Drawing.Size(126, 20);
            this.chkBackorder.TabIndex = 18;
            this.chkBackorder.Text = "Back Order";
            this.chkBackorder.UseVisualStyleBackColor = true;
            this.chkBackorder.CheckedChanged += new System.EventHandler(this.chkBackorder_CheckedChanged);
            // 
            // lblLocation
            // 
            this.lblLocation.AutoSize = true;
            this.lblLocation.Location = new System.Drawing.Point(12, 678);
            this.lblLocation.Name = "lblLocation";
            this.lblLocation.Size = new System.Drawing.Size(51, 13);
            this.lblLocation.TabIndex = 27;
            this.lblLocation.Text = "Location:";
            // 
            // cboLocations
            // 
            this.cboLocations.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLocations.FormattingEnabled = true;
            this.cboLocations.Location = new System.Drawing.Point(128, 675);
            this.cboLocations.Name = "cboLocations";
            this.cboLocations.Size = new System.Drawing.Size(250, 21);
            this.cboLocations.TabIndex = 28;
            // 
            // btnBrowseReworkCodes
            // 
            this.btnBrowseReworkCodes.BackgroundImage = global::ZALDETIA.SchedulerNET.Properties.Resources.XPSearch;
            this.btnBrowseReworkCodes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnBrowseReworkCodes.Location = new System.Drawing.Point(635, 447);
            this.btnBrowseReworkCodes.Name = "btnBrowseReworkCodes";
            this.btnBrowseReworkCodes.Size = new System.Drawing.Size(21, 21);
            this.btnBrowseReworkCodes.TabIndex = 13;
            this.btnBrowseReworkCodes.UseVisualStyleBackColor = true;
            this.btnBrowseReworkCodes.Click += new System.EventHandler(this.btnBrowseReworkCodes_Click);
            // 
            // btnBrowseBackorderCodes
            // 
            this.btnBrowseBackorderCodes.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBrowseBackorderCodes.BackgroundImage = global::ZALDETIA.SchedulerNET.Properties.Resources.XPSearch;
            this.btnBrowseBackorderCodes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
            this.btnBrowseBackorderCodes.Enabled = false;
            this.btnBrowseBackorderCodes.Location = new System.Drawing.Point(353, 572);
            this.btnBrowseBackorderCodes.Name = "btnBrowseBackorderCodes";
            this.btnBrowseBackorderCodes.Size = new System.Drawing.Size(21, 21);
            this.btnBrowseBackorderCodes.TabIndex = 29;
            this.btnBrowseBackorderCodes.UseVisualStyleBackColor = true;
            this.btnBrowseBackorderCodes.Click += new System.EventHandler(this.btnBrowseBackorderCodes_Click);
            // 
            // dgvAssemblySequenceParts
            // 
            this.dgvAssemblySequenceParts.AllowUserToAddRows = false;
            this.dgvAssemblySequenceParts.AllowUserToDeleteRows = false;
            this.dgvAssemblySequenceParts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvAssemblySequenceParts.BackgroundColor = System.Drawing.Color.White;
            this.dgvAssemblySequenceParts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvAssemblySequenceParts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ReusePart,
            this.PartNumber,
            this.PartSequenceNumber,
            this.PartDescription});
            this.dgvAssemblySequenceParts.Location = new System.Drawing.Point(14, 309);
            this.dgvAssemblySequenceParts.Name = "dgvAssemblySequenceParts";
            this.dgvAssemblySequenceParts.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dgvAssemblySequenceParts.Size = new System.Drawing.Size(659, 126);
            this.dgvAssemblySequenceParts.TabIndex = 30;
            this.dgvAssemblySequenceParts.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvAssemblySequenceParts_CellBeginEdit);
            this.dgvAssemblySequenceParts.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAssemblySequenceParts_CellEndEdit);
            // 
            // ReusePart
            // 
            this.ReusePart.HeaderText = "Reuse Part";
            this.ReusePart.Name = "ReusePart";
            // 
            // PartNumber
            // 
            this.PartNumber.HeaderText = "Part #";
            this.PartNumber.Name = "PartNumber";
            // 
            // PartSequenceNumber
            // 
            this.PartSequenceNumber.HeaderText = "Part Seq #";
            this.PartSequenceNumber.Name = "PartSequenceNumber";
            // 
            // PartDescription
            // 
            this.PartDescription.HeaderText = "Part Desc";
            this.PartDescription.Name = "PartDescription";
            // 
            // chkReworkParentAssm
            // 
            this.chkReworkParentAssm.Location = new System.Drawing.Point(388, 522);
            this.chkReworkParentAssm.Name = "chkReworkParentAssm";
            this.chkReworkParentAssm.Size = new System.Drawing.Size(126, 33);
            this.chkReworkParentAssm.TabIndex = 16;
            this.chkReworkParentAssm.Text = "Rework parent\r\n assembly";
            this.chkReworkParentAssm.UseVisualStyleBackColor = true;
            this.chkReworkParentAssm.CheckedChanged += new System.EventHandler(this.chkReworkParentAssm_CheckedChanged);
            // 
            // pctImage
            // 
            this.pctImage.Location = new System.Drawing.Point(520, 522);
            this.pctImage.Name = "pctImage";
            this.pctImage.Size = new System.Drawing.Size(160, 160);
            this.pctImage.TabIndex = 32;
            this.pctImage.TabStop = false;
            // 
            // gbParts
            // 
            this.gbParts.Location = new System.Drawing.Point(7, 290);
            this.gbParts.Name = "gbParts";
            this.gbParts.Size = new System.Drawing.Size(672, 151);
            this.gbParts.TabIndex = 33;
            this.gbParts.TabStop = false;
            this.gbParts.Text = "Part sequences";
            // 
            // FormReworkOrder
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(686, 735);
            this.Controls.Add(this.pctImage);
            this.Controls.Add(this.chkReworkParentAssm);
            this.Controls.Add(this.dgvAssemblySequenceParts);
            this.Controls.Add(this.btnBrowseBackorderCodes);
            this.Controls.Add(this.btnBrowseReworkCodes);
            this.Controls.Add(this.cboLocations);
            this.Controls.Add(this.lblLocation);
            this.Controls.Add(this.chkBackorder);
            this.Controls.Add(this.btnRework);
            this.Controls.Add(this.cboReason);
            this.Controls.Add(this.lblReasonComment);
            this.Controls.Add(this.lblReason);
            this.Controls.Add(this.txtCause);
            this.Controls.Add(this.chkRushWorkOrder);
            this.Controls.Add(this.txtReasonComment);
            this.Controls.Add(this.lblCause);
            this.Controls.Add(this.txtComment);
            this.Controls.Add(this.lblComment);
            this.Controls.Add(this.grpScanOption);
            this.Controls.Add(this.chkIncludeChildren);
            this.Controls.Add(this.cboEmployee);
            this.Controls.Add(this.lblEmployee);
            this.Controls.Add(this.ctlWOAssemblySeq);
            this.Controls.Add(this.cboCodes);
            this.Controls.Add(this.grpAssemblies);
            this.Controls.Add(this.lblCode);
            this.Controls.Add(this.gbParts);
            this.Name = "FormReworkOrder";
            this.Text = "Scan Rework";
            this.Controls.SetChildIndex(this.gbParts, 0);
            this.Controls.SetChildIndex(this.lblCode, 0);
            this.Controls.SetChildIndex(this.grpAssemblies, 0);
            this.Controls.SetChildIndex(this.cboCodes, 0);
            this.Controls.SetChildIndex(this.ctlWOAssemblySeq, 0);
            this.Controls.SetChildIndex(this.lblEmployee, 0);
            this.Controls.SetChildIndex(this.cboEmployee, 0);
            this.Controls.SetChildIndex(this.chkIncludeChildren, 0);
            this.Controls.SetChildIndex(this.grpScanOption, 0);
            this.Controls.SetChildIndex(this.lblComment, 0);
            this.Controls.SetChildIndex(this.txtComment, 0);
            this.Controls.SetChildIndex(this.lblCause, 0);
            this.Controls.SetChildIndex(this.txtReasonComment, 0);
            this.Controls.SetChildIndex(this.chkRushWorkOrder, 0);
            this.Controls.SetChildIndex(this.txtCause, 0);
            this.Controls.SetChildIndex(this.lblReason, 0);
            this.Controls.SetChildIndex(this.lblReasonComment, 0);
            this.Controls.SetChildIndex(this.cboReason, 0);
            this.Controls.SetChildIndex(this.btnRework, 0);
            this.Controls.SetChildIndex(this.chkBackorder, 0);
            this.Controls.SetChildIndex(this.lblLocation, 0);
            this.Controls.SetChildIndex(this.cboLocations, 0);
            this.Controls.SetChildIndex(this.btnBrowseReworkCodes, 0);
            this.Controls.SetChildIndex(this.btnBrowseBackorderCodes, 0);
            this.Controls.SetChildIndex(this.dgvAssemblySequenceParts, 0);
            this.Controls.SetChildIndex(this.chkReworkParentAssm, 0);
            this.Controls.SetChildIndex(this.pctImage, 0);
            this.Controls.SetChildIndex(this.btnDone, 0);
            this.Controls.SetChildIndex(this.btnClear, 0);
            this.grpScanOption.ResumeLayout(false);
            this.grpAssemblies.ResumeLayout(false);
            this.grpAssemblies.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblySequenceParts)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctImage)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
