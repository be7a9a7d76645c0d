/*
 * Lets the user browse, create, copy, edit, delete, import and export the dimensional lookup
 * tables used for drawing parameters. The left grid lists the tables, and moving its current row
 * loads the chosen table's columns and rows into the right grid. The input tree and output tree
 * supply the columns that can be added to that grid. EnableEditing and DisableEditing switch the
 * form between browsing and editing, with m_IsEditing recording which mode is active. Edit and
 * Remove first take a lock through ProcessLock, which Save, Cancel, Remove and a confirmed close
 * release again. Import and export run on a background worker inside a progress dialog, and
 * clipboard calls are marshalled back to the UI thread through Invoke.
 */
using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.Errorhandler;
using WeltaRiaEditor.RuleBuilder.Core;
using WeltaRiaEditor.RuleBuilder.UI;
using WeltaRiaEditor.TemplatesLogicCore;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Form for adding and editing drawing parameter lookup tables.
    /// </summary>
    public class FormDrawingParameterLookUps : System.Windows.Forms.Form
    {
        /// <summary>
        /// Only EnableEditing sets this to true and only DisableEditing sets it to false.
        /// FormClosing reads it to decide whether to prompt for unsaved changes, and
        /// btnTableNotes_Click combines it with an empty ID box to treat the notes as belonging to
        /// a table that is not saved yet.
        /// </summary>
        private bool m_IsEditing;

        // Keeps track of the Parent App Object
        private EditorAppObject m_oAppObject;

        // Right-click menu for the grid.
        private ContextMenu m_ctmGridRightClickMenu;

        /// <summary>
        /// Holds the lock taken by ProcessLock for the table being edited or removed, and is null
        /// when no lock is held. ProcessUnLock clears it only when the release succeeds, so a
        /// failed release leaves it set and the next ProcessLock tries to release it again first.
        /// </summary>
        private WeltaRiaEditor.Lock m_oLock;

        /// <summary>
        /// When loading the lookups list, do not want to execute some logic.
        /// </summary>
        private bool m_IsLoadingLookupsList;
        /// <summary>
        /// The record list that was last loaded from the database or last saved. SaveLookUp passes
        /// its ParentLookup to PrepareNotesForSave, and the notes button reads it. ClearValues
        /// resets it to null.
        /// </summary>
        private RuleLookupAttrRecordList _lastLoadedLookup;
        /// <summary>
        /// Notes entered for a table that has no ID yet. DisplayTableNotes updates this field by
        /// ref, and SaveLookUp hands it to PrepareNotesForSave. ClearValues resets it to null.
        /// </summary>
        private string _notesForNewTable;

        /// <summary>
        /// Disposed in Dispose when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components;

        #region Form Controls
        private System.Windows.Forms.DataGridView dgLookUpTables;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.DataGridView dgLookUpColumns;
		private System.Windows.Forms.TreeView tvInputFields;
        private System.Windows.Forms.Label lblInputFields;
        private System.Windows.Forms.Label ldlID;
        private System.Windows.Forms.ToolStrip tsLookUp;
        private System.Windows.Forms.ToolStripButton tsbGenerateAll;
        private System.Windows.Forms.ToolStripButton tsbNewRow;
        private System.Windows.Forms.ToolStripButton tsbInsertRow;
        private System.Windows.Forms.ToolStripButton tsbRemoveRow;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton tsbCopy;
        private System.Windows.Forms.ToolStripButton tsbPaste;
        private System.Windows.Forms.ToolStripButton tsbInsertRows;
        private ToolStripSeparator toolStripSeparator1;
        private Button btnRemoveField;
        private Button btnAddInputField;
        private Label lblCurrentLookup;
		private TextBox txtID;
        private Button btnCancel;
        private Button btnSave;
        private Label lblName;
        private TextBox txtName;
        private Button btnClose;
        private Button btnEdit;
        private Button btnRemove;
        private Button btnAdd;
        private Button btnCopy;
        private Label lblOutputFields;
        private TreeView tvOutputFields;
        private Button btnAddOutputField;
        private Button btnExport;
        private Button btnImport;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripButton btnTableNotes;
        #endregion
        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="oEAO"></param>
        public FormDrawingParameterLookUps(EditorAppObject oEAO)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
			// With the grid's Fill auto-size mode, a FillWeight of 50 against the default of 100
			// gives the ID column about a third of the grid's width and the Name column two
			// thirds.
			dgLookUpTables.Columns.Add("ID","ID");
			dgLookUpTables.Columns.Add("Name","Name");
			dgLookUpTables.Columns["ID"].FillWeight = 50;

            // The Load handler and every later database call go through this object's DataAccess,
            // so it must be stored before the form is shown.
            m_oAppObject = oEAO;

            //Create the right-click menu for the grid.
            m_ctmGridRightClickMenu = new ContextMenu();
            // The same menu serves both Copy and Paste on the values grid. EnableEditing and
            // DisableEditing later switch its item at index 1 on or off, and
            // dgLookUpColumns_CellMouseUp shows the menu by hand.
            LookupTableUiHelper.AddCopyPasteContextMenuItems(m_ctmGridRightClickMenu, ctmGridRightClickMenu_Copy_Click, ctmGridRightClickMenu_Paste_Click, false);
            dgLookUpColumns.ContextMenu = m_ctmGridRightClickMenu;
        }
        #endregion
        #region FormAndEditorEvents

        /// <summary>
        /// InitializeForTestMode must run after LoadLookUpTablesList. That call ends in
        /// DisableEditing, which re-enables Add, Edit, Remove, Copy and Import, so running it
        /// earlier would have its changes undone.
        /// </summary>
        private void FormDrawingParameterLookUps_Load(object sender, System.EventArgs e)
		{
			// Fills the input tree for the DrawingParameter use type, using a fresh
			// InputFieldCache each time the form loads.
			LookupTableUiHelper.LoadAttributeInputTree(tvInputFields, RuleLookupUseTypes.DrawingParameter, new InputFieldCache(), m_oAppObject.DataAccess, 0);                       
            PopulateOutputFieldTreeView();
            LoadLookUpTablesList(null);
            InitializeForTestMode();
        }

        /// <summary>
        /// Refills the table list and, when tableIdToSelect has a value, asks the helper to select
        /// that table. A null value leaves the selection to the helper.
        /// </summary>
        private void LoadLookUpTablesList(int? tableIdToSelect)
        {
            // While this flag is set, dgLookUpTables_CurrentCellChanged returns at once. This
            // stops the details from being reloaded for every row that becomes current while the
            // grid is repopulated.
            m_IsLoadingLookupsList = true;

            // Only Dimensional tables with the DrawingParameter use type are listed.
            LookupTableUiHelper.LoadLookupTablesIntoGrid(m_oAppObject.DataAccess.GetRuleLookupTableNames(RuleLookupUseTypes.DrawingParameter, RuleLookupTypes.Dimensional, 0),
                dgLookUpTables, true, tableIdToSelect);

            m_IsLoadingLookupsList = false;
            // DisableEditing enables Edit, Remove, Copy and Export according to the row count, so
            // it must run after the grid has been filled.
            DisableEditing();

            // An empty list leaves nothing to show, so the editor panel is cleared instead of
            // loading a table.
            if (dgLookUpTables.Rows.Count == 0)
            {
                ClearValues();
                return;
            }

            // One explicit call loads the details for whichever row is now current. The handler
            // ignores both of its arguments, so passing null is harmless.
            dgLookUpTables_CurrentCellChanged(null, null);
        }

        /// <summary>
        /// Adds one top-level node per row of DrawingParametricParameters, ordered by BackendName.
        /// Each node's Tag holds a RuleLookupColumn template, which CreateGridColumn reads when the
        /// node is added to the grid.
        /// </summary>
        public void PopulateOutputFieldTreeView()
        {
            TreeNode oTreeNodeField;
            RuleLookupColumn oOutputField;

            DataSet paramDataSet = m_oAppObject.DataAccess.ExecuteSQLQuery("SELECT ID, BackendName, ValueType FROM DrawingParametricParameters ORDER BY BackendName");
            foreach (DataRow dr in paramDataSet.Tables[0].Rows)
            {
                
                oTreeNodeField = new TreeNode();
                oTreeNodeField.Name = dr["BackendName"].ToString();
                oTreeNodeField.Text = dr["BackendName"].ToString();

                oOutputField = new RuleLookupColumn();
                oOutputField.ID = -1;
                // btnAddInputField_Click uses the DrawingParameter column type to tell output
                // columns apart from input columns when it decides where a new input goes.
                oOutputField.ColumnType = RuleLookupColumnTypes.DrawingParameter;
                oOutputField.ParametricParameterID = Convert.ToInt32(dr["ID"]);
                oOutputField.ParametricParameterName = dr["BackendName"].ToString();
                // The ValueType column is read as an integer and cast to the enum. Convert.ToInt32
                // throws if the database value is DBNull.
                oOutputField.ParametricParameterType = (ParametricParameterValueTypes)Convert.ToInt32(dr["ValueType"]);

                oTreeNodeField.Tag = oOutputField;

                tvOutputFields.Nodes.Add(oTreeNodeField);

            }
        }

        /// <summary>
        /// Disabling the table list stops the current table from changing in the middle of an edit.
        /// The add-field buttons stay disabled here; the trees' AfterSelect handlers enable them
        /// once the user picks a node.
        /// </summary>
        private void EnableEditing()
        {
            m_IsEditing = true;

            txtName.Enabled = true;
            tvInputFields.Enabled = true;
            tvOutputFields.Enabled = true;

            btnSave.Enabled = true;
            btnCancel.Enabled = true;
            tsLookUp.Enabled = true;

            btnAdd.Enabled = false;
            btnEdit.Enabled = false;
            btnRemove.Enabled = false;
            btnCopy.Enabled = false;
            btnImport.Enabled = false;
            btnExport.Enabled = false;
            
            dgLookUpColumns.ReadOnly = false;
            dgLookUpTables.Enabled = false;
            m_ctmGridRightClickMenu.MenuItems[1].Enabled = true; // Paste

            // A DataGridView cannot hold rows without columns, so cell 0 exists whenever a row
            // exists. Selecting it gives the grid a current cell before the action buttons are
            // refreshed.
            if (dgLookUpColumns.Rows.Count > 0 ) 
                dgLookUpColumns.Rows[0].Cells[0].Selected = true;

            EnableDisableAttributeGridActions();
            txtName.Focus();
        }

        /// <summary>
        /// Reverses EnableEditing. The add-field buttons are disabled explicitly because the
        /// AfterSelect handlers may have enabled them during the edit. Add and Import are always
        /// re-enabled.
        /// </summary>
        private void DisableEditing()
        {
            m_IsEditing = false;

            txtName.Enabled = false;
            tvInputFields.Enabled = false;
            tvOutputFields.Enabled = false;

            btnSave.Enabled = false;
            btnCancel.Enabled = false;

            btnAddInputField.Enabled = false;
            btnAddOutputField.Enabled = false;

            btnAdd.Enabled = true;
            // One boolean is assigned to four buttons, so Edit, Remove, Copy and Export are usable
            // only when the list has at least one table.
            btnEdit.Enabled = btnRemove.Enabled = btnCopy.Enabled = btnExport.Enabled = dgLookUpTables.Rows.Count > 0;
            btnImport.Enabled = true;

            dgLookUpTables.Enabled = true;
            dgLookUpColumns.ReadOnly = true;
            tvInputFields.CollapseAll();
            tvOutputFields.CollapseAll();

            m_ctmGridRightClickMenu.MenuItems[1].Enabled = false; // Paste

            EnableDisableAttributeGridActions();
        }

        /// <summary>
        /// Resets the editor panel and the notes state. LoadLookUpDetails only ever switches the
        /// notes icon to the has-notes image, so it relies on this method to restore the no-notes
        /// image.
        /// </summary>
        private void ClearValues()
        {
            _lastLoadedLookup = null;
            _notesForNewTable = null;
            // The icon shows that there are no notes until a loaded table proves otherwise.
            btnTableNotes.Image = Properties.Resources.XPNoNotes;
            txtName.Text = "";
            txtID.Text = "";
            // The selection is cleared before the columns and rows are removed.
            dgLookUpColumns.ClearSelection();
            dgLookUpColumns.Columns.Clear();
            dgLookUpColumns.Rows.Clear();
            
            EnableDisableAttributeGridActions();
        }

        /// <summary>
        /// Every grid action button, the remove-field button among them, is refreshed from the
        /// grid's current state in a single call, so callers run this after any change to the grid
        /// or its selection.
        /// </summary>
        private void EnableDisableAttributeGridActions()
        {
            LookupTableUiHelper.EnableDisableAttributeGridActions(dgLookUpColumns, btnRemoveField, tsbRemoveRow, tsbNewRow, tsbInsertRow, tsbGenerateAll, 
                tsbCopy, tsbPaste, tsbInsertRows, null);
        }

        #endregion

		#region Left Area Of Form (Toolbar, Control Buttons)

		/// <summary>
		/// The empty ID box left by ClearValues is what SaveLookUp and btnTableNotes_Click treat as
		/// a new table. No lock is taken because the table has no ID yet.
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			ClearValues();
			EnableEditing();
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
            // If the grid's edit-state check fails, nothing is saved and the form stays in editing
            // mode.
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            int nTableId = SaveLookUp();
            // SaveLookUp returns 0 on any failure. In that case the lock is kept and editing
            // continues so the user can correct the data.
            if (nTableId > 0)
            {
                ProcessUnLock();
                DisableEditing();
                // Reloading with the saved ID puts the saved table back as the selected row. For a
                // new table, this ID is the one the database assigned.
                LoadLookUpTablesList(nTableId);
            }
        }

        /// <summary>
        /// Validates and saves the current lookup.
        /// </summary>
        private int SaveLookUp()
        {
            // An empty ID box means a new table, and ID 0 is passed to name validation. Otherwise
            // the box text is parsed as the ID of the existing table.
            var lookupIsNew = txtID.Text.Length == 0;
            var lookupID = lookupIsNew ? 0 : int.Parse(txtID.Text);
            var lookupName = txtName.Text;

            RuleLookupAttrRecordList recordList = null;
            // The name is validated first, and the grid is validated only when the name passes, so
            // the user sees one message at a time. recordList is assigned only by the grid
            // validation; every failed check returns before recordList is used.
            var validationMessage = LookupTableHelper.ValidateLookupTableName(m_oAppObject.DataAccess, lookupName, lookupID, RuleLookupUseTypes.DrawingParameter, 0);
            if (String.IsNullOrEmpty(validationMessage))
            {
                validationMessage = LookupTableUiHelper.ValidateNonDimLookupGrid(dgLookUpColumns, RuleLookupUseTypes.DrawingParameter, !lookupIsNew, out recordList);
            }

            if (!String.IsNullOrEmpty(validationMessage))
            {
                MessageBox.Show(validationMessage, this.Text, MessageBoxButtons.OK);
                // Both callers, btnSave_Click and FormDrawingParameterLookUps_FormClosing, treat a
                // result that is not above 0 as a failed save.
                return 0;
            }

            try
            {
                // For a new table the pending _notesForNewTable is supplied. For an existing table
                // the parent of the previously loaded record list is supplied. The result is
                // passed to SaveNonDimLookup as notesChanged.
                var notesChanged = DimensionalLookupsControl.PrepareNotesForSave(recordList.ParentLookup, _lastLoadedLookup?.ParentLookup, !lookupIsNew, _notesForNewTable);

                LookupTableHelper.SaveNonDimLookup(m_oAppObject.DataAccess, m_oAppObject.ChangeControl, recordList, lookupName, lookupID, notesChanged, out var columnChanges);

                // The notes button also reads this field, so after a save it refers to the stored
                // record.
                _lastLoadedLookup = recordList; // update this to have correct dbase IDs

                // When the save reports changed columns, the user is shown a reminder message
                // after the save.
                if (columnChanges)
                {
                    MessageBox.Show(this, TemplatesLogicCore.Strings.MessageUpdateScriptAfterLookupEdit, this.Text, MessageBoxButtons.OK);
                }

                // For a new table this ID is read back from recordList after the save, and the
                // caller uses it to reselect the row.
                return recordList.ParentLookup.ID;
            }
            catch (Exception oUnexpectedException)
            {
                using (ErrorHandler oHandler = new ErrorHandler(this.Icon, oUnexpectedException))
                {
                    oHandler.ShowDialog(this);
                }

                return 0;
            }
        }

		private void tvInputFields_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
            // The add-input button is enabled only when the helper reports that the selected node
            // is a field.
            btnAddInputField.Enabled = LookupTableUiHelper.SelectedNodeIsField(tvInputFields);
		}

		/// <summary>
		/// Input columns must stay in front of every output column. Example: for a grid with
		/// columns InputA, InputB and OutA, the loop counts 2, so the new input is inserted at
		/// index 2, just before OutA.
		/// </summary>
		private void btnAddInputField_Click(object sender, System.EventArgs e)
		{
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            int currentInputFieldPosition = 0;

            if (tvInputFields.SelectedNode == null)
                return;

            // A field already in the grid is refused with a message instead of being added a
            // second time.
            if (LookupTableUiHelper.GridHasColumn(dgLookUpColumns, tvInputFields.SelectedNode))
            {
                System.Windows.Forms.MessageBox.Show("This value is already present in the lookup.", "Add/Edit Lookups",
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None);
                return;
            }

            var column = LookupTableUiHelper.CreateGridColumn(m_oAppObject.DataAccess, (RuleLookupColumn)tvInputFields.SelectedNode.Tag);

            // Every column's Tag is cast to RuleLookupColumn, so each column placed in this grid
            // has to carry one.
            foreach (DataGridViewColumn col in dgLookUpColumns.Columns)
            {
                // The nature of the two list boxes require that any inputs be before any outputs on the grid.
                if (((RuleLookupColumn)col.Tag).ColumnType != RuleLookupColumnTypes.DrawingParameter)
                    ++currentInputFieldPosition;
            }

            dgLookUpColumns.Columns.Insert(currentInputFieldPosition, column);
            EnableDisableAttributeGridActions();
        }
		#endregion

		#region Right Area Of the Form(Combination Grid)

		/// <summary>
		/// The numeric helper handles the error first. If the exception is still flagged to be
		/// thrown, the bad cell is emptied and the edit is cancelled, so the grid does not show its
		/// default error dialog.
		/// </summary>
		private void dgLookUpColumns_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
            DataGridViewHelper.HandleNumericDataError(sender, e);
            if (e.ThrowException)
			{
				dgLookUpColumns.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = null;
				e.Cancel = true;
				e.ThrowException = false;
			}
		}
  		
		/// <summary>
		/// The grid does not let the user add rows itself, so new rows come from this button,
		/// Insert Row, pasting and Generate All.
		/// </summary>
		private void tsbNewRow_Click(object sender, System.EventArgs e)
		{
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

			dgLookUpColumns.Rows.Add();
			EnableDisableAttributeGridActions();
		}
		#endregion

		#region Right Area Of the Form (LookUp Values)

		/// <summary>
		/// Clears the panel, then loads the selected table from the database into the ID box, name
		/// box, notes icon and grid. It returns the distinct validation messages found while
		/// filling the grid. Example: the errors "X", "X" and "Y" produce the list "X", "Y". When
		/// no table is selected, the result is an empty list.
		/// </summary>
		private List<string> LoadLookUpDetails()
		{
			ClearValues();
		    var validationMessages = new List<string>();

            // Get the ID and Name of the selected lookup table.
            NameID oTable = GetSelectedTableID();
			if (oTable != null)
			{
                //// Store the Info in the text boxes
                var lookUpAttrRecordList = m_oAppObject.DataAccess.GetRuleLookupAttributeRecordList(oTable.ID, RuleLookupUseTypes.DrawingParameter);
                // The icon only ever changes to the has-notes image here, which is why ClearValues
                // resets it first.
                if (!String.IsNullOrWhiteSpace(lookUpAttrRecordList.ParentLookup.TableNotes))
                {
                    btnTableNotes.Image = Properties.Resources.XPNotes;
                }
                txtID .Text = lookUpAttrRecordList.ParentLookup.ID.ToString();
				txtName.Text = lookUpAttrRecordList.ParentLookup.Name;
				// Fill the grid with the combination values for the lookup.
				var validationErrors = LookupTableUiHelper.LoadNonDimLookupIntoGrid(m_oAppObject.DataAccess, dgLookUpColumns, lookUpAttrRecordList, null);
                // Stored only after the grid has been filled, so notes and saves refer to the
                // table that is now shown.
                _lastLoadedLookup = lookUpAttrRecordList;

                foreach (var validationError in validationErrors)
                {
                    if (!validationMessages.Contains(validationError.Message))
                    {
                        validationMessages.Add(validationError.Message);
                    }
                }

                EnableDisableAttributeGridActions();
            }

            return validationMessages;
		}

		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// Closing goes through FormDrawingParameterLookUps_FormClosing, which asks about
			// unsaved edits.
			this.Close();
        }

		#endregion
  
		#region Table Grid Events

		private void dgLookUpTables_CurrentCellChanged(object sender, System.EventArgs e)
		{
            // The flag is set only while LoadLookUpTablesList refills the grid. That method makes
            // one direct call to this handler afterwards.
            if (m_IsLoadingLookupsList)
            {
                return;
            }

            LoadLookupTable();
        }

        /// <summary>
        /// Loads the selected table and warns about any invalid values it contains. Example: the
        /// messages "A" and "B" become the header line followed by "A\r\nB\r\n".
        /// </summary>
        private void LoadLookupTable()
        {
            var validationMessages = LoadLookUpDetails();

            if (validationMessages != null && validationMessages.Count > 0)
            {
                var message = "The selected lookup contains some values that are no longer valid.\r\n\r\n";
                foreach (var validationMessage in validationMessages)
                {
                    message = message + validationMessage + "\r\n";
                }

                ZALDETIABox.Show(message, this.Text, MessageBoxButtons.OK, SystemIcons.Warning, true, this);
            }
        }

        private NameID GetSelectedTableID()
        {
            // Callers treat a null result as meaning that no table is selected.
            return LookupTableUiHelper.GetCurrentTable(dgLookUpTables);
        }

        #endregion
        #region Button Events

        /// <summary>
        /// The lock is taken before anything else, and the table is then reloaded from the database
        /// so the edit starts from the stored data. If the lock cannot be taken, nothing changes.
        /// ProcessLock itself rejects a null or unsaved selection.
        /// </summary>
        private void btnEdit_Click(object sender, System.EventArgs e)
		{
            var selectedTable = GetSelectedTableID();
			if (ProcessLock(selectedTable))
            {
                LoadLookupTable();
                EnableEditing();
            }
        }

		private void btnRemove_Click(object sender, System.EventArgs e)
		{
            NameID oTable = GetSelectedTableID();
            if (oTable == null)
            {
                return;
            }

			// The lock is taken before the confirmation question. The finally block releases it
			// whether the user answers No, the removal is refused, or an exception occurs.
			if (ProcessLock(oTable))
            {
                try
                {
                    if (MessageBox.Show("Are you sure you want to remove the " + oTable.Name + " lookup?", "Add/Edit Lookups",
                        MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.Yes)
                    {
                        // The list is reloaded only when the table was actually deleted.
                        if (RemoveLookUp(oTable.ID))
                        {
                            LoadLookUpTablesList(null);
                        }
                    }
                }
                finally
                {
                    ProcessUnLock();
                }
            }
        }

		/// <summary>
		/// Returns true only when no rule uses the table and DeleteLookup returns without throwing.
		/// A table in use is refused with a message and left in place.
		/// </summary>
		private bool RemoveLookUp(int nTableId)
		{
			bool bRemoved = false;

            if (!m_oAppObject.DataAccess.IsDrawingParameterLookupInUseByRule(nTableId))
            {
                LookupTableHelper.DeleteLookup(m_oAppObject.DataAccess, m_oAppObject.ChangeControl, nTableId, RuleLookupUseTypes.DrawingParameter);
                bRemoved = true;
            }
			else
                System.Windows.Forms.MessageBox.Show("This lookup is currently in use by a rule.  Please remove this lookup from any rules before removing.");

			return bRemoved;
        }

		#endregion

		private void tvOutputFields_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
            // Every node in the output tree is a field node added by PopulateOutputFieldTreeView,
            // so any selection can enable the add button.
            btnAddOutputField.Enabled = true;
        }

		/// <summary>
		/// Output columns always go to the end of the grid, which keeps the inputs-before-outputs
		/// order that btnAddInputField_Click relies on.
		/// </summary>
		private void btnAddOutputField_Click(object sender, System.EventArgs e)
		{
			if (tvOutputFields.SelectedNode == null) 
                return;

            if (LookupTableUiHelper.GridHasColumn(dgLookUpColumns, tvOutputFields.SelectedNode))
            {
                System.Windows.Forms.MessageBox.Show("This value is already present in the lookup.", "Add/Edit Lookups",
                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None);
                return;
            }

            var column = LookupTableUiHelper.CreateGridColumn(m_oAppObject.DataAccess, (RuleLookupColumn)tvOutputFields.SelectedNode.Tag);

            // Append the new output column at the end of the grid
            dgLookUpColumns.Columns.Insert(dgLookUpColumns.Columns.Count, column);
            EnableDisableAttributeGridActions();
        }

        private void dgLookUpColumns_MouseDown(object sender, MouseEventArgs e)
        {
            // The helper adjusts the grid's selection mode for where the mouse was pressed, and
            // the buttons are then refreshed to match the new selection.
            DataGridViewHelper.SetSelectionModeOnMouseDown(dgLookUpColumns, e, true);
            EnableDisableAttributeGridActions();
        }

        private void dgLookUpColumns_CurrentCellChanged(object sender, EventArgs e)
        {
            // The selection mode is adjusted for the new current cell before the action buttons
            // are refreshed.
            DataGridViewHelper.SetSelectionModeOnCurrentCellChanged(dgLookUpColumns);
            EnableDisableAttributeGridActions();
        }

        private void tsbRemoveRow_Click(object sender, EventArgs e)
        {
            // Removes the selected rows through the helper, then refreshes the action buttons.
            DataGridViewHelper.RemoveSelectedRows(dgLookUpColumns);
            EnableDisableAttributeGridActions();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Passes true to the grid edit-state check, where Save passes false. If the check
            // fails, the form stays in editing mode.
            if (DataGridViewHelper.CheckGridEditState(dgLookUpColumns, true))
            {
                ProcessUnLock();
                // Reloads whichever table is selected in the list, which discards every unsaved
                // change. For a table that was being added or copied, this shows the selected list
                // row instead.
                LoadLookUpDetails();
                DisableEditing();
            }
        }

        private void tsbInsertRow_Click(object sender, EventArgs e)
        {
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            // The helper inserts the new row; the action buttons are then refreshed.
            DataGridViewHelper.InsertRow(dgLookUpColumns);
            EnableDisableAttributeGridActions();
        }

		/// <summary>
		/// Clearing the ID makes the next save create a new table from the copied grid content. No
		/// lock is taken, because the original table is not changed. Example: a 45-character name
		/// plus the 8-character prefix gives 53 characters, which is cut to 50. _lastLoadedLookup
		/// still refers to the source table when the copy is saved.
		/// </summary>
		private void btnCopy_Click(object sender, System.EventArgs e)
		{
			txtID.Text = string.Empty;
            string newName = "Copy of " + txtName.Text;
            if (newName.Length > 50) 
                newName = newName.Substring(0, 50);

            txtName.Text = newName;
			EnableEditing();
		}

        //Add Import/Export Functionality.
        private void btnExport_Click(object sender, EventArgs e)
        {
            NameID selectedRecord = GetSelectedTableID();

            // Each row's DataBoundItem is cast to NameID, so the rows of the list grid must be
            // bound to NameID objects.
            List<NameID> records = new List<NameID>(dgLookUpTables.Rows.Count);
            foreach (DataGridViewRow row in dgLookUpTables.Rows)
            {
                records.Add((NameID)row.DataBoundItem);
            }

            LookupTableExportWindow dialog = new LookupTableExportWindow();
            dialog.Initialize(records, selectedRecord, RuleLookupUseTypes.DrawingParameter);
            UIHelper.SetWPFWindowWithWinFormsParentWindow(dialog, this);
            WPFWindowWrapper.SetIconFromWinFormsIcon(dialog, this.Icon);

            // WPF's ShowDialog returns a nullable bool, so comparing with true treats both false
            // and null as a cancelled dialog.
            if (dialog.ShowDialog() == true)
            {
                var manager = CreateImportExportManager();
                // The chosen values are copied into locals before the lambda runs. The background
                // worker then reads these locals instead of the closed dialog.
                var chosenFilePath = dialog.ChosenFilePath;
                var chosenRecords = dialog.ChosenRecords;

                DoImportExport(true, (worker, workerArgs) =>
                {
                    manager.SetWorker((BackgroundWorker)worker);
                    // The string result becomes the progress dialog's Result, which DoImportExport
                    // shows to the user when it is not null.
                    workerArgs.Result = manager.ExportLookupTables(chosenRecords, chosenFilePath);
                });
            }
        }

        private void btnImport_Click(object sender, EventArgs e)
        {
            NameID selectedRecord = GetSelectedTableID();

            LookupTableImportWindow dialog = new LookupTableImportWindow();
            // The dialog is only told whether a table is selected. The replace-single action uses
            // selectedRecord as it was captured before the dialog opened.
            dialog.Initialize(selectedRecord != null);
            UIHelper.SetWPFWindowWithWinFormsParentWindow(dialog, this);
            WPFWindowWrapper.SetIconFromWinFormsIcon(dialog, this.Icon);

            if (dialog.ShowDialog() == true)
            {
                var manager = CreateImportExportManager();
                var chosenFilePath = dialog.ChosenFilePath;
                var chosenFilePaths = dialog.ChosenFilePaths;
                // Each action starts its own import on the worker. An action that matches no case
                // starts nothing.
                switch (dialog.ChosenAction)
                {
                    case LookupTableImportWindow.LookupTableImportActions.AddNew:
                        DoImportExport(false, (worker, workerArgs) =>
                        {
                            manager.SetWorker((BackgroundWorker)worker);
                            workerArgs.Result = manager.ImportNewLookupTables(chosenFilePaths);
                        });
                        break;
                    case LookupTableImportWindow.LookupTableImportActions.ReplaceSingleSelected:
                        DoImportExport(false, (worker, workerArgs) =>
                        {
                            manager.SetWorker((BackgroundWorker)worker);
                            workerArgs.Result = manager.ImportReplaceLookupTable(chosenFilePath, selectedRecord);
                        });
                        break;
                    case LookupTableImportWindow.LookupTableImportActions.ReplaceMultipleByName:
                        DoImportExport(false, (worker, workerArgs) =>
                        {
                            manager.SetWorker((BackgroundWorker)worker);
                            workerArgs.Result = manager.ImportReplaceLookupTablesByName(chosenFilePaths);
                        });
                        break;
                }
            }
        }

        private LookupTableImportExportManager CreateImportExportManager()
        {
            // The manager is built for the DrawingParameter use type and the Dimensional table
            // type. It receives the user's identity and the clipboard delegates below.
            return new LookupTableImportExportManager(RuleLookupUseTypes.DrawingParameter, RuleLookupTypes.Dimensional,
                m_oAppObject.ChangeControl, m_oAppObject.UserID, m_oAppObject.UserName,
                m_oAppObject.DataAccess, GetClipboardText, SetClipboardText);
        }

        //We need these GetClipboard and SetClipboard functions because the WPF formatting operations are done on a different thread.
        //So it complains about not being STA
        //We can instead do Invoke calls. So, since our setting the clipboard needs to done on that thread, provide this delegate and pass it in.
        private void SetClipboardText(string text)
        {
            // Invoke blocks the worker thread until the UI thread has run the delegate, so the
            // clipboard is set before this method returns.
            this.Invoke((Action)(() =>
            {
                LookupTableUiHelper.SetClipboardText(text);
            }));
        }
        private string GetClipboardText()
        {
            string text = null;
            // Because Invoke runs synchronously, the local variable has been assigned before it is
            // returned to the worker.
            this.Invoke((Action)(() =>
            {
                text = LookupTableUiHelper.GetClipboardText();
            }));
            return text;
        }

        /// <summary>
        /// Runs the handler in the progress dialog's dialog mode, with a progress bar and a Cancel
        /// button. After a successful run, a non-null result string is shown. After a failure that
        /// carries an error, the exception message is shown, and for an import the user is also
        /// told that some tables may already have been saved. A run that ends without success or
        /// error shows nothing.
        /// </summary>
        private void DoImportExport(bool export, DoWorkEventHandler handler)
        {
            var startDialogMessage = export ? "Starting export" : "Starting import";
            var dialogTitle = export ? "Export Lookup Tables" : "Import Lookup Tables";

            ProgressDialog dialog = new ProgressDialog();
            dialog.ShowProgressBar = true;
            dialog.ShowCancelButton = true;
            dialog.DialogText = startDialogMessage;
            dialog.RunInDialogMode = true;
            dialog.DialogModeWorkHandler = handler;
            UIHelper.SetWPFWindowWithWinFormsParentWindow(dialog, this);

            if (dialog.ShowDialog() == true)
            {
                
                // A null result means the run had nothing to report.
                var message = (string)dialog.Result;
                if (message != null)
                {
                    using (ZALDETIAMessageBox messageBox = new ZALDETIAMessageBox(message, dialogTitle, MessageBoxButtons.OK, SystemIcons.Error, true))
                    {
                        messageBox.ShowDialog();
                    }
                }
            }
            else if (dialog.Error != null)
            {
                var message = export ?
                    "Failed due to an unhandled exception." + Environment.NewLine + Environment.NewLine + dialog.Error.Message :
                    "Failed due to an unhandled exception. Depending on when the error happened, some lookup tables may have been saved. Review your lookup tables and check for invalid data." + Environment.NewLine + Environment.NewLine + dialog.Error.Message;
                using (ZALDETIAMessageBox messageBox = new ZALDETIAMessageBox(message, dialogTitle, MessageBoxButtons.OK, SystemIcons.Error, true))
                {
                    messageBox.ShowDialog();
                }
            }

            // After an import the list is always reloaded, whatever the outcome, because tables
            // may have changed even when the run failed or was cancelled.
            if (!export)
            {
                LoadLookUpTablesList(null);
            }
        }

        #region CopyAndPasteFunctions
        /// <summary>
        /// Copy from the grid
        /// </summary>
        private void tsbCopy_Click(object sender, System.EventArgs e)
        {
            DoCopy(new GridCopyPasteEventArgs(dgLookUpColumns, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Copy));
        }

        /// <summary>
        /// Paste to the grid
        /// </summary>
        private void tsbPaste_Click(object sender, System.EventArgs e)
        {
            DoPaste(new GridCopyPasteEventArgs(dgLookUpColumns, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Paste));
        }

        /// <summary>
        /// Insert rows from the clipboard
        /// </summary>
        private void tsbInsertRows_Click(object sender, System.EventArgs e)
        {
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            DoPaste(new GridCopyPasteEventArgs(dgLookUpColumns, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.InsertCopiedRows));
        }

        /// <summary>
        /// Copy the selection of the grid to the clipboard
        /// </summary>
        private void DoCopy(GridCopyPasteEventArgs e)
        {
            // Only DataGridView controls are handled; any other grid type is ignored.
            if (e.GridControlType == GridControlTypes.DataGridView)
            {
                TormeVex.DataGridViewCopyPasteManager.CopySelectedToClipboard((System.Windows.Forms.DataGridView)e.GridControl);
            }
        }

        /// <summary>
        /// Paste or insert the clipboard contents into the grid
        /// </summary>
        private void DoPaste(GridCopyPasteEventArgs e)
        {
            if (e.GridControlType == GridControlTypes.DataGridView)
            {
                TormeVex.DataGridViewCopyPasteManager oManager = new TormeVex.DataGridViewCopyPasteManager();
                // The second argument is true only for InsertCopiedRows, which turns the paste
                // into an insertion of new rows.
                oManager.PasteClipboard((System.Windows.Forms.DataGridView)e.GridControl, e.FuntionType == GridCopyPasteFunctionTypes.InsertCopiedRows);
            }
            // The buttons are refreshed after every paste request, whatever the grid type.
            EnableDisableAttributeGridActions();
        }
        #endregion CopyAndPasteFunctions

        /// <summary>
        /// The finally block restores the normal cursor even when the method returns early with a
        /// message. After combinations are generated, the first row's last cell is selected so the
        /// grid has a current cell.
        /// </summary>
        private void tsbGenerateAll_Click(object sender, EventArgs e)
        {
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            try
            {
                Cursor = Cursors.WaitCursor;
                // A non-empty result from the helper means no combinations were generated, and the
                // method stops after showing the message.
                var message = LookupTableUiHelper.GenerateCombinations(dgLookUpColumns, null);
                if (!String.IsNullOrEmpty(message))
                {
                    MessageBox.Show(this, message, "Generate Rows");
                    return;
                }
            }
            finally
            {
                Cursor = Cursors.Default;
            }

            if (dgLookUpColumns.Rows.Count > 0)
            {
                dgLookUpColumns.Rows[0].Cells[dgLookUpColumns.Columns.Count - 1].Selected = true;
            }
            EnableDisableAttributeGridActions();
        }

        private void btnRemoveField_Click(object sender, EventArgs e)
        {
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            // The helper may refuse to remove the column and return the reason, which is then
            // shown to the user.
            var validationMessage = LookupTableUiHelper.TryRemoveSelectedColumn(dgLookUpColumns);
            if (!String.IsNullOrEmpty(validationMessage))
            {
                MessageBox.Show(validationMessage, Strings.RemoveColumnPopupCaption, MessageBoxButtons.OK);
            }
            EnableDisableAttributeGridActions();
        }

        private void dgLookUpColumns_KeyDown(object sender, KeyEventArgs e)
        {
            // Outside editing mode the grid is read-only, and both paste and the delete helper are
            // skipped.
            if (dgLookUpColumns.ReadOnly)
            {
                return;
            }

            // The comparison requires Control alone, so Ctrl+Shift+V does not paste. Every key
            // still reaches the delete helper afterwards.
            if (e.Modifiers == Keys.Control && e.KeyCode == Keys.V)
            {
                DoPaste(new GridCopyPasteEventArgs(dgLookUpColumns, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Paste));
            }

            DataGridViewHelper.HandleDeleteKeyDown(sender, e);
        }

        private void ctmGridRightClickMenu_Copy_Click(object sender, EventArgs e)
        {
            // Copy is allowed in both modes; only paste checks whether the grid is read-only.
            DoCopy(new GridCopyPasteEventArgs(dgLookUpColumns, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Copy));
        }

        private void ctmGridRightClickMenu_Paste_Click(object sender, EventArgs e)
        {
            if (dgLookUpColumns.ReadOnly)
            {
                return;
            }

            DoPaste(new GridCopyPasteEventArgs(dgLookUpColumns, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Paste));
        }

        private void dgLookUpColumns_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header cells report index -1, so only clicks on real cells move the current cell.
            if (e.Button == MouseButtons.Right && e.ColumnIndex >= 0 && e.RowIndex >= 0)
            {
                //Before the Context Menu Strip pops up, we have to make sure the active cell is set.
                dgLookUpColumns.CurrentCell = dgLookUpColumns[e.ColumnIndex, e.RowIndex];
            }
        }

        /// <summary>
        /// Used in lieu of "ContextMenuStripNeeded" so the context menu stays enabled while in editing mode.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgLookUpColumns_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // The form's own menu is shown only when the edit control would not show its own
                // context menu.
                if (!DataGridViewHelper.WillEditControlShowContextMenu(dgLookUpColumns))
                {
                    m_ctmGridRightClickMenu.Show((Control)sender, e.Location);
                }
            }
        }

        private void dgLookUpColumns_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // The helper sorts the grid when a header is clicked, and the SortCompare handler
            // below supplies the comparison.
            LookupTableUiHelper.SortOnGridColumnHeaderClick(dgLookUpColumns, null, null);
        }

        private void dgLookUpColumns_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            // Rows are compared by the helper using the values the grid displays.
            LookupTableUiHelper.SortByDisplayValues(dgLookUpColumns, e);
        }

        /// <summary>
        /// Event handler for the Form Closing event
        /// </summary>
        private void FormDrawingParameterLookUps_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            // Closing goes ahead unless this stays false. A prompt appears only in editing mode.
            // Yes saves and then unlocks, and a failed save keeps the form open with the lock
            // still held. No discards the changes and unlocks. Cancel keeps the form open.
            bool value = true;
            // This result is read only inside the editing branch.
            DialogResult result = DialogResult.Cancel;
            if (m_IsEditing)
            {
                result = MessageBox.Show("You are currently editing a lookup.  Would you like to save your changes?", "Add/Edit Lookups",
                    MessageBoxButtons.YesNoCancel, MessageBoxIcon.None);

                if (result == DialogResult.Yes)
                {
                    if (DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
                    {
                        if (SaveLookUp() > 0)
                        {
                            ProcessUnLock();
                            value = true;
                        }
                        else
                            value = false;
                    }
                    else
                        value = false;
                }
                else if (result == DialogResult.No)
                {
                    if (DataGridViewHelper.CheckGridEditState(dgLookUpColumns, true))
                    {
                        ProcessUnLock();
                        value = true;
                    }
                    else
                        value = false;
                }
                else if (result == DialogResult.Cancel)
                    value = false;
            }

            if (!value)
                e.Cancel = true;
        }

        /// <summary>
        /// When an output field is double clicked, add it to the lookup.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tvOutputFields_DoubleClick(object sender, System.EventArgs e)
        {
            // Requiring the button to be enabled stops a double-click from adding a field outside
            // editing mode, because DisableEditing disables the add buttons.
            if (tvOutputFields.SelectedNode != null
                && btnAddOutputField.Enabled)
            {
                btnAddOutputField_Click(sender, e);
            }
        }

        /// <summary>
        /// When an input field is double clicked, add it to the lookup.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tvInputFields_DoubleClick(object sender, System.EventArgs e)
        {
            // The button is enabled only for field nodes during editing, so double-clicking a node
            // that is not a field does nothing.
            if (tvInputFields.SelectedNode != null
                && btnAddInputField.Enabled)
            {
                btnAddInputField_Click(sender, e);
            }
        }

        /// <summary>
        /// Releases any lock already held, then refuses a null selection or an ID that is not
        /// positive, such as an unsaved table. The lock object is created here and then acquired
        /// through LockUIExtensions. If that fails, the field is reset to null and false is
        /// returned.
        /// </summary>
        private bool ProcessLock(NameID selectedTableID)
        {
            if (m_oLock != null)
                ProcessUnLock();

            if (selectedTableID == null || selectedTableID.ID <= 0)
                return false;

            m_oLock = LockHelper.CreateDrawingParameterLookupTable(selectedTableID.ID, m_oAppObject.UserID, m_oAppObject.UserName);

            if (!LockUIExtensions.ProcessLock(m_oLock, m_oAppObject.DataAccess, false))
            {
                m_oLock = null;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Returns true when no lock was held or when the release succeeded. A failed release
        /// returns false and keeps the lock in m_oLock. Every call in this form discards the
        /// result.
        /// </summary>
        private bool ProcessUnLock()
        {
            bool value = false;

            if (m_oLock != null)
            {
                if (LockUIExtensions.ProcessUnLock(m_oLock, m_oAppObject.DataAccess))
                {
                    m_oLock = null;
                    value = true;
                }
            }
            else
                value = true;

            return value;
        }

        private void InitializeForTestMode()
        {
            // Only these five buttons are turned off. Export keeps the state that DisableEditing
            // gave it.
            if (m_oAppObject.IsTestOnlyMode)
            {
                btnAdd.Enabled = false;
                btnEdit.Enabled = false;
                btnRemove.Enabled = false;
                btnCopy.Enabled = false;
                btnImport.Enabled = false;
            }
        }

        private void dgLookUpTables_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Sorting can change which row is current, so the details are reloaded right
            // afterwards. The handler ignores its sender, so the argument passed there has no
            // effect.
            LookupTableUiHelper.SortOnNameIDPairsGridColumnHeaderClick(dgLookUpTables, e.ColumnIndex);
            dgLookUpTables_CurrentCellChanged(dgLookUpColumns, new EventArgs());
        }

        private void btnTableNotes_Click(object sender, EventArgs e)
        {
            if (!DataGridViewHelper.CheckGridEditState(dgLookUpColumns, false))
            {
                return;
            }

            // An empty ID box marks a table that has not been saved yet.
            var lookupIsNew = !(txtID.Text.Length > 0);

            // The notes are editable as new-table notes only while editing a table with no ID.
            // Passing _notesForNewTable by ref lets the dialog change the pending notes.
            DimensionalLookupsControl.DisplayTableNotes(false, m_IsEditing && lookupIsNew, ref _notesForNewTable, _lastLoadedLookup?.ParentLookup, m_oAppObject, this, btnTableNotes);
        }

        protected override void Dispose(bool disposing)
        {
            // Only on an explicit dispose is the components container released, before the base
            // form disposes itself.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //NOTE: the Initialize and Dispose functions are necessary for the UI designer.
        #region WindowsFormDesignerGenerated Code
        /// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDrawingParameterLookUps));
            this.tsbGenerateAll = new System.Windows.Forms.ToolStripButton();
            this.btnRemoveField = new System.Windows.Forms.Button();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.dgLookUpTables = new System.Windows.Forms.DataGridView();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnAddOutputField = new System.Windows.Forms.Button();
            this.lblOutputFields = new System.Windows.Forms.Label();
            this.tvOutputFields = new System.Windows.Forms.TreeView();
            this.tsLookUp = new System.Windows.Forms.ToolStrip();
            this.tsbNewRow = new System.Windows.Forms.ToolStripButton();
            this.tsbInsertRow = new System.Windows.Forms.ToolStripButton();
            this.tsbRemoveRow = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbCopy = new System.Windows.Forms.ToolStripButton();
            this.tsbPaste = new System.Windows.Forms.ToolStripButton();
            this.tsbInsertRows = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnTableNotes = new System.Windows.Forms.ToolStripButton();
            this.btnAddInputField = new System.Windows.Forms.Button();
            this.lblCurrentLookup = new System.Windows.Forms.Label();
            this.dgLookUpColumns = new System.Windows.Forms.DataGridView();
            this.tvInputFields = new System.Windows.Forms.TreeView();
            this.lblInputFields = new System.Windows.Forms.Label();
            this.ldlID = new System.Windows.Forms.Label();
            this.txtID = new System.Windows.Forms.TextBox();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.lblName = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnCopy = new System.Windows.Forms.Button();
            this.btnExport = new System.Windows.Forms.Button();
            this.btnImport = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUpTables)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.tsLookUp.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUpColumns)).BeginInit();
            this.SuspendLayout();
            // 
            // tsbGenerateAll
            // 
            resources.ApplyResources(this.tsbGenerateAll, "tsbGenerateAll");
            this.tsbGenerateAll.Name = "tsbGenerateAll";
            this.tsbGenerateAll.Click += new System.EventHandler(this.tsbGenerateAll_Click);
            // 
            // btnRemoveField
            // 
            resources.ApplyResources(this.btnRemoveField, "btnRemoveField");
            this.btnRemoveField.Name = "btnRemoveField";
            this.btnRemoveField.UseVisualStyleBackColor = true;
            this.btnRemoveField.Click += new System.EventHandler(this.btnRemoveField_Click);
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.dgLookUpTables);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.groupBox1);
            this.splitContainer1.TabStop = false;
            // 
            // dgLookUpTables
            // 
            this.dgLookUpTables.AllowUserToAddRows = false;
            this.dgLookUpTables.AllowUserToDeleteRows = false;
            this.dgLookUpTables.AllowUserToResizeRows = false;
            this.dgLookUpTables.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgLookUpTables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            resources.ApplyResources(this.dgLookUpTables, "dgLookUpTables");
            this.dgLookUpTables.MultiSelect = false;
            this.dgLookUpTables.Name = "dgLookUpTables";
            this.dgLookUpTables.ReadOnly = true;
            this.dgLookUpTables.RowHeadersVisible = false;
            this.dgLookUpTables.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgLookUpTables.ShowEditingIcon = false;
            this.dgLookUpTables.ShowRowErrors = false;
            this.dgLookUpTables.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUpTables_ColumnHeaderMouseClick);
            this.dgLookUpTables.CurrentCellChanged += new System.EventHandler(this.dgLookUpTables_CurrentCellChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnAddOutputField);
            this.groupBox1.Controls.Add(this.lblOutputFields);
            this.groupBox1.Controls.Add(this.tvOutputFields);
            this.groupBox1.Controls.Add(this.tsLookUp);
            this.groupBox1.Controls.Add(this.btnRemoveField);
            this.groupBox1.Controls.Add(this.btnAddInputField);
            this.groupBox1.Controls.Add(this.lblCurrentLookup);
            this.groupBox1.Controls.Add(this.dgLookUpColumns);
            this.groupBox1.Controls.Add(this.tvInputFields);
            this.groupBox1.Controls.Add(this.lblInputFields);
            this.groupBox1.Controls.Add(this.ldlID);
            this.groupBox1.Controls.Add(this.txtID);
            this.groupBox1.Controls.Add(this.btnCancel);
            this.groupBox1.Controls.Add(this.btnSave);
            this.groupBox1.Controls.Add(this.lblName);
            this.groupBox1.Controls.Add(this.txtName);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // btnAddOutputField
            // 
            resources.ApplyResources(this.btnAddOutputField, "btnAddOutputField");
            this.btnAddOutputField.Name = "btnAddOutputField";
            this.btnAddOutputField.UseVisualStyleBackColor = true;
            this.btnAddOutputField.Click += new System.EventHandler(this.btnAddOutputField_Click);
            // 
            // lblOutputFields
            // 
            resources.ApplyResources(this.lblOutputFields, "lblOutputFields");
            this.lblOutputFields.Name = "lblOutputFields";
            // 
            // tvOutputFields
            // 
            resources.ApplyResources(this.tvOutputFields, "tvOutputFields");
            this.tvOutputFields.HideSelection = false;
            this.tvOutputFields.Name = "tvOutputFields";
            this.tvOutputFields.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvOutputFields_AfterSelect);
            this.tvOutputFields.DoubleClick += new System.EventHandler(this.tvOutputFields_DoubleClick);
            // 
            // tsLookUp
            // 
            resources.ApplyResources(this.tsLookUp, "tsLookUp");
            this.tsLookUp.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsLookUp.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbNewRow,
            this.tsbInsertRow,
            this.tsbRemoveRow,
            this.toolStripSeparator2,
            this.tsbCopy,
            this.tsbPaste,
            this.tsbInsertRows,
            this.toolStripSeparator1,
            this.tsbGenerateAll,
            this.toolStripSeparator3,
            this.btnTableNotes});
            this.tsLookUp.Name = "tsLookUp";
            // 
            // tsbNewRow
            // 
            this.tsbNewRow.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbNewRow, "tsbNewRow");
            this.tsbNewRow.Name = "tsbNewRow";
            this.tsbNewRow.Click += new System.EventHandler(this.tsbNewRow_Click);
            // 
            // tsbInsertRow
            // 
            resources.ApplyResources(this.tsbInsertRow, "tsbInsertRow");
            this.tsbInsertRow.Name = "tsbInsertRow";
            this.tsbInsertRow.Click += new System.EventHandler(this.tsbInsertRow_Click);
            // 
            // tsbRemoveRow
            // 
            resources.ApplyResources(this.tsbRemoveRow, "tsbRemoveRow");
            this.tsbRemoveRow.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            this.tsbRemoveRow.Name = "tsbRemoveRow";
            this.tsbRemoveRow.Click += new System.EventHandler(this.tsbRemoveRow_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // tsbCopy
            // 
            this.tsbCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbCopy.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.tsbCopy, "tsbCopy");
            this.tsbCopy.Name = "tsbCopy";
            this.tsbCopy.Click += new System.EventHandler(this.tsbCopy_Click);
            // 
            // tsbPaste
            // 
            this.tsbPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbPaste.Image = global::WeltaRiaEditor.Properties.Resources.XPPaste;
            resources.ApplyResources(this.tsbPaste, "tsbPaste");
            this.tsbPaste.Name = "tsbPaste";
            this.tsbPaste.Click += new System.EventHandler(this.tsbPaste_Click);
            // 
            // tsbInsertRows
            // 
            this.tsbInsertRows.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.tsbInsertRows.Image = global::WeltaRiaEditor.Properties.Resources.XPInsert;
            resources.ApplyResources(this.tsbInsertRows, "tsbInsertRows");
            this.tsbInsertRows.Name = "tsbInsertRows";
            this.tsbInsertRows.Click += new System.EventHandler(this.tsbInsertRows_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            resources.ApplyResources(this.toolStripSeparator3, "toolStripSeparator3");
            // 
            // btnTableNotes
            // 
            this.btnTableNotes.Image = global::WeltaRiaEditor.Properties.Resources.XPNoNotes;
            resources.ApplyResources(this.btnTableNotes, "btnTableNotes");
            this.btnTableNotes.Name = "btnTableNotes";
            this.btnTableNotes.Click += new System.EventHandler(this.btnTableNotes_Click);
            // 
            // btnAddInputField
            // 
            resources.ApplyResources(this.btnAddInputField, "btnAddInputField");
            this.btnAddInputField.Name = "btnAddInputField";
            this.btnAddInputField.UseVisualStyleBackColor = true;
            this.btnAddInputField.Click += new System.EventHandler(this.btnAddInputField_Click);
            // 
            // lblCurrentLookup
            // 
            resources.ApplyResources(this.lblCurrentLookup, "lblCurrentLookup");
            this.lblCurrentLookup.Name = "lblCurrentLookup";
            // 
            // dgLookUpColumns
            // 
            this.dgLookUpColumns.AllowUserToAddRows = false;
            this.dgLookUpColumns.AllowUserToDeleteRows = false;
            this.dgLookUpColumns.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dgLookUpColumns, "dgLookUpColumns");
            this.dgLookUpColumns.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgLookUpColumns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgLookUpColumns.Name = "dgLookUpColumns";
            this.dgLookUpColumns.ReadOnly = true;
            this.dgLookUpColumns.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.dgLookUpColumns.ShowCellErrors = false;
            this.dgLookUpColumns.ShowEditingIcon = false;
            this.dgLookUpColumns.ShowRowErrors = false;
            this.dgLookUpColumns.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUpColumns_CellMouseDown);
            this.dgLookUpColumns.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUpColumns_CellMouseUp);
            this.dgLookUpColumns.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgLookUpColumns_ColumnHeaderMouseClick);
            this.dgLookUpColumns.CurrentCellChanged += new System.EventHandler(this.dgLookUpColumns_CurrentCellChanged);
            this.dgLookUpColumns.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgLookUpColumns_DataError);
            this.dgLookUpColumns.SortCompare += new System.Windows.Forms.DataGridViewSortCompareEventHandler(this.dgLookUpColumns_SortCompare);
            this.dgLookUpColumns.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgLookUpColumns_KeyDown);
            this.dgLookUpColumns.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dgLookUpColumns_MouseDown);
            // 
            // tvInputFields
            // 
            resources.ApplyResources(this.tvInputFields, "tvInputFields");
            this.tvInputFields.HideSelection = false;
            this.tvInputFields.Name = "tvInputFields";
            this.tvInputFields.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvInputFields_AfterSelect);
            this.tvInputFields.DoubleClick += new System.EventHandler(this.tvInputFields_DoubleClick);
            // 
            // lblInputFields
            // 
            resources.ApplyResources(this.lblInputFields, "lblInputFields");
            this.lblInputFields.Name = "lblInputFields";
            // 
            // ldlID
            // 
            resources.ApplyResources(this.ldlID, "ldlID");
            this.ldlID.Name = "ldlID";
            // 
            // txtID
            // 
            this.txtID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.txtID, "txtID");
            this.txtID.Name = "txtID";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // txtName
            // 
            this.txtName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnEdit
            // 
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnCopy
            // 
            resources.ApplyResources(this.btnCopy, "btnCopy");
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.UseVisualStyleBackColor = true;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // btnExport
            // 
            resources.ApplyResources(this.btnExport, "btnExport");
            this.btnExport.Name = "btnExport";
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // btnImport
            // 
            resources.ApplyResources(this.btnImport, "btnImport");
            this.btnImport.Name = "btnImport";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // FormDrawingParameterLookUps
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnImport);
            this.Controls.Add(this.btnExport);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnCopy);
            this.Name = "FormDrawingParameterLookUps";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormDrawingParameterLookUps_FormClosing);
            this.Load += new System.EventHandler(this.FormDrawingParameterLookUps_Load);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUpTables)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.tsLookUp.ResumeLayout(false);
            this.tsLookUp.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLookUpColumns)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion


    }
}
