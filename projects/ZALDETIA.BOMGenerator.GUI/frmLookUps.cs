/*
 * Lets the user browse, add, copy, edit and remove non-dimensional BOM lookup tables: the left
 * grid lists the tables, and the right grid holds the selected table's rows, with one column per
 * attribute field and the part number column always kept last. Picking a table in the left grid
 * calls LoadLookUpDetails, which fills the right grid from the data access layer. EnableEditing
 * and DisableEditing switch between a read-only browse state and an edit state, and SaveLookUp
 * validates the grid and writes it back before the list is reloaded. Two loading flags mute the
 * grid and checkbox events while the form fills controls itself, and part numbers that are not in
 * the set read at load time are painted in the invalid color.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.Errorhandler;
using WeltaRiaEditor;
using WeltaRiaEditor.Properties;
using WeltaRiaEditor.TemplatesLogicCore;
#endregion

namespace ZALDETIA.BOMGenerator.GUI
{
    public partial class frmLookUps : Form
    {
        #region Private Members

        /// <summary>
        /// True between EnableEditing and DisableEditing; btnClose_Click uses it to offer a save,
        /// and DisplayTableNotes uses it to tell a new table from an existing one.
        /// </summary>
        private bool m_IsEditing;
        /// <summary>
        /// Set while LoadLookUpDetails fills the grid, so that CellValueChanged and CheckedChanged
        /// skip their per-cell highlighting until the whole load is done.
        /// </summary>
        private bool m_IsLoadingLookupDetails;
        /// <summary>
        /// Set while the left grid is refilled, so that dgLookUps_SelectionChanged does not reload
        /// details for each intermediate selection.
        /// </summary>
        private bool m_IsLoadingLookupsList;
        /// <summary>
        /// Table to open in edit mode on load; -1 means none. It is set by ShowDialog(int) before
        /// the form is shown.
        /// </summary>
        private int m_nBOMLookupTableID;
        private ContextMenu m_ctmGridRightClickMenu;
        private EditorAppObject m_AO;
        /// <summary>
        /// Known part numbers, read once on load; the highlighting and the built-in value column
        /// both check values against this set.
        /// </summary>
        private HashSet<string> m_oPartNumbers;
        /// <summary>
        /// Record list last read or saved, used as the existing notes source when notes are
        /// prepared or shown; ClearValues resets it to null.
        /// </summary>
        private RuleLookupAttrRecordList _lastLoadedLookup;
        /// <summary>
        /// Notes typed for a table that has no ID yet; kept here until the save passes them to
        /// PrepareNotesForSave.
        /// </summary>
        private string _notesForNewTable;
        #endregion Private Members

        #region  Class Constructors

        public frmLookUps(EditorAppObject editorAppObject)
        {
            // Controls must exist before the icon, the context menu and the grid below can be set
            // up.
            this.InitializeComponent();

            if (editorAppObject != null && editorAppObject.AppIcon != null)
                this.Icon = editorAppObject.AppIcon;

            this.m_AO = editorAppObject;
            // -1 keeps the Load handler from entering edit mode unless ShowDialog(int) later
            // supplies an ID.
            this.m_nBOMLookupTableID = -1;

            // set the grid's context menu
            this.m_ctmGridRightClickMenu = new ContextMenu();

            // The final false is passed straight to the helper; the two handlers registered here
            // are the same ones used by the toolbar copy and paste buttons.
            LookupTableUiHelper.AddCopyPasteContextMenuItems(this.m_ctmGridRightClickMenu,
                this.ctmGridRightClickMenu_Copy_Click,
                this.ctmGridRightClickMenu_Paste_Click, false);

            // The same menu is also attached to each editing control in
            // dgLookUp_EditingControlShowing, so right-clicking inside an open cell editor shows
            // it as well.
            this.dgLookUp.ContextMenu = m_ctmGridRightClickMenu;
        }
        #endregion Class Constructors

        #region Public Methods

        public void frmLookUps_Load(object sender, EventArgs e)
        {
            // Part numbers must be read first: LoadLookUpData reaches ClearValues, which builds
            // the value column from this set, and the highlighting tests cells against it.
            this.m_oPartNumbers = m_AO.DataAccess.GetPartNumbers();

            // Passing the requested ID (or -1) lets the list helper preselect that table; the
            // selection then loads its details.
            LoadLookUpData(this.m_nBOMLookupTableID);
            LookupTableUiHelper.LoadAttributeInputTree(this.tvFields, RuleLookupUseTypes.BOMLookups,
                new InputFieldCache(), this.m_AO.DataAccess, 0);
            // The edit click is simulated only when the preselected row really is the requested
            // table, so an ID that is missing from the list leaves the form in browse mode.
            if (this.m_nBOMLookupTableID != -1)
            {
                // If the requested ID is the ID of the current table, simulate an Edit Click.
                var tableNameId = LookupTableUiHelper.GetCurrentTable(this.dgLookUps);
                if (tableNameId != null && tableNameId.ID == this.m_nBOMLookupTableID)
                    this.btnEdit_Click(null, null);
            }
        }

        /// <summary>
        /// Initializes the form.  If the argument is greater then -1 then the 
        /// form will immediately switch into edit mode using the lookup table ID
        /// passed in.
        /// </summary>
        /// <param name="BOMLookupTableID">
        /// The ID of the lookup table to edit immediately when the form loads.
        /// The form will only edit the existing lookup if the user has permissions
        /// to edit the specified lookup</param>
        public void ShowDialog(int BOMLookupTableID)
        {
            // Stored before the modal call, because the Load handler that reads it runs inside
            // ShowDialog.
            this.m_nBOMLookupTableID = BOMLookupTableID;
            this.ShowDialog();
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Highlights the invalid part numbers.
        /// </summary>
        /// <param name="changedRow">The changed row.</param>
        /// <returns>Whether at least one cell is invalid</returns>
        private bool HighlightInvalidPartNumberInRed(int? changedRow)
        {
            bool hasInvalidCell = false;
            // The part number column is the last column by construction: ClearValues adds it first
            // and btnAddValue_Click always inserts attribute columns before it.
            int partNumberColumn = dgLookUp.Columns.Count - 1;
            bool validate = this.chbxValidateFullPartNumbers.Checked;
            for (int row = 0; row < dgLookUp.Rows.Count; row++)
            {
                // With a row index only that row is checked and recolored, and the return value
                // reflects that row alone. For example, changedRow = 2 checks row 2 and skips rows
                // 0, 1 and 3 onward; null checks every row.
                if (changedRow.HasValue && row != changedRow.Value)
                    continue;

                DataGridViewCell cell = dgLookUp.Rows[row].Cells[partNumberColumn];
                // Empty cells and cells whose text is in the known set are colored valid; when the
                // checkbox is unchecked every cell is colored valid, so unchecking it clears any
                // red.
                if (validate && cell.Value != null && !m_oPartNumbers.Contains(cell.Value.ToString()))
                {
                    cell.Style.BackColor = LookupTableUiHelper.InvalidCellBackColor;
                    hasInvalidCell = true;
                }
                else
                {
                    cell.Style.BackColor = LookupTableUiHelper.ValidCellBackColor;
                }
            }
            return hasInvalidCell;
        }

        /// <summary>
        /// Loads tables into list on left side.
        /// </summary>
        private void LoadLookUpData(int? tableIdToSelect)
        {
            // The flag is set around the refill so that selection changes raised by the helper do
            // not each trigger a detail load.
            m_IsLoadingLookupsList = true;
            LookupTableUiHelper.LoadLookupTablesIntoGrid(this.m_AO.DataAccess.GetRuleLookupTableNames(
                RuleLookupUseTypes.BOMLookups, RuleLookupTypes.NonDimensional, 0),
                this.dgLookUps, true, tableIdToSelect);
            m_IsLoadingLookupsList = false;
            // Leaves edit mode and sets Copy/Edit/Remove from the new row count, so this must come
            // after the grid is refilled.
            DisableEditing();

            // An empty list gets a blank grid with only the value column; otherwise one explicit
            // selection-changed call loads the selected table, because the events raised during
            // the refill were muted.
            if (this.dgLookUps.Rows.Count == 0)
                this.ClearValues();
            else
                this.dgLookUps_SelectionChanged(null, null);
        }

        private void ClearValues()
        {
            // Clearing the last loaded record list and the pending notes keeps notes of the
            // previous table from leaking into a new or different one.
            _lastLoadedLookup = null;
            _notesForNewTable = null;
            btnTableNotes.Image = WeltaRiaEditor.Properties.Resources.XPNoNotes;
            this.txtName.Text = "";
            this.txtID.Text = "";
            // Columns are cleared together with the rows, and the single built-in value column
            // added below becomes the last (part number) column that the rest of the form relies
            // on.
            this.dgLookUp.Columns.Clear();
            this.dgLookUp.Rows.Clear();
            this.chbxValidateFullPartNumbers.Checked = false;

            // Built from m_oPartNumbers, so this call must not run before frmLookUps_Load has
            // filled that set.
            var valueCol = LookupTableUiHelper.CreateBuiltInValueColumn(
                RuleLookupUseTypes.BOMLookups, this.m_oPartNumbers);
            this.dgLookUp.Columns.Add(valueCol);

            this.EnableDisableAttributeGridActions();
        }

        /// <summary>
        /// Enables the attribute grid actions.
        /// </summary>
        private void EnableDisableAttributeGridActions()
        {
            // A single helper sets the enabled state of the column removal button and all the grid
            // toolbar buttons from the grid's current state; it is called after every change to
            // rows, columns, selection or read-only state.
            LookupTableUiHelper.EnableDisableAttributeGridActions(dgLookUp,
                this.btnRemoveValue, this.tsbRemoveRow, this.tsbNewRow, this.tsbInsertRow,
                this.tsbGenerateAll, this.tsbCopy, this.tsbPaste, this.tsbInsertRows);
        }

        /// <summary>
        /// Gets the current attribute record list
        /// </summary>
        private RuleLookupAttrRecordList GetCurrentAttributeRecordList()
        {
            // Returns an empty record list instead of null when no table is selected.
            var rlarl = new RuleLookupAttrRecordList();
            var nameID = LookupTableUiHelper.GetCurrentTable(dgLookUps);
            if (nameID != null)
            {
                rlarl = this.m_AO.DataAccess.GetRuleLookupAttributeRecordList(nameID.ID, RuleLookupUseTypes.BOMLookups);
            }
            return rlarl;
        }

        /// <summary>
        /// Loads the details for the currently selected look up
        /// </summary>
        private List<string> LoadLookUpDetails()
        {
            try
            {
                // The flag suppresses per-cell highlighting while the grid is filled; the finally
                // block clears it even on the early return or an exception.
                this.m_IsLoadingLookupDetails = true;
                this.ClearValues();

                // With no selected table the grid is left blank and null is returned; callers
                // treat null as nothing to report.
                if (LookupTableUiHelper.GetCurrentTable(dgLookUps) == null)
                    return null;

                var rlarl = this.GetCurrentAttributeRecordList();
                // The notes button image switches to the "has notes" image only when the stored
                // notes contain non-whitespace text; ClearValues has already set the "no notes"
                // image.
                if (!string.IsNullOrWhiteSpace(rlarl.ParentLookup.TableNotes))
                {
                    btnTableNotes.Image = WeltaRiaEditor.Properties.Resources.XPNotes;
                }
                this.txtName.Text = rlarl.ParentLookup.Name;
                this.txtID.Text = rlarl.ParentLookup.ID.ToString();

                // The helper fills the grid and returns validation entries for values it could not
                // use; their messages are returned to the caller for display.
                var validation = LookupTableUiHelper.LoadNonDimLookupIntoGrid(m_AO.DataAccess, dgLookUp, rlarl, m_oPartNumbers);
                _lastLoadedLookup = rlarl;
                var removedValues = new List<string>();
                foreach (var error in validation)
                {
                    removedValues.Add(error.Message);
                }

                // The stored flag is 1 for on and any other value for off. Highlighting runs here
                // once for all rows, because the CheckedChanged handler is muted by the loading
                // flag.
                if (rlarl.ParentLookup.ValidateFullPartNumber == 1)
                {
                    this.chbxValidateFullPartNumbers.Checked = true;
                    HighlightInvalidPartNumberInRed(null);
                }
                else
                    this.chbxValidateFullPartNumbers.Checked = false;

                this.EnableDisableAttributeGridActions();
                return removedValues;
            }
            finally
            {
                this.m_IsLoadingLookupDetails = false;
            }
        }

        /// <summary>
        /// Enables all required editing fields and disables the required
        /// buttons
        /// </summary>
        private void EnableEditing()
        {
            m_IsEditing = true;
            this.txtName.Enabled = true;
            this.tvFields.Enabled = true;
            // Save, Cancel and the grid toolbar all follow m_IsEditing, which was just set to
            // true.
            this.btnSave.Enabled = btnCancel.Enabled = tsLookUp.Enabled = m_IsEditing;

            // List-level actions are turned off and the table list is disabled, so the selection
            // cannot change while an edit is open.
            this.btnCopy.Enabled = this.btnAdd.Enabled = this.btnEdit.Enabled = this.btnRemove.Enabled = false;
            this.dgLookUp.ReadOnly = false;
            this.dgLookUps.Enabled = false;
            this.m_ctmGridRightClickMenu.MenuItems[1].Enabled = true;

            // Selecting the first cell gives the toolbar helper below a selection to base its
            // button states on.
            if (this.dgLookUp.Rows.Count > 0)
                this.dgLookUp.Rows[0].Cells[0].Selected = true;

            EnableDisableAttributeGridActions();
            this.chbxValidateFullPartNumbers.Enabled = true;
            this.txtName.Focus();
        }

        /// <summary>
        /// Disables editing of the look up
        /// </summary>
        private void DisableEditing()
        {
            m_IsEditing = false;
            this.txtName.Enabled = false;
            this.tvFields.Enabled = false;
            // Add Value is also turned off here; it is only turned on again by selecting a field
            // node in tvFields_AfterSelect.
            this.btnSave.Enabled = this.btnCancel.Enabled = this.btnAddValue.Enabled = false;
            this.m_ctmGridRightClickMenu.MenuItems[1].Enabled = false;
            this.btnAdd.Enabled = true;
            // Copy, Edit and Remove need a selected table, so they are enabled only when the list
            // has rows.
            this.btnCopy.Enabled = this.btnEdit.Enabled = this.btnRemove.Enabled = this.dgLookUps.Rows.Count > 0;
            this.dgLookUps.Enabled = true;
            this.dgLookUp.ReadOnly = true;
            this.tvFields.CollapseAll();
            this.chbxValidateFullPartNumbers.Enabled = false;

            this.EnableDisableAttributeGridActions();
        }

        /// <summary>
        /// Saves the current look up table
        /// </summary>
        /// <returns>True if the save succeeded, False otherwise</returns>
        private bool SaveLookUp(out int lookupID)
        {
            bool saveSuccess = false;
            lookupID = -1;

            // When the grid's edit state check fails, nothing is validated or saved and false is
            // returned.
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                var lookupName = this.txtName.Text;
                RuleLookupAttrRecordList rlarl = null;

                var save = false;
                // An empty ID box means a new table (after Add or Copy): lookupID stays -1 and
                // save stays false, which PrepareNotesForSave then receives.
                if (!string.IsNullOrWhiteSpace(this.txtID.Text))
                {
                    save = true;
                    lookupID = Convert.ToInt32(this.txtID.Text);
                }

                // The name is validated first; the grid is validated only when the name passes,
                // and the grid helper returns the record list to save through rlarl.
                var ret = LookupTableHelper.ValidateLookupTableName(m_AO.DataAccess, lookupName, lookupID, RuleLookupUseTypes.BOMLookups);
                if (string.IsNullOrEmpty(ret))
                {
                    ret = LookupTableUiHelper.ValidateNonDimLookupGrid(this.dgLookUp, RuleLookupUseTypes.BOMLookups, lookupID > 0, out rlarl);
                }

                // Any non-empty message from either check is shown and the save is cancelled,
                // leaving the form in edit mode.
                if (!string.IsNullOrEmpty(ret))
                {
                    MessageBox.Show(ret, this.Text, MessageBoxButtons.OK);
                    return false;
                }

                // The checkbox is stored as 1 or 0 on the parent record before saving.
                int validatePartNumbers = 0;
                if (chbxValidateFullPartNumbers.Checked)
                    validatePartNumbers = 1;

                rlarl.ParentLookup.ValidateFullPartNumber = validatePartNumbers;
                try
                {
                    // Combines the table being saved with the last loaded one and any notes typed
                    // for a new table, giving the notes to store.
                    var notesForThisTable = DimensionalLookupsControl.PrepareNotesForSave(rlarl.ParentLookup,
                        _lastLoadedLookup?.ParentLookup, save, _notesForNewTable);

                    bool updatedExisting;
                    LookupTableHelper.SaveNonDimLookup(m_AO.DataAccess, m_AO.ChangeControl, rlarl, lookupName, lookupID, notesForThisTable, out updatedExisting);
                    _lastLoadedLookup = rlarl;
                    // The ID is read back from the record list after the save call; btnSave_Click
                    // passes it to LoadLookUpData so the saved table is reselected.
                    lookupID = rlarl.ParentLookup.ID;
                    saveSuccess = true;
                    if (updatedExisting)
                    {
                        // This message appears only when the helper reports that an existing table
                        // was updated, not when a new one was created.
                        MessageBox.Show(this, WeltaRiaEditor.TemplatesLogicCore.Strings.MessageUpdateScriptAfterLookupEdit, this.Text, MessageBoxButtons.OK);
                    }
                }
                catch (Exception ex)
                {
                    // Any exception from notes preparation or the save is shown in the error
                    // dialog and turns into a false result, so callers stay in edit mode.
                    using (ErrorHandler errHandler = new ErrorHandler(this.Icon, ex))
                        errHandler.ShowDialog(this);

                    saveSuccess = false;
                }
            }

            return saveSuccess;
        }
        #endregion Private Methods

        #region Event Handlers
        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Clearing first leaves a blank grid with an empty ID box, which SaveLookUp treats as
            // a new table.
            this.ClearValues();
            this.EnableEditing();
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            this.EnableEditing();
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            var nameId = LookupTableUiHelper.GetCurrentTable(this.dgLookUps);
            // Nothing happens without a selected table or when the user answers No; after deletion
            // the list reloads with no table preselected.
            if (nameId != null && MessageBox.Show(string.Format("Are you sure you want to remove the {0} lookup table?", nameId.Name), "Add/Edit Lookups",
                MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                LookupTableHelper.DeleteLookup(m_AO.DataAccess, m_AO.ChangeControl, nameId.ID, RuleLookupUseTypes.BOMLookups);
                this.LoadLookUpData(null);
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // All rows are checked here, not just the last edited one; the warning is shown only
            // when the validate checkbox is on and some part number is unknown.
            if (HighlightInvalidPartNumberInRed(null))
            {
                // There are invalid parts. Let's ask the user if it's not what he wanted to do
                if (MessageBox.Show("There are parts that do not correspond to a part in TrackPoint. Are you sure you want to save?",
                    "Save Part Numbers", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                {
                    return;
                }
            }

            int idSaved;
            if (this.SaveLookUp(out idSaved))
            {
                this.DisableEditing();
                // The list reload also calls DisableEditing; passing the saved ID reselects the
                // table that was just saved.
                this.LoadLookUpData(idSaved);
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // If editing state is good then cancel the changes
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, true))
            {
                this.LoadLookUpDetails();
                this.DisableEditing();
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            if (this.m_IsEditing)
            {
                // If the user chooses to save but the save fails, the form stays open so the edits
                // are not lost.
                if (MessageBox.Show("You are currently editing a lookup.  Would you like to save your changes?", "Add/Edit Lookups",
                    MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    int idSaved;
                    if (this.SaveLookUp(out idSaved))
                    {
                        this.Close();
                    }
                }
                else
                    this.Close();
            }
            else
                this.Close();
        }

        private void dgLookUps_SelectionChanged(object sender, EventArgs e)
        {
            // Skipped while LoadLookUpData refills the list; that method makes one explicit call
            // afterwards.
            if (this.m_IsLoadingLookupsList)
                return;

            var removedValues = this.LoadLookUpDetails();
            if (removedValues != null && removedValues.Count > 0)
            {
                // Each dropped value message is put on its own line under a header and shown in
                // one warning box.
                var msg = "The selected lookup contains some values that are no longer valid.\r\n\r\n";
                foreach (string s in removedValues)
                {
                    msg = msg + s + "\r\n";
                }
                ZALDETIABox.Show(msg, this.Text, MessageBoxButtons.OK, SystemIcons.Warning, true, this);
            }
        }

        private void tsbNewRow_Click(object sender, EventArgs e)
        {
            // New rows are added only when the helper accepts the grid's edit state.
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                dgLookUp.Rows.Add();
                EnableDisableAttributeGridActions();
            }
        }

        private void tsbRemoveRow_Click(object sender, EventArgs e)
        {
            DataGridViewHelper.RemoveSelectedRows(this.dgLookUp);
            EnableDisableAttributeGridActions();
        }

        private void btnAddValue_Click(object sender, EventArgs e)
        {
            // Needs a selected node; tvFields_AfterSelect enables the button only for nodes the
            // helper accepts as fields.
            if (this.tvFields.SelectedNode == null)
                return;

            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                // A field can be added only once; a second add just shows a message.
                if (!LookupTableUiHelper.GridHasColumn(dgLookUp, this.tvFields.SelectedNode))
                {
                    DataGridViewColumn col = LookupTableUiHelper.CreateGridColumn(m_AO.DataAccess,
                        (RuleLookupColumn)this.tvFields.SelectedNode.Tag);
                    // Inserting at Count - 1 places the new attribute column just before the part
                    // number column, so that column stays last.
                    this.dgLookUp.Columns.Insert(this.dgLookUp.Columns.Count - 1, col);
                    EnableDisableAttributeGridActions();
                }
                else
                    MessageBox.Show("This value is already present in the lookup.", "Add/Edit Lookups",
                        MessageBoxButtons.OK, MessageBoxIcon.None);
            }
        }

        private void tvFields_AfterSelect(object sender, TreeViewEventArgs e)
        {
            btnAddValue.Enabled = LookupTableUiHelper.SelectedNodeIsField(tvFields);
        }

        private void tvFields_DoubleClick(object sender, EventArgs e)
        {
            // Double-click and Enter act as the add button, but only while it is enabled.
            if (tvFields.SelectedNode != null && btnAddValue.Enabled)
            {
                btnAddValue_Click(sender, e);
            }
        }

        private void tvFields_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return && tvFields.SelectedNode != null && btnAddValue.Enabled)
            {
                btnAddValue_Click(sender, e);
            }
        }

        private void btnRemoveValue_Click(object sender, EventArgs e)
        {
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                // The helper returns a message when the selected column cannot be removed; a null
                // or empty result means it was removed or there was nothing to report.
                string removeResult = LookupTableUiHelper.TryRemoveSelectedColumn(this.dgLookUp);
                if (!string.IsNullOrEmpty(removeResult))
                    MessageBox.Show(removeResult, "Remove Column", MessageBoxButtons.OK);
                this.EnableDisableAttributeGridActions();
            }
        }

        private void dgLookUp_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            if (this.dgLookUp.CurrentCell.ColumnIndex < this.dgLookUp.Columns.Count &&
                e.Control is ComboBox)
            {
                ComboBox comboBox = (ComboBox)e.Control;
                // A null cell value gets no preselected item in the combo box, and the combo box
                // becomes editable with suggest-append autocomplete so users can type values.
                if (this.dgLookUp.CurrentCell.Value == null)
                    comboBox.SelectedIndex = -1;
                comboBox.DropDownStyle = ComboBoxStyle.DropDown;
                comboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            }

            // The form's copy/paste menu replaces the editing control's own context menu.
            e.Control.ContextMenu = m_ctmGridRightClickMenu;
        }

        private void dgLookUp_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            //Have to handle this for the last column which allows to add custom value to the combo box
            if (this.dgLookUp.CurrentCell.ColumnIndex < this.dgLookUp.Columns.Count &&
                this.dgLookUp.EditingControl is ComboBox)
            {
                ComboBox comboBox = (ComboBox)this.dgLookUp.EditingControl;
                if (comboBox != null && (comboBox.Text.Trim().Length > 0))
                {
                    string orig = comboBox.Text;
                    // When the typed text differs from the selected item, an exact match is
                    // searched. In attribute columns a prefix match is the fallback: typing "Re"
                    // would select an item "Red". The part number column uses exact matches only.
                    if (comboBox.SelectedItem == null || !orig.Equals(comboBox.GetItemText(comboBox.SelectedItem)))
                    {
                        int index = comboBox.FindStringExact(comboBox.Text);
                        // For all but the part number column, we want to find fuzzy strings
                        if (this.dgLookUp.CurrentCell.ColumnIndex != dgLookUp.Columns.Count - 1 && index < 0)
                            index = comboBox.FindString(comboBox.Text);

                        comboBox.SelectedIndex = index;
                    }

                    //Check and see if this is the last column
                    if (this.dgLookUp.CurrentCell.ColumnIndex == this.dgLookUp.Columns.Count - 1)
                    {
                        // A combo box cell only accepts values in its column's Items, so a new
                        // part number is added to both lists before it is assigned to the cell.
                        if (!comboBox.Items.Contains(comboBox.Text))
                        {
                            // Add the new entry to both combo boxes. One for the editing control, the other for the cells
                            DataGridViewComboBoxColumn dgvcbc =
                                (this.dgLookUp.Columns[this.dgLookUp.CurrentCell.ColumnIndex]
                                as DataGridViewComboBoxColumn);
                            comboBox.Items.Add(comboBox.Text);
                            dgvcbc.Items.Add(comboBox.Text);

                            // Set the value of the current cell to the new text, so we don't have to check for duplicates
                            dgLookUp.CurrentCell.Value = comboBox.Text;
                            return;
                        }
                    }
                    else if (comboBox.SelectedValue == null)
                    {
                        //The user typed over the combo box with a value not in the list. Reject it with a message
                        MessageBox.Show("The entered value is not present in the list of valid choices.",
                            "Add/Edit Look Ups", MessageBoxButtons.OK);
                        e.Cancel = true;
                        return;
                    }
                }
            }
        }

        private void tsbInsertRow_Click(object sender, EventArgs e)
        {
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                // The helper inserts the row; the button states are then recomputed for the new
                // row count.
                DataGridViewHelper.InsertRow(this.dgLookUp);
                this.EnableDisableAttributeGridActions();
            }
        }

        private void tsbGenerateAll_Click(object sender, EventArgs e)
        {
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                try
                {
                    Cursor = Cursors.WaitCursor;
                    // the last column contains the part numbers. We don't want to sort them
                    var ignoredColumns = new List<int> { dgLookUp.ColumnCount - 1 };
                    // generate all possible combinations
                    string errorMsg = LookupTableUiHelper.GenerateCombinations(dgLookUp, ignoredColumns);
                    if (!string.IsNullOrEmpty(errorMsg))
                    {
                        // On a generator error the message is shown and the method returns; the
                        // finally block still restores the cursor.
                        MessageBox.Show(this, errorMsg, "Generate Rows");
                        return;
                    }
                }
                finally
                {
                    Cursor = Cursors.Default;
                }
                if (dgLookUp.Rows.Count > 0)
                {
                    this.dgLookUp.ClearSelection();
                    // After generating, the current cell moves to the first row's part number
                    // cell, ready for input.
                    this.dgLookUp.CurrentCell = this.dgLookUp.Rows[0].Cells[dgLookUp.Columns.Count - 1];
                }
                this.EnableDisableAttributeGridActions();
            }
        }

        private void dgLookUp_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            using (StringFormat centeredTxt = new StringFormat())
            {
                centeredTxt.Alignment = StringAlignment.Center;
                // Only row header cells (column index -1) of existing rows are custom-painted,
                // with a 1-based row number: row index 0 shows "1". Handled stops the default
                // header painting.
                if (e.ColumnIndex < 0 && e.RowIndex >= 0 && e.RowIndex < this.dgLookUp.Rows.Count)
                {
                    e.PaintBackground(e.ClipBounds, true);
                    e.Graphics.DrawString((e.RowIndex + 1).ToString(), this.Font, Brushes.Black, e.CellBounds,
                        centeredTxt);
                    e.Handled = true;
                }
            }
        }

        private void dgLookUp_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            DataGridViewHelper.HandleNumericDataError(sender, e);
            // If the numeric helper still asks to throw, the bad value is cleared and the error is
            // suppressed, so the grid keeps working instead of raising an exception.
            if (e.ThrowException)
            {
                // Try to recover from the incorrect value
                dgLookUp.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = null;
                e.Cancel = true;
                e.ThrowException = false;
            }
        }
        #endregion

        private void btnCopy_Click(object sender, System.EventArgs e)
        {
            // A blank ID makes SaveLookUp treat the copy as a new table while the grid rows are
            // kept.
            this.txtID.Text = string.Empty;
            var name = "Copy of " + this.txtName.Text;
            // Kept to the 50-character limit of the name box: a 45-character name becomes 53
            // characters with "Copy of ", and is cut to its first 50.
            if (name.Length > 50)
            {
                name = name.Substring(0, 50);
            }
            this.txtName.Text = name;
            this.EnableEditing();
        }

        private void dgLookUp_KeyDown(object sender, KeyEventArgs e)
        {
            // Keys do nothing in browse mode.
            if (this.dgLookUp.ReadOnly)
                return;

            // Only Ctrl+V with no other modifier pastes; Ctrl+Shift+V does not match because
            // Modifiers must equal Control exactly.
            if (e.Modifiers == Keys.Control && e.KeyCode == Keys.V)
                this.DoPaste(new GridCopyPasteEventArgs(this.dgLookUp, GridControlTypes.RuleLookupsGrid,
                    GridCopyPasteFunctionTypes.Paste));

            DataGridViewHelper.HandleDeleteKeyDown(sender, e, false, false, false);
        }

        private void dgLookUp_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Right-clicking a data cell makes it current, so the context menu acts on the clicked
            // cell; headers are ignored.
            if (e.Button == MouseButtons.Right && e.ColumnIndex >= 0 && e.RowIndex >= 0)
                this.dgLookUp.CurrentCell = this.dgLookUp[e.ColumnIndex, e.RowIndex];
        }

        private void dgLookUp_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // The form's menu is shown only when the helper says the editing control will not
                // show its own menu.
                if (!DataGridViewHelper.WillEditControlShowContextMenu(this.dgLookUp))
                {
                    this.m_ctmGridRightClickMenu.Show(this.dgLookUp, e.Location);
                }
            }
        }

        private void dgLookUp_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (this.m_IsLoadingLookupDetails)
                return;

            // Only edits in the last (part number) column trigger a recheck, and only of the
            // changed row.
            if (e.ColumnIndex == this.dgLookUp.Columns.Count - 1)
                this.HighlightInvalidPartNumberInRed(e.RowIndex);
        }

        private void dgLookUp_MouseDown(object sender, MouseEventArgs e)
        {
            // The selection mode is adjusted from the mouse press before the buttons are
            // recomputed.
            DataGridViewHelper.SetSelectionModeOnMouseDown(this.dgLookUp, e, true);
            this.EnableDisableAttributeGridActions();
        }

        private void dgLookUp_CurrentCellChanged(object sender, EventArgs e)
        {
            DataGridViewHelper.SetSelectionModeOnCurrentCellChanged(this.dgLookUp);
            this.EnableDisableAttributeGridActions();
        }

        private void dgLookUp_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            LookupTableUiHelper.SortOnGridColumnHeaderClick(dgLookUp);
        }

        private void dgLookUp_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            LookupTableUiHelper.SortByDisplayValues(dgLookUp, e);
        }

        private void tsbCopy_Click(object sender, EventArgs e)
        {
            this.DoCopy(new GridCopyPasteEventArgs(this.dgLookUp, GridControlTypes.RuleLookupsGrid,
                GridCopyPasteFunctionTypes.Copy));
        }

        private void tsbPaste_Click(object sender, EventArgs e)
        {
            this.DoPaste(new GridCopyPasteEventArgs(this.dgLookUp, GridControlTypes.RuleLookupsGrid,
                GridCopyPasteFunctionTypes.Paste));
        }

        private void tsbInsertRows_Click(object sender, EventArgs e)
        {
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                this.DoPaste(new GridCopyPasteEventArgs(this.dgLookUp, GridControlTypes.RuleLookupsGrid,
                    GridCopyPasteFunctionTypes.InsertCopiedRows));
            }
        }

        private void ctmGridRightClickMenu_Copy_Click(object sender, EventArgs e)
        {
            this.DoCopy(new GridCopyPasteEventArgs(this.dgLookUp, GridControlTypes.RuleLookupsGrid,
                GridCopyPasteFunctionTypes.Copy));
        }

        private void ctmGridRightClickMenu_Paste_Click(object sender, EventArgs e)
        {
            // Paste from the context menu is ignored in browse mode, in addition to the menu item
            // being disabled then.
            if (this.dgLookUp.ReadOnly)
                return;

            this.DoPaste(new GridCopyPasteEventArgs(this.dgLookUp, GridControlTypes.RuleLookupsGrid,
                GridCopyPasteFunctionTypes.Paste));
        }

        /// <summary>
        /// Does the copy of the attribute grid to the system clipboard
        /// </summary>
        /// <param name="e">copy paste event info</param>
        private void DoCopy(GridCopyPasteEventArgs e)
        {
            // Only grids tagged as rule lookup grids are handled; any other type is ignored.
            if (e.GridControlType == GridControlTypes.RuleLookupsGrid)
                DataGridViewCopyPasteManager.CopySelectedToClipboard(((DataGridView)e.GridControl));
        }

        /// <summary>
        /// Does the paste to the attribute grid from the system clipboard
        /// </summary>
        /// <param name="e">copy paste event info</param>
        private void DoPaste(GridCopyPasteEventArgs e)
        {
            if (e.GridControlType == GridControlTypes.RuleLookupsGrid)
            {
                DataGridView gridView = ((DataGridView)e.GridControl);
                DataGridViewCopyPasteManager copyPaste = new DataGridViewCopyPasteManager();
                if (gridView.Columns.Count != 0)
                {
                    // Do not verify the values in the last column with the technical name as a dropdown, since this column
                    // contains the part numbers that could be not yet valid
                    copyPaste.ColumnNameWithUnlimitedDropdown = gridView.Columns[gridView.Columns.Count - 1].Name;
                }
                // The paste helper receives true only for InsertCopiedRows and false for a plain
                // paste.
                copyPaste.PasteClipboard((((DataGridView)e.GridControl)), (e.FuntionType == GridCopyPasteFunctionTypes.InsertCopiedRows));
            }

            // Runs whether or not a paste took place, because row and column counts may have
            // changed.
            this.EnableDisableAttributeGridActions();
        }
        private void chbxValidateFullPartNumbers_CheckedChanged(object sender, EventArgs e)
        {
            // Muted while details load; LoadLookUpDetails highlights once after setting the
            // checkbox.
            if (this.m_IsLoadingLookupDetails)
                return;

            // Rechecks every row: checking paints unknown part numbers red, and unchecking resets
            // all of them to the valid color.
            this.HighlightInvalidPartNumberInRed(null);
        }

        private void btnTableNotes_Click(object sender, EventArgs e)
        {
            // Notes open only when the helper accepts the grid's edit state; they open editable
            // (readOnly false).
            if (DataGridViewHelper.CheckGridEditState(this.dgLookUp, false))
            {
                this.DisplayTableNotes(false);
            }
        }

        private void DisplayTableNotes(bool readOnly)
        {

            var tableExists = !string.IsNullOrWhiteSpace(txtID.Text);
            // The second argument is true only while editing a table with no ID, meaning a new or
            // copied table; its notes then go into _notesForNewTable by reference until SaveLookUp
            // passes them on.
            DimensionalLookupsControl.DisplayTableNotes(readOnly, m_IsEditing && !tableExists, ref _notesForNewTable, _lastLoadedLookup?.ParentLookup,
                m_AO, this, this.btnTableNotes);
        }

        private void dgLookUps_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Sorting the table list can move the selected row, so the details are reloaded
            // afterwards.
            LookupTableUiHelper.SortOnNameIDPairsGridColumnHeaderClick(dgLookUps, e.ColumnIndex);
            dgLookUps_SelectionChanged(dgLookUp, new EventArgs());
        }
    }
}
