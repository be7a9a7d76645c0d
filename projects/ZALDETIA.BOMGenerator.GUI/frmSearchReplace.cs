/*
 * Lets the user search BOM rules and BOM lookup tables for a value, list the matches in two grids,
 * and replace the value in chosen rows or in every row. The constructor fills the scope dropdown
 * and caches the known part numbers. Find runs DoSearch, which queries the data access layer into
 * _rulesResults and _tablesResults; PopulateGrids then writes them to the grids and
 * EnableFindReplaceButtons recomputes which buttons are enabled. Rule replacements first take
 * locks grouped by rule list through GetLocksForReplace, and ClearLocksAfterReplace releases them
 * afterwards; table replacements take no locks. Double-clicking a row opens the matching rule or
 * lookup table editor.
 */
using WeltaRiaEditor;
using WeltaRiaEditor.RuleBuilder.UI;
using WeltaRiaEditor.RuleBuilder.UI.Forms;
using WeltaRiaEditor.TemplatesLogicCore;
using Strings = ZALDETIA.BOMGenerator.GUI.Resources.Strings;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ZALDETIA.BOMGenerator.GUI
{
    public partial class frmSearchReplace : Form
    {

        /// <summary>
        /// Supplies the data access layer, change control, and the user identity used for locks.
        /// Every search, replace and edit in this form goes through it.
        /// </summary>
        EditorAppObject _editorAppObject = null;
        /// <summary>
        /// Results of the last search. Null means that category was not searched or was cleared,
        /// and PopulateGrids and EnableFindReplaceButtons treat null and empty lists differently.
        /// </summary>
        List<BOMRuleActionSearchResult> _rulesResults;
        List<BOMLookupTableSearchResult> _tablesResults;


        /// <summary>
        /// Loaded once in the constructor and never refreshed, so validate mode compares against
        /// the part numbers as they were when the form opened.
        /// </summary>
        HashSet<string> _partNumbers = null;



        // Constants to reference the "search dropdown" options.
        readonly string _searchDropdownAll;
        /// <summary>
        /// The scope handlers compare these by string equality with the dropdown's selected text,
        /// so the items added to the dropdown must be these exact instances or values.
        /// </summary>
        readonly string _searchDropdownRules;
        readonly string _searchDropdownTables;

        /// <summary>
        /// Holds the locks taken for the current rule replace batch until ClearLocksAfterReplace
        /// releases them and empties the list.
        /// </summary>
        List<Lock> _searchReplaceLocks = new List<Lock>();

        public frmSearchReplace(EditorAppObject editorAppObject)
        {
            // Must run first, because the dropdown, buttons and grids used below are created here.
            InitializeComponent();

            // Initialize our constant string values based from the localized resource files.
            _searchDropdownAll = Strings.SearchDropDownAll;
            // These readonly fields can only be assigned in the constructor, and they are read
            // from the localized resources, so the dropdown text follows the UI language.
            _searchDropdownRules = Strings.SearchDropDownRulesOnly;
            _searchDropdownTables = Strings.SearchDropDownTablesOnly;

            // Add the searchable items to the dropdown list.
            comboSearch.Items.Add(_searchDropdownAll);
            comboSearch.Items.Add(_searchDropdownRules);
            comboSearch.Items.Add(_searchDropdownTables);

            _editorAppObject = editorAppObject;

            // Loaded before SelectedItem is set below, so any handler fired by that assignment
            // already sees the part-number set.
            _partNumbers = _editorAppObject.DataAccess.GetPartNumbers();

            // Ensure the state of the dropdown, and buttons, reflects the initial state.
            comboSearch.SelectedItem = _searchDropdownAll;
            // No EnableFindReplaceButtons call is made here; the buttons stay disabled until a
            // text change or a search recomputes them.
            btnFind.Enabled = false;
            btnReplace.Enabled = false;
            btnReplaceAll.Enabled = false;
        }

        /// <summary>
        /// Matches the visible tab pages to the search scope. Hiding a tab also matters for
        /// replacing, because the replace handlers act only on a grid whose Visible is true.
        /// </summary>
        private void comboSearch_SelectedIndexChanged(object sender, EventArgs e)
        {
            var selectedItem = comboSearch.SelectedItem?.ToString();

            // In this branch the Tables page is removed before Rules is re-added. The Tables
            // branch below adds its page before removing Rules.
            if (selectedItem == _searchDropdownRules)
            {
                // If we selected an option that's meant to single out the Rules, then we'll want to remove the lookup tables page.

                // First, ensure the Tables tab exists before we attempt to remove it.
                if (tabSearchReplace.TabPages.Contains(tpTables))
                    tabSearchReplace.TabPages.Remove(tpTables);

                // We want to make sure that the Rules page is added back (if it's already there, this won't add a _second_ page).
                if (!tabSearchReplace.TabPages.Contains(tpRules))
                    tabSearchReplace.TabPages.Add(tpRules);
            }
            else if (selectedItem == _searchDropdownTables)
            {
                // If we selected an option that's meant to single out the Tables, then we'll want to remove the rules page.
                // We want to make sure that the Tables page is added back (if it's already there, this won't add a _second_ page).
                if (!tabSearchReplace.TabPages.Contains(tpTables))
                    tabSearchReplace.TabPages.Add(tpTables);
                
                // First, ensure the Rules tab exists before we attempt to remove it.
                if (tabSearchReplace.TabPages.Contains(tpRules))
                    tabSearchReplace.TabPages.Remove(tpRules);
            }
            else
            {
                // If nothing (or an invalid option) is selected, just make sure both pages are present.
                if (!tabSearchReplace.TabPages.Contains(tpTables))
                    tabSearchReplace.TabPages.Add(tpTables);

                // TabPages.Add appends at the end, so page order can change. For example, after
                // "Tables only" leaves just tpTables, choosing "All" appends tpRules after it,
                // giving Tables then Rules.
                if (!tabSearchReplace.TabPages.Contains(tpRules))
                    tabSearchReplace.TabPages.Add(tpRules);
            }
        }


        /// <summary>
        /// Find only runs the search; the grids and button states are rebuilt inside DoSearch.
        /// </summary>
        private void btnFind_Click(object sender, EventArgs e)
        {
            DoSearch();            
        }


        private void txtFind_TextChanged(object sender, EventArgs e)
        {
            EnableFindReplaceButtons();
        }


        private void txtReplace_TextChanged(object sender, EventArgs e)
        {
            // Enable/disable the find, replace, and replace all buttons based on a few conditions
            EnableFindReplaceButtons();
        }

     
        /// <summary>
        /// Replace enablement depends on which tab is selected, so a tab change must recompute the
        /// button states.
        /// </summary>
        private void tabSearchReplace_Selected(object sender, TabControlEventArgs e)
        {
            // Enable/disable the find, replace, and replace all buttons based on a few conditions
            EnableFindReplaceButtons();
        }

      
        private void btnReplace_Click(object sender, EventArgs e)
        {
            // Several selected cells can share one row, so this set makes sure each row is
            // replaced only once across both grids.
            HashSet<DataGridViewRow> replacedRows = new HashSet<DataGridViewRow>();
            // Rule rows are replaced only if locks for all their rule lists were taken. If locking
            // fails, no rule row changes, but the tables step below still runs.
            if (dgRules.Visible && GetLocksForReplace(dgRules.SelectedCells))
            {
                foreach (DataGridViewCell cell in dgRules.SelectedCells)
                {
                    DataGridViewRow dr = cell.OwningRow;
                    if (replacedRows.Add(dr))
                        DoReplaceForSingleRule(dr);
                }
                // Releases the locks only after every selected rule row has been processed.
                ClearLocksAfterReplace();
            }
            // Lookup table rows are replaced without taking any lock.
            if (dgTables.Visible)
            {
                foreach (DataGridViewCell cell in dgTables.SelectedCells)
                {
                    DataGridViewRow dr = cell.OwningRow;
                    if (replacedRows.Add(dr))
                        DoReplaceForSingleLookupTable(dr);
                }
            }
        }

  
        private void btnReplaceAll_Click(object sender, EventArgs e)
        {
            // Replace All asks for confirmation first, then processes every row of each visible
            // grid rather than only the selected cells.
            if (DialogResult.Yes == MessageBox.Show(Strings.ConfirmReplaceAll, this.Text,
MessageBoxButtons.YesNo))
            {
                if (dgRules.Visible && GetLocksForReplace(dgRules.Rows))
                {
                    foreach (DataGridViewRow dr in dgRules.Rows)
                    {
                        DoReplaceForSingleRule(dr);
                    }
                    ClearLocksAfterReplace();
                }
                if (dgTables.Visible)
                {
                    foreach (DataGridViewRow dr in dgTables.Rows)
                    {
                        DoReplaceForSingleLookupTable(dr);
                    }
                }
            }
        }

        private void DoReplaceForSingleRule(DataGridViewRow row)
        {
            // The rule ID comes from the hidden-or-visible RulesID column of this row, which
            // PopulateGrids filled from the search results.
            int ruleID = System.Convert.ToInt32(row.Cells[RulesID.Index].Value);
            string lookupTableName;
            // The unchecked state of chkSearch is passed as the last argument. When the helper
            // reports a change, it returns the text that is then shown in the description cell.
            if (LookupTableHelper.DoReplaceForSingleBomValueRule(_editorAppObject.DataAccess,
                _editorAppObject.ChangeControl, ruleID, out lookupTableName,
                txtFind.Text, txtReplace.Text, !chkSearch.Checked))
            {
                // The row stays yellow until the grid is cleared by a new search or a mode change.
                row.Cells[RulesDescription.Index].Value = lookupTableName;

                // Highlight the changed row.
                row.DefaultCellStyle.BackColor = Color.Yellow;
            }

        }


        /// <summary>
        /// Passes the table's ID and displayed name to the helper. Only the highlight changes on
        /// success; the count column is not recalculated.
        /// </summary>
        private void DoReplaceForSingleLookupTable(DataGridViewRow row)
        {
            int bomLutId = System.Convert.ToInt32(row.Cells[TablesID.Index].Value);
            string tableDescription = System.Convert.ToString(row.Cells[TablesDescription.Index].Value);

            if (LookupTableHelper.DoReplaceForSingleBomLookupTable(_editorAppObject.DataAccess,
                _editorAppObject.ChangeControl, bomLutId, tableDescription,
                txtFind.Text, txtReplace.Text, !chkSearch.Checked))
            {
                // Highlight the changed row.
                row.DefaultCellStyle.BackColor = Color.Yellow;
            }
        }

        /// <summary>
        /// Converts a cell selection into rows. Several cells in one row add that row more than
        /// once, so its rule ID can appear more than once in the lock list.
        /// </summary>
        private bool GetLocksForReplace(DataGridViewSelectedCellCollection dataGridViewSelectedCellCollection)
        {
            List<DataGridViewRow> selectedRows = new List<DataGridViewRow>();
            foreach (DataGridViewCell cell in dataGridViewSelectedCellCollection)
            {
                selectedRows.Add(cell.OwningRow);
            }

            return GetLocksForReplace(selectedRows);

        }

        /// <summary>
        /// Copies every grid row into a list so both callers can share the list-based overload.
        /// </summary>
        private bool GetLocksForReplace(DataGridViewRowCollection dataGridViewRowCollection)
        {
            List<DataGridViewRow> selectedRows = new List<DataGridViewRow>();
            foreach (DataGridViewRow row in dataGridViewRowCollection)
            {
                selectedRows.Add(row);
            }
            return GetLocksForReplace(selectedRows);
        }


        /// <summary>
        /// Groups rules by rule list and takes one detail lock per list. For example, rows (list 5,
        /// rule 11), (list 5, rule 12) and (list 7, rule 20) become {5:[11,12], 7:[20]}, which
        /// means two locks. An empty input takes no locks and returns true.
        /// </summary>
        private bool GetLocksForReplace(List<DataGridViewRow> rowsToLock)
        {
            bool lockSuccess = true;
            Dictionary<int, List<int>> ruleListAndRule = new Dictionary<int, List<int>>();
            int ruleListID;
            Lock newLock;

            foreach (DataGridViewRow row in rowsToLock)
            {
                ruleListID = System.Convert.ToInt32(row.Cells[colRuleListID.Index].Value);
                if (ruleListAndRule.ContainsKey(ruleListID))
                {
                    ruleListAndRule[ruleListID].Add(System.Convert.ToInt32(row.Cells[RulesID.Index].Value));
                }
                else
                {
                    ruleListAndRule.Add(ruleListID, new List<int>(new int[] { System.Convert.ToInt32(row.Cells[RulesID.Index].Value) }));
                }
            }
            foreach (int ruleListKey in ruleListAndRule.Keys)
            {
                // Create the lock
                newLock = LockHelper.CreateDetailLockForRules(_editorAppObject.UserID, _editorAppObject.UserName, ruleListKey, ruleListAndRule[ruleListKey]);
                // Each lock that succeeds is recorded in _searchReplaceLocks, so a later failure
                // can release the ones already taken.
                lockSuccess = newLock.ProcessLock(_editorAppObject.DataAccess, null,
                    Strings.ReplaceFailedDueToRuleLock);
                if (!lockSuccess)
                {
                    break; // out of foreach loop
                }
                _searchReplaceLocks.Add(newLock);
            }

            // On failure, the locks taken so far are released, and the caller skips the
            // replacement because false is returned.
            if (!lockSuccess)
            {
                // clean up
                ClearLocksAfterReplace();
                // Should already have the 'Failed to lock...' message with the failure.
            }
            return lockSuccess;
        }

        /// <summary>
        /// Unlocks every held lock and empties the list, so the next batch starts with no stale
        /// locks.
        /// </summary>
        private void ClearLocksAfterReplace()
        {
            foreach (Lock l in _searchReplaceLocks)
            {
                l.ProcessUnLock(_editorAppObject.DataAccess);
            }
            _searchReplaceLocks.Clear();
        }

        private void dgrules_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // Uses the first selected cell's row rather than the event's row index. The grid is
            // read-only, so a double-click normally selects the clicked cell.
            DataGridViewRow row = dgRules.SelectedCells[0].OwningRow;

            int ruleID = System.Convert.ToInt32(row.Cells[RulesID.Index].Value);
            int ruleListID = Convert.ToInt32(row.Cells[colRuleListID.Index].Value);
            // Locks only this one rule within its rule list while the editor is open.
            Lock newLock = LockHelper.CreateDetailLockForSingleRule(_editorAppObject.UserID, _editorAppObject.UserName, ruleListID, ruleID);

            //#235 - integration - Checking if the Rule is valid
            try
            {
                // The lock's success is kept and passed, inverted, as the first argument of
                // RuleDetailsForm. Editing proceeds whether or not the lock was obtained.
                bool ok = newLock.ProcessLock(_editorAppObject.DataAccess, null, WeltaRiaEditor.RuleBuilder.UI.Strings.RuleLocked);
                // Reads the same RulesID column by its name instead of its index.
                RuleDefinition ruleToEdit = _editorAppObject.DataAccess.GetFullRule(System.Convert.ToInt32(row.Cells["RulesID"].Value),
                                null);
                CoreRoutines.RuleValidationDataAccessWrapper wrapper = new CoreRoutines.RuleValidationDataAccessWrapper(_editorAppObject.DataAccess);
                CoreRoutines.ValidateRule(ruleToEdit, wrapper);
                //Adding the OldRuleName to the ChangeControlNote
                string OldRuleDescription = ruleToEdit.Description;
                string OldRuleGroup = ruleToEdit.GroupName;
                string[] errors;
                // Validation errors are only shown to the user; the editor still opens afterwards.
                if (CoreRoutines.IsRuleValid(ruleToEdit, out errors, wrapper) == false)
                {
                    string errorString = WeltaRiaEditor.RuleBuilder.UI.Strings.RuleErrors + Environment.NewLine;

                    foreach (string error in errors)
                    {
                        errorString = errorString + error + Environment.NewLine;
                    }

                    MessageBox.Show(this, errorString, this.Text, MessageBoxButtons.OK);
                }
                //#235 - integration - End( Checking if the Rule is valid)
                PKRuleViewUtility.LockPrimaryBomTarget = true;
                using (RuleDetailsForm ruleDetailsForm = new RuleDetailsForm(!ok, _editorAppObject))
                {
                    ruleDetailsForm.SourceRuleDefinition = ruleToEdit;
                    if (ruleDetailsForm.ShowDialog() == DialogResult.OK)
                    {
                        // The description is regenerated from the edited rule before saving, and
                        // that regenerated text is what the grid shows afterwards.
                        CoreRoutines.SetRuleDescription(ruleDetailsForm.SourceRuleDefinition, new GenerateDescriptionsContextInformation(_editorAppObject.DataAccess));
                        _editorAppObject.DataAccess.SaveRule(ruleDetailsForm.SourceRuleDefinition);
                        // Update change history
                        RuleListDetails ruleListDetails = _editorAppObject.DataAccess.GetRuleListDetails(ruleDetailsForm.SourceRuleDefinition.RuleListID.Value);
                        // The rule list details are fetched only to supply the BOM target ID and
                        // name for the change history entry.
                        _editorAppObject.ChangeControl.SaveRuleModifiedChange(OldRuleDescription, OldRuleGroup, ruleDetailsForm.SourceRuleDefinition,
                            ruleListDetails.BomTargetID, ruleListDetails.BomTargetName);
                        // Update our grid.
                        row.Cells[RulesDescription.Index].Value = ruleDetailsForm.SourceRuleDefinition.Description;
                    }
                }
            }
            finally
            {
                // Runs even if validation or saving throws, so the single-rule lock is always
                // released.
                if (newLock != null)
                {
                    newLock.ProcessUnLock(_editorAppObject.DataAccess);
                }
            }
        }

        private void dgTables_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            DataGridViewRow row = dgTables.SelectedCells[0].OwningRow;

            using (frmLookUps frm = new frmLookUps(_editorAppObject))
            {
                // Opens the lookup table editor for this table's ID. The grid row is not refreshed
                // after the dialog closes.
                frm.ShowDialog(System.Convert.ToInt32(row.Cells[TablesID.Index].Value));
            }
        }



        /// <summary>
        /// Does the search for the supplied text in the rules and tables
        /// </summary>
        private void DoSearch()
        {            
            // Both lists are reset so that a category outside the chosen scope ends up null.
            // PopulateGrids then leaves that grid empty, and Replace stays disabled for that tab.
            _rulesResults = null;
            _tablesResults = null;
            // Determine what to query based on what's chosen in the Search combo box.
            var selectedItem = comboSearch.SelectedItem?.ToString();
            // Search for all rules and tables (the default)
            if (selectedItem == _searchDropdownAll)
            {
                // The unchecked state of chkSearch and the validate flag are passed straight to
                // both queries, the same way the replace helpers receive them.
                _rulesResults = _editorAppObject.DataAccess.GetStandardValueBOMRulesForValue(txtFind.Text, !chkSearch.Checked, chbxValidateFullPartCodes.Checked);
                _tablesResults = _editorAppObject.DataAccess.GetBOMLookupTablesForAttributeValue(txtFind.Text, !chkSearch.Checked, chbxValidateFullPartCodes.Checked);
            }
            else if (selectedItem == _searchDropdownRules)
            {
                _rulesResults = _editorAppObject.DataAccess.GetStandardValueBOMRulesForValue(txtFind.Text, !chkSearch.Checked, chbxValidateFullPartCodes.Checked);
            }
            else if (selectedItem == _searchDropdownTables)
            {
                _tablesResults = _editorAppObject.DataAccess.GetBOMLookupTablesForAttributeValue(txtFind.Text, !chkSearch.Checked, chbxValidateFullPartCodes.Checked);
            }

            // The validate flag is read again here, so filtering matches the mode the queries ran
            // in.
            PopulateGrids(chbxValidateFullPartCodes.Checked);
        }


        /// <summary>
        /// Populate the grids with the search results
        /// </summary>
        private void PopulateGrids(bool ValidateFullPartCodes)
        {
            // Reset grid view contents
            dgRules.Rows.Clear();
            dgTables.Rows.Clear();

            // In validate mode some results are skipped, so this separate counter tracks the next
            // grid row. For example, values [A (known), B, C] give B at row 0 and C at row 1. In
            // normal mode every result gets a row, so index is used directly.
            int row = -1;
            // Populate rule grid
            if (_rulesResults != null)
            {
                for (int index = 0; index <= _rulesResults.Count - 1; index++)
                {
                    if (ValidateFullPartCodes)
                    {
                        // In validate mode, only rules whose value is not a known part number are
                        // listed.
                        if (!_partNumbers.Contains(_rulesResults[index].Value))
                        {
                            row += 1; // increment the count of rows that will be displayed in the grid.

                            dgRules.Rows.Add();

                            // Populate cells.
                            dgRules.Rows[row].Cells[RulesID.Index].Value = _rulesResults[index].RuleID;
                            dgRules.Rows[row].Cells[RulesDescription.Index].Value = _rulesResults[index].Description;
                            dgRules.Rows[row].Cells[colRuleListID.Index].Value = _rulesResults[index].RuleListID;
                        }


                    }
                    else
                    {
                        dgRules.Rows.Add();

                        // Populate cells.
                        dgRules.Rows[index].Cells[RulesID.Index].Value = _rulesResults[index].RuleID;
                        dgRules.Rows[index].Cells[RulesDescription.Index].Value = _rulesResults[index].Description;
                        dgRules.Rows[index].Cells[colRuleListID.Index].Value = _rulesResults[index].RuleListID;
                    }
                }

                // Called after the results are stored, so Replace can be enabled as soon as the
                // rules grid has matches.
                EnableFindReplaceButtons();
            }

            // Resets the counter so the tables grid also starts at row 0.
            row = -1;
            // Populate tables grid
            if (_tablesResults != null)
            {
                for (int index = 0; index <= _tablesResults.Count - 1; index++)
                {
                    if (ValidateFullPartCodes)
                    {
                        // Makes one data access call per table result to fetch that table's
                        // attribute values.
                        List<string> attribute_Values = _editorAppObject.DataAccess.GetAllAttributeValueByGroupID(_tablesResults[index].AttributeGroupID);
                        // Tables with zero unknown values are left out. Listed tables show this
                        // count in place of the matching row count.
                        int validity = IsValidLookUpTable(attribute_Values);
                        if (validity > 0)
                        {
                            row += 1; // increment the count of rows that will be displayed in the grid.

                            dgTables.Rows.Add();

                            // Populate cells.
                            dgTables.Rows[row].Cells[TablesID.Index].Value = _tablesResults[index].BomLookupTableID;
                            dgTables.Rows[row].Cells[TablesDescription.Index].Value = _tablesResults[index].Name;
                            dgTables.Rows[row].Cells[TablesCount.Index].Value = validity;
                        }
                    }
                    else
                    {
                        dgTables.Rows.Add();

                        // Populate cells.
                        dgTables.Rows[index].Cells[TablesID.Index].Value = _tablesResults[index].BomLookupTableID;
                        dgTables.Rows[index].Cells[TablesDescription.Index].Value = _tablesResults[index].Name;
                        // In normal mode, the count column shows the query's matching row count.
                        dgTables.Rows[index].Cells[TablesCount.Index].Value = _tablesResults[index].MatchingRowCount;
                    }
                }
                EnableFindReplaceButtons();
            }
                     
        }

        /// <summary>
        /// Counts values that are not known part numbers, and duplicates count each time. For
        /// example, ["P1","X9","X9"] with only P1 known gives 2. An empty list gives 0.
        /// </summary>
        private Int32 IsValidLookUpTable(List<string> AttrValues)
        {
            Int32 count = 0;
            foreach (string Attrval in AttrValues)
            {
                if (!_partNumbers.Contains(Attrval))
                {
                    count += 1;
                }
            }
            return count;
        }

        /// <summary>
        /// Enable/disable the find, replace, and replace all buttons based on a few conditions
        /// </summary>
        private void EnableFindReplaceButtons()
        {
            //Disabling Search option if Validate Full Part Code(s) option is Enabled
            if(chbxValidateFullPartCodes.Checked == true)
            {
                // Validate mode disables text entry. The search then runs with txtFind.Text, which
                // the checkbox handler has cleared to empty.
                txtFind.Enabled = false;
                chkSearch.Enabled = false;
                txtReplace.Enabled = false;
            }
            else
            {
                txtFind.Enabled = true;
                chkSearch.Enabled = true;
                txtReplace.Enabled = true;
            }
            // Replace needs find text, replace text, and non-empty results for the currently
            // selected tab.
            if (txtFind.Text.Length > 0)
            {
                btnFind.Enabled = true;

                if (txtReplace.Text.Length > 0)
                {
                    // Only the selected tab's results count. For example, 3 rule matches and 0
                    // table matches enable Replace on the Rules tab but not on the Tables tab.
                    if ((tpTables == tabSearchReplace.SelectedTab && _tablesResults != null && _tablesResults.Count != 0) ||
                        (tpRules == tabSearchReplace.SelectedTab && _rulesResults != null && _rulesResults.Count != 0))
                    {
                        btnReplace.Enabled = true;
                        btnReplaceAll.Enabled = true;
                    }
                    else
                    {
                        btnReplace.Enabled = false;
                        btnReplaceAll.Enabled = false;
                    }
                }
                else
                {
                    btnReplace.Enabled = false;
                    btnReplaceAll.Enabled = false;
                }
            }
            else
            {
                // A disabled find box means validate mode is on. Find is enabled there even with
                // empty text, so the validation search can run.
                if (!txtFind.Enabled)
                {
                    btnFind.Enabled = true;
                }
                else
                {
                    btnFind.Enabled = false;
                }
                btnReplace.Enabled = false;
                btnReplaceAll.Enabled = false;
            }
        }
        private void btnClose_Click(object sender, EventArgs e)
        {
            // Closing disposes the form, and with it the designer-created components.
            this.Close();
        }
        private void chbxValidateFullPartCodes_CheckedChanged(object sender, EventArgs e)
        {
            // Clearing the texts can fire TextChanged before the results are reset. The final call
            // below recomputes the states once everything is empty.
            txtFind.Text = string.Empty;
            txtReplace.Text = string.Empty;
            // Dropping the results keeps Replace disabled until a new search runs in the new mode.
            _rulesResults = null;
            _tablesResults = null;
            dgRules.Rows.Clear();
            dgTables.Rows.Clear();
            // Needed because the enabled state of the text boxes depends on this checkbox, even
            // when neither text changed.
            EnableFindReplaceButtons();
        }
    }
}
