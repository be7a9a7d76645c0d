/*
 * Edits range lookup tables: a left grid lists the stored tables by name, and the right side shows
 * the selected table's name, its driving variable and its Min/Max/Value rows. Initialize must
 * supply the helper and app objects before Load, which fills the variable list and then the table
 * list; selecting a table fills the right side through LoadRangeTableValues. Add, Edit and Copy
 * put the form into editing through SetRangeEnableState, and Save runs ValidRangeRecord, copies
 * the controls into _currentLookup, writes the table and its rows, then reloads the list. Rows are
 * stored as one lowered maximum per row plus a leading record for the first minimum; loading
 * raises them back and rebuilds each minimum from the previous maximum.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using ZALDETIA.BOMGenerator.Logic;
using TormeVex;
using WeltaRiaEditor;
using WeltaRiaEditor.Properties;
using WeltaRiaEditor.TemplatesLogicCore;

namespace ZALDETIA.BOMGenerator.GUI
{
    public partial class FormEditRangeLookups : Form
    {
        /// <summary>
        /// Offset subtracted from every stored boundary on save and added back on load. Example: a
        /// row with max 10 is stored with Width 9.99999 and shows again as 10, up to floating-point
        /// rounding.
        /// </summary>
        private const double REDUCE_BY_VALUE = 1e-05;

        /// <summary>
        /// Runs the raw SQL that saves rows and deletes tables; it is set only by Initialize.
        /// </summary>
        AdvancedHelperClass m_oAHC;
        /// <summary>
        /// Supplies data access and change control for every load and save; Load already uses it,
        /// so Initialize must run before the form is shown.
        /// </summary>
        EditorAppObject _appObject;

        /// <summary>
        /// True while the right side is open for editing; SetRangeEnableState keeps it in step with
        /// the controls, and FormClosing and the notes button read it.
        /// </summary>
        bool m_bEditingEnabled;
        /// <summary>
        /// Row in dgvRange that Save selects again after its reload; Add sets -1 and Edit sets the
        /// selected row. As an int field it starts at 0, and Copy leaves it as it was.
        /// </summary>
        int m_iEditRowIndex; //IF -1, not editing row

        /// <summary>
        /// Copy/paste menu shared by the records grid and its cell editing control; its item at
        /// index 1 is enabled only while editing.
        /// </summary>
        ContextMenu m_ctmGridRightClickMenu;

        /// <summary>
        /// Record list of the table last shown, kept so the notes save and the notes dialog can
        /// reach its stored lookup; cleared along with the other right-side properties.
        /// </summary>
        RuleLookupDimRecordList _lastLoadedLookup;
        /// <summary>
        /// Notes typed for a table that has no group ID yet, held here until SaveRange hands them
        /// to PrepareNotesForSave.
        /// </summary>
        string _notesForNewTable;

        #region Public Params
        // 8.12.2.2 -- Added to fix RDS 7.1 upgrade.
        public void Initialize(AdvancedHelperClass oAHC, EditorAppObject appObject)
        {
            m_oAHC = oAHC;
            _appObject = appObject;
        }
        #endregion

        public FormEditRangeLookups()
        {
            InitializeComponent();
            #region User Code Added

            // Starts outside editing mode; RefreshRanges during Load then puts the controls into
            // the matching view state.
            m_bEditingEnabled = false;

            m_ctmGridRightClickMenu = new ContextMenu();
            // Stash right mouse click context menu object

            LookupTableUiHelper.AddCopyPasteContextMenuItems(m_ctmGridRightClickMenu, ctmGridRightClickMenu_Copy_Click, ctmGridRightClickMenu_Paste_Click, false);

            // The same menu is also given to the editing control in EditingControlShowing, so
            // right-click offers copy and paste both on cells and inside an open cell editor.
            dgvRangeRecords.ContextMenu = m_ctmGridRightClickMenu;

            #endregion
        }

        #region Load/Close Events
        private void FormEditRangeLookups_Load(object sender, EventArgs e)
        {
            // Variables are filled first, so that when a table is loaded into the right side its
            // variable can be matched among the combo items.
            FillVariableDropdown();
            RefreshRanges();
        }

        // Closing out of the Rule Lookup Editor
        private void FormEditRangeLookups_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Determine exit state based on subform editing states
            bool bCancel = false;


            // Verify current selected Lookup is saved
            if (m_bEditingEnabled)
            {
                // Only asked while editing: Yes saves, No closes and drops the edits, Cancel keeps
                // the form open.
                DialogResult result = MessageBox.Show("You are currently editing a Range Table.  Would you like to save your changes?",
                    "Add/Edit Range Tables", MessageBoxButtons.YesNoCancel);

                bCancel = (result == DialogResult.Cancel);

                if (result == DialogResult.Yes)
                {
                    // A failed validation or save keeps the form open so the user can correct the
                    // data.
                    bCancel = !Save();
                }

                e.Cancel = bCancel;
            }
        }
        #endregion

        #region Range
        private void btnRangeAdd_Click(object sender, System.EventArgs e)
        {
            // -1 tells Save there is no existing row in dgvRange to select again after the reload.
            m_iEditRowIndex = -1;

            // Empties the name, the rows and the notes state; the variable combo keeps its current
            // choice.
            ClearRangeProperties();

            SetRangeEnableState(true);


            // New item so create new BOMRuleLookup
            _currentLookup = new RuleLookup();

            // Important for Reference to Parameters and Params screen dimensions etc.
            _currentLookup.UseType = RuleLookupUseTypes.BOMLookups;

        }

        /// <summary>
        /// Lookup being edited, shared by add, edit, save, delete, copy and notes; it is set from
        /// the selected table on load or replaced by a new RuleLookup on Add and Copy. A GroupID
        /// above zero marks it as already stored.
        /// </summary>
        RuleLookup _currentLookup;


        private void btnRangeEdit_Click(object sender, System.EventArgs e)
        {
            // SelectedRows[0] needs a selected row; Edit is disabled when dgvRange is empty. The
            // index is kept so Save can select this row again after the reload.
            m_iEditRowIndex = dgvRange.SelectedRows[0].Index;
            SetRangeEnableState(true);
        }

        private void btnRangeDelete_Click(object sender, System.EventArgs e)
        {
            // Deletes the table held in _currentLookup, the one last loaded from the selection;
            // the list is reloaded only when DeleteRange succeeds, which it does not while other
            // lookups still reference the table.
            if (MessageBox.Show("You are about to delete Range Lookup table " + tbxRangeName.Text + ".  Do you wish to continue?",
                this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                if (DeleteRange())
                {
                    RefreshRanges();
                }
            }
        }
        private void btnRangeCopy_Click(object sender, EventArgs e)
        {
            // Save inside CopyRange already refreshes the list on success; this reloads it once
            // more.
            if (CopyRange())
            {
                RefreshRanges();
            }
        }

        /// <summary>
        /// Replaces the right side with the newly selected table's data, discarding whatever the
        /// records grid held.
        /// </summary>
        private void dgvRange_SelectionChanged(object sender, System.EventArgs e)
        {
            // Load in the new table
            LoadRangeTableValues();
        }

        private void btnRangeUp_Click(object sender, System.EventArgs e)
        {
            // Nothing to do without a current cell or when it is already on the first row.
            if (dgvRangeRecords.CurrentCell == null ||
                dgvRangeRecords.CurrentCell.RowIndex == 0)
            {
                return;
            }

            int iRow = dgvRangeRecords.CurrentCell.RowIndex;
            int iColumn = dgvRangeRecords.CurrentCell.ColumnIndex;
            DataGridViewRow oSelRow = dgvRangeRecords.Rows[dgvRangeRecords.CurrentCell.RowIndex];
            // The row object is removed and put back one index higher up. Example: current row 2
            // is reinserted at index 1, and the current cell is set to the same column of the
            // moved row.
            dgvRangeRecords.Rows.RemoveAt(iRow);
            dgvRangeRecords.Rows.Insert(iRow - 1, oSelRow);
            dgvRangeRecords.ClearSelection();
            // Selection mode is set to row-header selection before the moved row is marked
            // selected.
            dgvRangeRecords.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            oSelRow.Selected = true;
            dgvRangeRecords.CurrentCell = oSelRow.Cells[iColumn];
        }

        private void btnRangeDown_Click(object sender, System.EventArgs e)
        {
            // Stops on the last row: after RemoveAt the grid has one row fewer, so inserting at
            // iRow + 1 would be past the end.
            if (dgvRangeRecords.CurrentCell == null ||
                dgvRangeRecords.CurrentCell.RowIndex == dgvRangeRecords.Rows.Count - 1)
            {
                return;
            }

            int iRow = dgvRangeRecords.CurrentCell.RowIndex;
            int iColumn = dgvRangeRecords.CurrentCell.ColumnIndex;
            DataGridViewRow oSelRow = dgvRangeRecords.Rows[dgvRangeRecords.CurrentCell.RowIndex];
            // Example: with rows 0 to 3 and the current cell on row 1, the row is removed and
            // reinserted at index 2, and its column stays the current cell.
            dgvRangeRecords.Rows.RemoveAt(iRow);
            dgvRangeRecords.Rows.Insert(iRow + 1, oSelRow);
            dgvRangeRecords.ClearSelection();
            dgvRangeRecords.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;

            oSelRow.Selected = true;
            dgvRangeRecords.CurrentCell = oSelRow.Cells[iColumn];
        }

        private void btnRangeAddRow_Click(object sender, System.EventArgs e)
        {
            // Adds one empty row at the end; its cells stay null until filled, and
            // ValidRangeRecord marks null cells red on save.
            dgvRangeRecords.Rows.Add(1);
        }

        private void btnRangeDeleteRow_Click(object sender, System.EventArgs e)
        {
            // Removes the row of the current cell without asking; nothing happens when there is no
            // current cell.
            if (dgvRangeRecords.CurrentCell != null)
            {
                dgvRangeRecords.Rows.RemoveAt(dgvRangeRecords.CurrentCell.RowIndex);
            }
        }

        private void btnRangeSave_Click(object sender, System.EventArgs e)
        {
            Save();
        }

        private void btnRangeCancel_Click(object sender, System.EventArgs e)
        {
            // Reloads the selected table from storage, dropping unsaved row edits, then leaves
            // editing mode; for a cancelled Add this shows the table still selected in dgvRange.
            dgvRange_SelectionChanged(null, null);
            SetRangeEnableState(false);
        }

        private void dgvRangeRecords_KeyDown(object sender, KeyEventArgs e)
        {
            // Delete key handling is left to the shared grid helper.
            DataGridViewHelper.HandleDeleteKeyDown(sender, e, false, false, false);
        }

        private void dgvRangeRecords_MouseUp(object sender, MouseEventArgs e)
        {
            // The grid's own menu is shown only when the active editing control would not show one
            // itself.
            if (e.Button == MouseButtons.Right && !DataGridViewHelper.WillEditControlShowContextMenu(dgvRangeRecords))
            {
                m_ctmGridRightClickMenu.Show(dgvRangeRecords, e.Location);
            }
        }

        private void dgvRangeRecords_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Ensure right clicking on a cell sets it as the current cell.
            if (e.Button == MouseButtons.Right && e.ColumnIndex > -1 && e.RowIndex > -1)
            {
                // Header clicks carry -1 indices and are skipped; on a cell, the clicked cell
                // becomes current so the menu acts on it.
                dgvRangeRecords.CurrentCell = dgvRangeRecords[e.ColumnIndex, e.RowIndex];
            }
        }

        private void dgvRangeRecords_RowHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {

        }

        private void dgvRangeRecords_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // Gives the editing text box the grid's copy/paste menu in place of its own.
            e.Control.ContextMenu = m_ctmGridRightClickMenu;
        }

        private void dgvRangeRecords_MouseDown(object sender, MouseEventArgs e)
        {
            // Switching of the selection mode is left to the shared helper, both here on mouse
            // down and on current cell changes.
            DataGridViewHelper.SetSelectionModeOnMouseDown(dgvRangeRecords, e, false);
        }

        private void dgvRangeRecords_CurrentCellChanged(object sender, EventArgs e)
        {
            DataGridViewHelper.SetSelectionModeOnCurrentCellChanged(dgvRangeRecords);
        }

        private void tsbCopy_Click(object sender, EventArgs e)
        {
            // Copy works in view mode too, since SetRangeEnableState never disables this button.
            DoCopy(new GridCopyPasteEventArgs(dgvRangeRecords, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Copy));
        }

        private void tsbPaste_Click(object sender, EventArgs e)
        {
            // Writes clipboard data into the grid; the button is enabled only while editing.
            DoPaste(new GridCopyPasteEventArgs(dgvRangeRecords, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Paste));
        }

        private void tsbInsert_Click(object sender, EventArgs e)
        {
            // Same paste path, but DoPaste passes true to PasteClipboard for this function type.
            DoPaste(new GridCopyPasteEventArgs(dgvRangeRecords, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.InsertCopiedRows));
        }

        private void ctmGridRightClickMenu_Copy_Click(object sender, EventArgs e)
        {
            DoCopy(new GridCopyPasteEventArgs(dgvRangeRecords, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Copy));
        }

        private void ctmGridRightClickMenu_Paste_Click(object sender, EventArgs e)
        {
            // Besides the menu item's own enabled state, paste checks the grid's read-only flag,
            // which is set whenever the form is not editing.
            if (dgvRangeRecords.ReadOnly)
            {
                return;
            }

            DoPaste(new GridCopyPasteEventArgs(dgvRangeRecords, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Paste));
        }
        #endregion

        #region Range methods
        /// <summary>
        /// Retrieves range tables and stores them in the range table grid.
        /// </summary>
        private void LoadRangeTables()
        {
            // 8.12.2.2 -- Moved function to lookup helper.
            // 8.12.2.2 App object cannot be null. JIRA-5836 - no need to check for null.
            LookupTableUiHelper.LoadLookupTablesIntoGrid(
                    _appObject.DataAccess.GetRuleLookupTableNames(RuleLookupUseTypes.BOMPart, RuleLookupTypes.Range, 0),
                    dgvRange,
                    false,
                    null);
        }

        /// <summary>
        /// Fills the variable drop down with all dimensions
        /// </summary>
        private void FillVariableDropdown()
        {
            // Each window dimension becomes a StructureDimensionBased entry; its text in the combo
            // comes from RangeVariable.ToString.
            foreach (Question item in _appObject.DataAccess.GetWindowDimensions())
            {
                RecordIdAndName dimension = new RecordIdAndName();
                dimension.ID = item.QuestionID;
                dimension.DisplayName = item.DisplayName;

                // Use display name as the backend name is empty, type == 1
                if (string.IsNullOrEmpty(item.BackendName))
                {
                    // An empty backend name would show as a blank combo entry, so the display name
                    // is used for it.
                    dimension.BackendName = dimension.DisplayName;
                }
                else
                {
                    dimension.BackendName = item.BackendName;
                }

                cboRangeVariables.Items.Add(new RangeVariable(BOMRuleLookupTypes.StructureDimensionBased, dimension));
            }

            // Add the built in variables
            cboRangeVariables.Items.Add(new RangeVariable(BOMRuleLookupTypes.MullLength, null));
            // The two built-in variables carry no dimension; LoadRangeTableValues matches them by
            // type alone.
            cboRangeVariables.Items.Add(new RangeVariable(BOMRuleLookupTypes.MullWidth, null));

            // Sorting orders the items by their ToString text, so dimensions and built-ins are
            // mixed alphabetically.
            cboRangeVariables.Sorted = true;

            // The two built-ins make the count at least two, so index 0 is selected here and
            // UpdateTableValues later finds a selected item to cast.
            if (cboRangeVariables.Items.Count > 0)
            {
                cboRangeVariables.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Sets left side UI control enable/disable state based on editing setting
        /// </summary>
        /// <param name="Enabled">True to enable, False to Disable</param>
        private void SetRangeEnableState(bool Enabled)
        {
            // Add, Edit, Cancel and InitializeRange all switch editing through this method, so the
            // flag and every control below change together.
            m_bEditingEnabled = Enabled;

            // Top UI Group
            tbxRangeName.Enabled = Enabled;
            cboRangeVariables.Enabled = Enabled;

            btnRangeSave.Enabled = Enabled;
            btnRangeCancel.Enabled = Enabled;
            btnRangeAddRow.Enabled = Enabled;
            btnRangeDeleteRow.Enabled = Enabled;
            btnRangeDown.Enabled = Enabled;
            btnRangeUp.Enabled = Enabled;

            tsbPaste.Enabled = Enabled;
            tsbInsert.Enabled = Enabled;
            // The shared context menu's item at index 1 is enabled together with the paste
            // buttons.
            m_ctmGridRightClickMenu.MenuItems[1].Enabled = Enabled;

            // Tool Strip Buttons - Reversed
            btnRangeCopy.Enabled = !Enabled;
            btnRangeAdd.Enabled = !Enabled;
            btnRangeDelete.Enabled = !Enabled;
            btnRangeEdit.Enabled = !Enabled;

            // Lookup Names Data Grid
            dgvRange.Enabled = !Enabled;

            // Range Records
            dgvRangeRecords.ReadOnly = !Enabled;

            // With no tables listed, Edit, Delete and Copy stay off, since each reads the selected
            // row or the current lookup.
            if (dgvRange.Rows.Count == 0)
            {
                btnRangeEdit.Enabled = false;
                btnRangeDelete.Enabled = false;
                btnRangeCopy.Enabled = false;
            }
        }

        private void RefreshRanges()
        {
            // The cursor in place before the reload is put back afterwards.
            Cursor _cursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            LoadRangeTables();

            // A reload always ends outside editing mode.
            InitializeRange();

            this.Cursor = _cursor;
        }

        private void InitializeRange()
        {
            SetRangeEnableState(false);
        }

        private void ClearRangeProperties()
        {
            // Notes state is reset with the fields so notes from a previous table or from an
            // unsaved new table are not carried over.
            _lastLoadedLookup = null;
            _notesForNewTable = null;
            // The no-notes icon is the default; LoadRangeTableValues switches it when the loaded
            // table has notes.
            btnTableNotes.Image = WeltaRiaEditor.Properties.Resources.XPNoNotes;
            tbxRangeName.Clear();
            dgvRangeRecords.Rows.Clear();
        }

        private void LoadRangeTableValues()
        {
            // Clears first, so when no table is selected the right side stays empty.
            ClearRangeProperties();

            if (LookupTableUiHelper.GetCurrentTable(dgvRange) != null)
            {
                // The record list is read from storage on every selection change.
                RuleLookupDimRecordList oNewlySelectedTable = GetCurrentDimensionalRecordList();

                // The stored lookup becomes the one that Save, Delete, Copy and notes act on next.
                _currentLookup = oNewlySelectedTable.ParentLookup;

                // Update notes indicator.
                if (!string.IsNullOrWhiteSpace(oNewlySelectedTable.ParentLookup.TableNotes))
                {
                    btnTableNotes.Image = WeltaRiaEditor.Properties.Resources.XPNotes;
                }

                tbxRangeName.Text = oNewlySelectedTable.ParentLookup.Name;

                // Select the variable in the drop down.
                RangeVariable rangeVariable = null;

                foreach (RangeVariable variable in cboRangeVariables.Items)
                {
                    // A table matches an item when its BOM lookup type equals the item's type;
                    // dimension-based items also need the same dimension ID, while built-ins match
                    // on type alone. If none matches, the combo keeps its previous choice.
                    if (variable.RangeLookupTableType == oNewlySelectedTable.ParentLookup.BOMLookupType)
                    {
                        // Make sure it is the right dimension!
                        bool bFound = false;
                        if (variable.RangeLookupTableType == BOMRuleLookupTypes.StructureDimensionBased)
                        {
                            bFound = variable.Dimension.ID == oNewlySelectedTable.ParentLookup.MainDimensionID;
                        }
                        else
                        {
                            bFound = true;
                        }

                        if (bFound)
                        {
                            rangeVariable = variable;
                            break;
                        }
                    }
                }

                if (rangeVariable != null)
                {
                    cboRangeVariables.SelectedItem = rangeVariable;
                }

                // Fill in the range table values.
                if (oNewlySelectedTable.ParentLookup.GroupID != 0)
                {
                    // Only a table with a group ID has stored rows to show.
                    LoadRangeRecords(oNewlySelectedTable);
                }

                // Kept for the notes features, which read its ParentLookup.
                _lastLoadedLookup = oNewlySelectedTable;
            }
        }

        private RuleLookupDimRecordList GetCurrentDimensionalRecordList()
        {
            // 8.12.2.2 -- Removed return non null report; consistent logic
            //      will not tolerate and how the heck was null previously handled??? was there a bug ignored forever??? JIRA-5831 -> JIRA-5836
            RuleLookupDimRecordList tableList = new RuleLookupDimRecordList();

            // Get the selected table in the dgvRange grid.
            TormeVex.NameValue.NameID oSelectedRuleTableName = LookupTableUiHelper.GetCurrentTable(dgvRange);
            // With nothing selected, the empty list created above is returned.
            if (oSelectedRuleTableName != null)
            {
                // Records are read by the selected table's ID with the BillOfMaterials use type.
                tableList = _appObject.DataAccess.GetRuleLookupDimensionRecordList(oSelectedRuleTableName.ID, RuleLookupUseTypes.BillOfMaterials, true);
            }

            return tableList;
        }

        private void UpdateTableValues()
        {
            // Covers a save with no table loaded. The new lookup gets the BOMLookups use type, just as
            // the Add button sets it.
            if (_currentLookup == null)
            {
                _currentLookup = new RuleLookup();

                // Important for Reference to Parameters and Params screen dimensions etc.
                _currentLookup.UseType = RuleLookupUseTypes.BOMLookups;
            }

            // The text box, not the name loaded earlier, is what gets saved, so a rename reaches
            // new and stored tables alike.
            _currentLookup.Name = tbxRangeName.Text;
            // A stored table comes back under the use type the data access reads BOM_LookupTables by
            // (BillOfMaterials); it saves them under BOMLookups.
            _currentLookup.UseType = RuleLookupUseTypes.BOMLookups;

            // Determine the variable type.
            RangeVariable selectedRangeVariable = (RangeVariable)cboRangeVariables.SelectedItem;
            // FillVariableDropdown always selects an item, so SelectedItem is a RangeVariable
            // here.
            BOMRuleLookupTypes type = selectedRangeVariable.RangeLookupTableType;
            _currentLookup.BOMLookupType = type;

            if (type == BOMRuleLookupTypes.StructureDimensionBased)
            {
                // A dimension-based table records the chosen dimension and its ID.
                _currentLookup.MainDimension = selectedRangeVariable.Dimension;
                _currentLookup.MainDimensionID = _currentLookup.MainDimension.ID;
            }
            else
            {
                // Built-in variables store an empty dimension and Guid.Empty as the ID.
                _currentLookup.MainDimension = new RecordIdAndName();
                _currentLookup.MainDimensionID = Guid.Empty;
            }
        }

        private bool Save()
        {
            bool bOKToSave = false;

            // Moving focus to the name box ends any open cell edit, so its validation runs and its
            // value is committed before the rows are read.
            tbxRangeName.Focus();

            // Nothing is written unless validation passes, including the user's Yes to the gap
            // prompt.
            if (ValidRangeRecord())
            {
                UpdateTableValues();

                if (SaveRange())
                {
                    // The reload refills the table list and leaves editing mode.
                    RefreshRanges();
                    bOKToSave = true;
                }
            }

            // bOKToSave is set back to true if save goes through.
            if (m_iEditRowIndex != -1 && bOKToSave)
            {
                // After a save, the row at m_iEditRowIndex is selected and scrolled into view
                // again and its values reloaded. Example: editing the third table stores index 2,
                // so row 2 is reselected after the refresh. Copy also reaches this with whatever
                // index the last Add or Edit left, or 0 if neither ran.
                dgvRange.Rows[m_iEditRowIndex].Selected = true;
                dgvRange.FirstDisplayedScrollingRowIndex = m_iEditRowIndex;
                dgvRangeRecords.Rows.Clear();
                LoadRangeTableValues();
            }

            return bOKToSave;
        }

        private bool SaveRange()
        {
            bool bSaved = false;

            // A group ID above zero means the table is already stored; Copy sets it to zero, so a
            // copy takes the insert branch.
            bool bExistingTable = (_currentLookup != null) && (_currentLookup.GroupID > 0);

            if (_currentLookup != null)
            {
                // The notes helper gets the current lookup, the stored one last loaded and any
                // notes typed for a new table; its result is passed to both the add and the update
                // call.
                bool bNewValue = DimensionalLookupsControl.PrepareNotesForSave(
                    _currentLookup, _lastLoadedLookup != null ? _lastLoadedLookup.ParentLookup : null, bExistingTable, _notesForNewTable);

                if (!bExistingTable)
                {
                    int iNewID;
                    // A new pricing group is created first; its ID becomes the table's GroupID,
                    // which the lookup table row and every range record then carry.
                    _appObject.DataAccess.AddDimAttrPricingGroup(_currentLookup.Name, out iNewID);
                    _currentLookup.GroupID = iNewID;

                    _appObject.DataAccess.AddRuleLookupTable(_currentLookup, bNewValue);

                    // Save the change.
                    _appObject.ChangeControl.SaveBOMLookupChange(_currentLookup, ChangeControlObjectTypes.BOMRuleTable, ChangeControlActions.Added);
                }
                else
                {
                    // Evaluated before the update calls change the stored table; when true, a
                    // reminder about scripts is shown after the save.
                    bool bVariableOriginallyUsedInRuleScript = LookupTableHelper.EditRequiresScriptChanges(_currentLookup, null, _appObject.DataAccess);

                    _appObject.DataAccess.UpdateDimAttrPricingGroup(_currentLookup.Name, _currentLookup.GroupID);
                    _appObject.DataAccess.UpdateRuleLookupTable(_currentLookup, bNewValue);
                    bExistingTable = true;

                    // Save the change.
                    _appObject.ChangeControl.SaveBOMLookupChange(_currentLookup, ChangeControlObjectTypes.BOMRuleTable, ChangeControlActions.Modified);

                    // 8.12.2.2 W# 160831-000001 - Remind about scripts after changing lookup dimension.
                    if (bVariableOriginallyUsedInRuleScript)
                    {
                        MessageBox.Show(this, WeltaRiaEditor.TemplatesLogicCore.Strings.MessageUpdateScriptAfterLookupEdit, this.Text, MessageBoxButtons.OK);
                    }
                }

                // Rows are written last for new and stored tables alike; stored ones have their
                // old rows deleted first.
                SaveRangeRecords(bExistingTable);

                // Returns false only when there is no current lookup.
                bSaved = true;
            }

            return bSaved;
        }

        private void SaveRangeRecords(bool bExistingTable)
        {
            string sSQL;

            if (bExistingTable)
            {
                // The old rows are removed first, so the insert below replaces the whole set
                // rather than adding to it.
                sSQL = "DELETE FROM DimAttrPricing WHERE GroupID = " + _currentLookup.GroupID;
                m_oAHC.ExecuteSQLNonQuery(m_oAHC.Settings.ConnectionString, sSQL);
            }

            // All rows go out in one statement: this INSERT followed by SELECT lines joined with
            // UNION ALL.
            sSQL = "INSERT INTO DimAttrPricing (Code, Width, Height, AttrValue, GroupID, TotalWidthAndHeight) ";

            // For each range row.
            foreach (DataGridViewRow row in dgvRangeRecords.Rows)
            {
                // ValidRangeRecord has already checked the min and max cells for null and with the
                // same current-culture parse, so these calls see numbers.
                double dMin = double.Parse(row.Cells[clmnMin.Index].Value.ToString());
                double dMax = double.Parse(row.Cells[clmnMax.Index].Value.ToString());
                string sValue = row.Cells[clmnValue.Index].Value.ToString();

                // Subtracting a small number from the Min for the first row.
                if (row.Index == 0)
                {
                    // Only the first row's min is stored, as an extra record with value '-'
                    // lowered by the offset. Example: rows (0,10,A) and (10,20,B) give Width
                    // values -0.00001, 9.99999 and 19.99999 with values '-', A and B.
                    dMin = dMin - REDUCE_BY_VALUE;
                    sSQL += "SELECT N'-', ";
                    sSQL += dMin.ToString("R", CultureInfo.InvariantCulture) + ", "; // invariant culture for floats on international systems
                    sSQL += "'', ";
                    sSQL += "N'-', ";
                    sSQL += _currentLookup.GroupID + ", ";
                    sSQL += dMin.ToString("R", CultureInfo.InvariantCulture);
                    sSQL += " UNION ALL ";
                }

                // Each row then stores only its max, lowered by the offset, with its value; the
                // mins of later rows are not written.
                dMax = dMax - REDUCE_BY_VALUE;
                sSQL += "SELECT N'-', ";
                sSQL += dMax.ToString("R", CultureInfo.InvariantCulture) + ", "; // invariant culture for floats on international systems
                sSQL += "'', ";
                // The value text goes through the SQL helper before being wrapped in N'...'.
                sSQL += "N'" + SQLHelper.MakeSQLStatementSafeQuotesAllowed(sValue) + "', ";
                sSQL += _currentLookup.GroupID + ", ";
                sSQL += dMax.ToString("R", CultureInfo.InvariantCulture);
                sSQL += " UNION ALL ";
            }

            // Remove last UNION ALL
            sSQL = sSQL.Remove(sSQL.LastIndexOf("UNION ALL"));

            // The last UNION ALL was cut off just before this; an empty grid would have no such
            // text to find, and ValidRangeRecord refuses an empty grid before this runs.
            m_oAHC.ExecuteSQLNonQuery(m_oAHC.Settings.ConnectionString, sSQL);
        }

        private void LoadRangeRecords(RuleLookupDimRecordList oNewlySelectedTable)
        {
            // Rebuilds grid rows from the stored records: the first record only supplies the first
            // min, and each later record makes a row whose min is the previous record's raised
            // width.
            double dPreviousMax = 0;
            double dMax = 0;

            // Fill in the range table values.
            dgvRangeRecords.Rows.Clear();
            for (int i = 0; i < oNewlySelectedTable.Count; i++)
            {
                // Get the current RuleLookupDimRecord.
                RuleLookupDimRecord lookupRecord = oNewlySelectedTable[i];

                // Get the MAX and VALUE cols.
                dMax = lookupRecord.Width;
                // Undoes the offset from SaveRangeRecords. Example: stored -0.00001, 9.99999 and
                // 19.99999 give rows (0,10) and (10,20).
                dMax += REDUCE_BY_VALUE;

                // If this is the first row, just set min to max, and don't add the row.
                if (i == 0)
                {
                    // The first record becomes only the next row's min and adds no row.
                    dPreviousMax = dMax;
                }
                else
                {
                    // Add the cells to the grid.
                    dgvRangeRecords.Rows.Add(new object[] { dPreviousMax, dMax, lookupRecord.AttrValue });
                    // Each row's min is the previous max, so a gap saved from the grid comes back
                    // closed.
                    dPreviousMax = dMax;
                }
            }
        }

        private bool DeleteRange()
        {
            bool bSuccess = false;

            // Nothing happens without a loaded lookup that has a group ID.
            if (_currentLookup != null && _currentLookup.GroupID != 0)
            {
                // Looks for lookup columns that point at this group ID and fetches the names of
                // their lookup tables.
                string sSQL = string.Format("SELECT blc_ID, blc_LookupID, BLT.blt_Name FROM BOM_LookupColumns BLC INNER JOIN BOM_LookupTables BLT ON blc_LookupTableID = BLT.blt_ID WHERE blc_LookupID = {0}", _currentLookup.GroupID);
                DataSet dsDimLookupUsed = m_oAHC.ExecuteSQLQuery(m_oAHC.Settings.ConnectionString, sSQL);
                // When any reference exists, the names are listed and nothing is deleted.
                if (dsDimLookupUsed.Tables[0].Rows.Count > 0)
                {
                    // The dim attr score is used by another rule so it cannot be deleted
                    string sMessage = "This Range Table is referenced by: \n";
                    for (int i = 0; i < dsDimLookupUsed.Tables[0].Rows.Count; i++)
                    {
                        sMessage = sMessage + dsDimLookupUsed.Tables[0].Rows[i]["blt_Name"] + "\n";
                    }
                    sMessage = sMessage + "You must remove this Range Table from all Lookups before it can be deleted.";

                    MessageBox.Show(sMessage, "Delete Range Table", MessageBoxButtons.OK);
                }
                else
                {
                    // Rows, then the pricing group, then the lookup table row are deleted; the
                    // table row is matched by the lookup's ID, the other two by its GroupID.
                    sSQL = "DELETE FROM DimAttrPricing WHERE GroupID = " + _currentLookup.GroupID;
                    m_oAHC.ExecuteSQLNonQuery(m_oAHC.Settings.ConnectionString, sSQL);
                    sSQL = "DELETE FROM DimAttrPricingGroup WHERE GroupID = " + _currentLookup.GroupID;
                    m_oAHC.ExecuteSQLNonQuery(m_oAHC.Settings.ConnectionString, sSQL);
                    sSQL = "DELETE FROM BOM_LookupTables WHERE blt_ID = " + _currentLookup.ID;
                    m_oAHC.ExecuteSQLNonQuery(m_oAHC.Settings.ConnectionString, sSQL);
                    // Change control records the deletion after all three statements have run.
                    _appObject.ChangeControl.SaveBOMLookupChange(_currentLookup, ChangeControlObjectTypes.BOMRuleTable, ChangeControlActions.Deleted);
                    bSuccess = true;
                }
            }

            return bSuccess;
        }

        /// <summary>
        /// Creates an exact copy of the range currently selected, but with a new name
        /// </summary>
        /// 
        /// <returns> If the copy was successful or not </returns>
        private bool CopyRange()
        {
            frmInputDialogBox inputBox = new frmInputDialogBox();
            inputBox.Text = "Name of New Table";
            // The suggested name is the current name with Copy appended; for example, Widths
            // becomes WidthsCopy.
            inputBox.InputValue = _currentLookup.Name + "Copy";
            inputBox.StartPosition = FormStartPosition.CenterParent;
            inputBox.Icon = this.Icon;
            inputBox.ShowDialog();

            string strNewName = string.Empty;
            // Cancel returns without changes; OK goes on to the name checks.
            if (inputBox.DialogResult == DialogResult.Cancel)
            {
                inputBox.Dispose();
                return false;
            }
            else if (inputBox.DialogResult == DialogResult.OK)
            {
                strNewName = inputBox.InputValue;
                inputBox.Dispose();

                // 8.12.2.2 -- Added empty name check because inputbox will return string.Empty on OK button click.  Ok, I suppose 
                //          it works, but would have dialog verify OK click with non-empty value.  JIRA-5838.
                if (string.IsNullOrEmpty(strNewName))
                {
                    MessageBox.Show("The new range table must have a name", "Cannot Copy", MessageBoxButtons.OK);
                    return false;
                }

                // 8.12.2.2 - JIRA-5832 - Check for existing name.
                string error = LookupTableHelper.ValidateLookupTableName(_appObject.DataAccess, strNewName, -1, RuleLookupUseTypes.BOM);
                if (!string.IsNullOrWhiteSpace(error))
                {
                    MessageBox.Show(error, "Cannot Copy", MessageBoxButtons.OK);
                    return false;
                }
            }

            // The copy takes its variable and type from the source; GroupID 0 makes SaveRange
            // create a new group and store it as a new table.
            RuleLookup newTable = new RuleLookup();
            newTable.Name = strNewName;
            newTable.UseType = RuleLookupUseTypes.BOMLookups;
            newTable.MainDimension = _currentLookup.MainDimension;
            newTable.MainDimensionID = _currentLookup.MainDimensionID;
            newTable.GroupID = 0; //will be assigned later when blt_ID is assigned
            newTable.BOMLookupType = _currentLookup.BOMLookupType;
            // The source is kept so the form can point back at it if saving the copy fails.
            RuleLookup sourceLookup = _currentLookup;
            _currentLookup = newTable;

            // Save reads the name from the text box and the rows from the grid, which still shows
            // the source table's rows, so those become the copy's rows.
            tbxRangeName.Text = _currentLookup.Name;
            bool bCopied = Save();
            if (!bCopied)
            {
                // On failure the form points back at the source table and its name.
                _currentLookup = sourceLookup;
                tbxRangeName.Text = sourceLookup.Name;
            }
            return bCopied;
        }

        #endregion

        #region Validations
        /// <summary>
        /// Validates the range table data.
        /// </summary>
        /// <returns></returns>
        private bool ValidRangeRecord()
        {
            // Checks run in groups and stop at the first failing one: name rules, then unique
            // name, then cell values, then overlap and gaps. Each failure shows its own message.
            bool valid = true;
            string value;
            string curName;
            curName = tbxRangeName.Text;

            //Validate Name
            if (tbxRangeName.Text.Length == 0)
            {
                MessageBox.Show("The range lookup name can't be null.  Please enter a name.", "Save Range Lookup", MessageBoxButtons.OK);
                valid = false;
            }
            else if (tbxRangeName.Text.Length > 50)
            {
                MessageBox.Show("The range lookup name can't have a character length greater than 50.", "Save Range Lookup", MessageBoxButtons.OK);
                valid = false;
            }
            else if (StringContainsSpecialCharacter(tbxRangeName.Text))
            {
                MessageBox.Show("The range lookup name can't have special characters (+, /, ?, %, #, &, <, >, ', \").", "Save Range Lookup", MessageBoxButtons.OK);
                valid = false;
            }
            else if (dgvRangeRecords.Rows.Count == 0)
            {
                // At least one row is required; SaveRangeRecords relies on this.
                MessageBox.Show("You must have at least one record.", "Save Range Lookup", MessageBoxButtons.OK);
                valid = false;
            }

            if (valid)
            {
                //Check for unique name
                foreach (DataGridViewRow dgvr in dgvRange.Rows)
                {
                    // A new table (GroupID 0) is compared against every listed name; a stored one
                    // skips the selected row, which is its own entry, since dgvRange is disabled
                    // while editing. The comparison is case-sensitive.
                    if (_currentLookup.GroupID == 0 || dgvr != dgvRange.SelectedRows[0])
                    {
                        value = dgvr.Cells["clmnRanges"].Value.ToString();
                        if (curName.Equals(value))
                        {
                            valid = false;
                            break;
                        }
                    }
                }

                if (!valid)
                {
                    MessageBox.Show("The range lookup name already exists.  Please make the name unique.", "Save Range Lookup", MessageBoxButtons.OK);
                }
                else
                {
                    //Validate individual data values
                    bool bValidNums = true;
                    foreach (DataGridViewRow dgvRow in dgvRangeRecords.Rows)
                    {
                        bool value_cell;

                        foreach (DataGridViewCell dgvCell in dgvRow.Cells)
                        {
                            // Min and max cells must parse as numbers, while the value cell only
                            // has to be non-null. Failing cells turn red and passing ones white,
                            // so marks left by an earlier save attempt are cleared.
                            value_cell = (dgvCell.OwningColumn == clmnValue);
                            if (dgvCell.Value == null ||
                                (!value_cell &&
                                !IsNumeric(dgvCell.Value)))
                            {
                                dgvCell.Style.BackColor = Color.Red;
                                bValidNums = false;
                            }
                            else
                            {
                                dgvCell.Style.BackColor = Color.White;
                            }
                        }
                    }

                    if (bValidNums == false)
                    {
                        MessageBox.Show("Range mins, maxs, and values must be numeric values.", "Save Range Lookup", MessageBoxButtons.OK);
                        dgvRangeRecords.Focus();
                        valid = false;
                    }
                    else
                    {
                        // Each row is compared with the previous row's min and max; the first row
                        // is never checked.
                        bool bruleOverlap = false;
                        bool bMissingValue = false;
                        double dPreviousValue = 0;
                        double dStoredPrevValue = 0;
                        double dMin = 0;
                        double dMax = 0;

                        foreach (DataGridViewRow dgvr in dgvRangeRecords.Rows)
                        {
                            // Remember min and max of the last row.
                            dStoredPrevValue = dMin;
                            dPreviousValue = dMax;

                            // 8.12.2.2 TF434058 - Was using Value field on the left with Max field on a new row...
                            // set min ( aka current value ).
                            double.TryParse(dgvr.Cells["clmnMin"].Value.ToString(), out dMin);
                            // set max ( aka lookup value).
                            double.TryParse(dgvr.Cells["clmnMax"].Value.ToString(), out dMax);

                            // Never validate the first record.
                            if (dgvr.Index != 0)
                            {
                                // If new value is less than max value of the last row.
                                if ((dMin > dStoredPrevValue && dMin < dPreviousValue) ||
                                    (dMax > dStoredPrevValue && dMax < dPreviousValue) ||
                                    (dPreviousValue > dMax))
                                {
                                    // Change all the fields to red.
                                    foreach (DataGridViewCell dgvCell in dgvr.Cells)
                                    {
                                        // A row overlaps when its min or max lies strictly inside
                                        // the previous row's range, or when the previous max
                                        // exceeds its max. Example: after (0,10), row (5,20) has
                                        // min 5 inside (0,10) and row (10,8) has 10 > 8, so both
                                        // turn red, while row (10,20) passes.
                                        dgvCell.Style.BackColor = Color.Red;
                                    }

                                    bruleOverlap = true;
                                }

                                // If new value is not equal to max value of the last row...
                                if (dMin != dPreviousValue)
                                {
                                    // Any min that differs from the previous max counts as a gap.
                                    // Example: after (0,10), row (12,20) is a gap; it is saved
                                    // without its min and loads back as (10,20).
                                    bMissingValue = true;
                                }
                            }
                        }

                        if (bruleOverlap)
                        {
                            // Overlap blocks the save; a gap only asks, and Yes lets the save go
                            // on.
                            MessageBox.Show("Ranges can't overlap and must be in order.", "Save Range Lookup", MessageBoxButtons.OK);
                            dgvRangeRecords.Focus();
                            valid = false;
                        }
                        else if (bMissingValue)
                        {
                            valid = MessageBox.Show("Non-sequential ranges exist. Min values will be adjusted to fill in the gaps. Do you want to continue to save?",
                                  "Save Range Lookup", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes;
                        }
                    }
                }
            }
            return valid;
        }

        /// <summary>
        /// A method to verify if a string has special chacarters.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private bool StringContainsSpecialCharacter(string value)
        {
            bool returnValue = false;

            // These are the ten characters named in the validation message.
            if (value.Contains("+") ||
                value.Contains("/") ||
                value.Contains("?") ||
                value.Contains("%") ||
                value.Contains("#") ||
                value.Contains("&") ||
                value.Contains("<") ||
                value.Contains(">") ||
                value.Contains("'") ||
                value.Contains("\""))
            {
                returnValue = true;
            }
            return returnValue;
        }

        /// <summary>
        /// A method to verify if an Object is a double data type.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        private bool IsNumeric(Object obj)
        {

            bool returnValue = false;

            if (obj != null)
            {
                double value;
                // Parses with the current culture, matching the double.Parse in SaveRangeRecords;
                // null gives false.
                returnValue = double.TryParse(obj.ToString(), out value);
            }

            return returnValue;
        }

        #endregion

        /// <summary>
        /// Copies the given ranges in the lookupgrid
        /// </summary>
        private void DoCopy(GridCopyPasteEventArgs e)
        {
            // Only DataGridView grids are handled; any other grid type does nothing, and DoPaste
            // acts the same way.
            if (e.GridControlType == GridControlTypes.DataGridView)
            {
                DataGridViewCopyPasteManager.CopySelectedToClipboard((DataGridView)e.GridControl);
            }
        }

        /// <summary>
        /// Pastes the given ranges in the lookupgrid, overwriting those that are existing
        /// </summary>
        private void DoPaste(GridCopyPasteEventArgs e)
        {
            if (e.GridControlType == GridControlTypes.DataGridView)
            {
                DataGridViewCopyPasteManager sm = new DataGridViewCopyPasteManager();
                // The second argument is true only for InsertCopiedRows, so the Paste button and
                // the menu item share the normal paste path.
                sm.PasteClipboard((DataGridView)e.GridControl, e.FuntionType == GridCopyPasteFunctionTypes.InsertCopiedRows);
            }
        }

        #region Helpers
        /// <summary>
        /// Class to hold the variable type and dimension.
        /// </summary>
        private class RangeVariable
        {
            /// <summary>
            /// Combo item pairing a lookup type with the dimension it is based on; Dimension is
            /// null for the built-in types.
            /// </summary>
            public BOMRuleLookupTypes RangeLookupTableType { get; set; }
            public RecordIdAndName Dimension { get; set; }

            public RangeVariable(BOMRuleLookupTypes RangeLookupTableType, RecordIdAndName Dimension)
            {
                this.RangeLookupTableType = RangeLookupTableType;
                this.Dimension = Dimension;
            }

            /// <summary>
            /// Text shown and sorted in the combo. A dimension item shows its backend name, which
            /// FillVariableDropdown fills from the display name when blank; MullWidth shows as Mull
            /// Thickness, and any other type as an empty string.
            /// </summary>
            public override string ToString()
            {
                string value = string.Empty;

                switch (RangeLookupTableType)
                {
                    case BOMRuleLookupTypes.StructureDimensionBased:
                        value = Dimension.BackendName;
                        break;
                    case BOMRuleLookupTypes.MullLength:
                        value = "Mull Length";
                        break;
                    case BOMRuleLookupTypes.MullWidth:
                        value = "Mull Thickness";
                        break;
                }

                return value;
            }
        }
        #endregion

        private void btnTableNotes_Click(object sender, System.EventArgs e)
        {
            DisplayTableNotes(false);
        }

        private void DisplayTableNotes(bool readOnly)
        {
            // A table with a group ID above zero is already stored.
            bool existingTable = (_currentLookup != null) && (_currentLookup.GroupID > 0);

            // Notes can be written as new-table notes only while editing a table that is not yet
            // stored; those notes go into _notesForNewTable by reference and wait there for
            // SaveRange. The button and the stored lookup last loaded are passed along too.
            DimensionalLookupsControl.DisplayTableNotes(readOnly, m_bEditingEnabled && !existingTable, ref _notesForNewTable, _lastLoadedLookup != null ? _lastLoadedLookup.ParentLookup : null, _appObject, this, btnTableNotes);
        }

        #region 8.12.2.2 -- JIRA-6043 - Added cell validation logic
        /// <summary>
        /// Only min and max cells are checked here; empty text passes and is left to the save-time
        /// checks, while non-numeric text shows a message and Cancel keeps the user in the cell.
        /// </summary>
        private void dgvRangeRecords_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            //Check if min or max.
            if (e.ColumnIndex == clmnMin.Index || e.ColumnIndex == clmnMax.Index)
            {
                double dTempValue;

                //Validate number is numeric
                if (!string.IsNullOrEmpty(e.FormattedValue.ToString()) && !double.TryParse(e.FormattedValue.ToString(), out dTempValue))
                {
                    MessageBox.Show("Please enter a valid numeric value.");
                    e.Cancel = true;
                }
            }
        }

        private void dgvRangeRecords_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            //Check if min or max.
            if (e.ColumnIndex == clmnMin.Index || e.ColumnIndex == clmnMax.Index)
            {
                // After a min or max passes validation, text that parses is replaced by the
                // double. Example: typing 10.5 stores the double 10.5 in place of the text.
                if (dgvRangeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
                {
                    double dParseValue = 0;

                    //If value passes all checks, store it as a number.
                    if (double.TryParse(dgvRangeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString(), out dParseValue))
                    {
                        dgvRangeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = dParseValue;
                    }
                }
            }
        }
        #endregion
    }
}
