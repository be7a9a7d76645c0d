/*
 * Lets a user list, add, copy, edit and delete product filters in a grid, with a properties panel
 * that shows the selected row. LoadRecords fetches the records, rebuilds the dropdowns, rebinds
 * the grid and restores a selection; RefreshProperties then copies the selected record into the
 * controls. SetPropertiesEnableState switches the form between browsing and editing, and the Save
 * button's enabled state is what IsAddingOrEditing reads as the current mode. TrySave turns the
 * controls back into a record through BuildRecordFromControls, checks it with ValidRecord, saves
 * it, logs the change and reloads. The _edit flag, set only by Edit and cleared by every refresh,
 * decides whether the saved record keeps the selected ID and is logged as an update or as an
 * addition.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using WeltaRiaEditor.TemplatesLogicCore;
using System.Linq;
using WeltaRiaEditor.Data;
using WeltaRiaEditor.Properties;
using System.Data;
using TormeVex.NameValue;
using CommonLibraryResources;
using TormeVex;

namespace WeltaRiaEditor
{
    public partial class FormAddEditProductFilters : Form
    {
        /// <summary>
        /// True only between an Edit click and the next RefreshProperties; BuildRecordFromControls
        /// and TrySave read it to tell an update from an insert.
        /// </summary>
        private bool _edit;

        /// <summary>
        /// The records currently bound to the grid, replaced on each LoadRecords; validation and
        /// the dropdown fill-in of values missing from the lookup lists both read it.
        /// </summary>
        private List<ProductFilter> _records = new List<ProductFilter>();
        private EditorAppObject _appObject;
        private bool _viewOnly;

        /// <summary>
        /// Item indexes returned by Items.Add in InitializeDropdownLists; they map the boolean
        /// FilterDirection to and from the combo box, where true means inclusive.
        /// </summary>
        int _indexOfInclusiveFilterDirection;
        int _indexOfExclusiveFilterDirection;

        public FormAddEditProductFilters(EditorAppObject appObject, bool viewOnly)
        {
            InitializeComponent();
            _appObject = appObject;
            _viewOnly = viewOnly;
            // Starts in browsing mode; because _records is still empty here, Edit, Delete and Copy
            // also end up disabled.
            SetPropertiesEnableState(false);
            // The toolbar stays off until Load decides whether CRUD is allowed at all.
            tsRecords.Enabled = false;
            textBoxName.MaxLength = 50;     // enforce at the control level due to its embedded use in dropdowns on user screens
        }

        protected override void ScaleControl(System.Drawing.SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // Runs after the base scaling so the helper works on the already-scaled form.
            UIHelper.ScaleRemainingControls(this, factor);
        }

        private void FormAddEditProductFilters_Load(object sender, EventArgs e)
        {
            Initialize();
        }

        private void Initialize()
        {
            // Reloading would clear the properties panel and lose unsaved input, so it is refused
            // while Save is enabled.
            if (IsAddingOrEditing)
            {
                throw new System.InvalidOperationException("Cannot re-initialize while adding or editing a record.");
            }

            tsRecords.Enabled = !_appObject.IsTestOnlyMode && !_viewOnly;           // disable CRUD in TestOnly mode

            LoadRecords(null);
        }

        /// <summary>
        /// Save is enabled only by SetPropertiesEnableState(true), so its state doubles as the
        /// editing-mode flag.
        /// </summary>
        private bool IsAddingOrEditing
        {
            get
            {
                return btnSave.Enabled;
            }
        }

        private void dgvRecords_SelectionChanged(object sender, EventArgs e)
        {
            RefreshProperties();
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            SetPropertiesEnableState(true);
            // _edit was already reset to false by the last refresh, so the cleared panel will be
            // saved as a new record without an ID.
            ClearProperties();
        }

        /// <summary>
        /// Keeps the selected record's values that RefreshProperties already placed in the controls
        /// and only renames it; since _edit stays false, saving inserts a new record rather than
        /// changing the source.
        /// </summary>
        private void btnCopy_Click(object sender, EventArgs e)
        {
            var record = GetSelectedRecord();
            if (record != null)
            {
                SetPropertiesEnableState(true);
                textBoxName.Text = string.Format(Strings.CopyOf0, textBoxName.Text);
            }
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            var record = GetSelectedRecord();
            if (record != null)
            {
                // The grid is disabled while editing, so the selected row, whose ID
                // BuildRecordFromControls copies, cannot change before Save.
                _edit = true;
                SetPropertiesEnableState(true);
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            var record = GetSelectedRecord();
            if (record != null)
            {
                DialogResult result = MessageBox.Show(this,
                    string.Format(Strings.AreYouSureYouWantToDelete, record.Name),
                    this.Text,
                    MessageBoxButtons.YesNo);

                if (result == DialogResult.Yes)
                {
                    var originalCursor = this.Cursor;
                    this.Cursor = Cursors.WaitCursor;
                    try
                    {
                        // The record is deleted first and then logged; the reload without an ID to
                        // select falls back to the old row index, so a neighbouring row becomes
                        // selected.
                        _appObject.DataAccess.DeleteProductFilter(record.ID.Value);
                        _appObject.ChangeControl.SaveProductFilterChange(record, ChangeControlActions.Delete);
                        LoadRecords(null);
                    }
                    finally
                    {
                        this.Cursor = originalCursor;
                    }
                }
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            TrySave();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Discards the edits by reloading the selected record's values and returning to
            // browsing mode.
            RefreshProperties();
        }

        /// <summary>
        /// Saves the production filter if the properties are valid.
        /// </summary>
        private bool TrySave()
        {
            var originalCursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            try
            {
                bool succeeded = false;
                // When validation fails nothing is saved, false is returned, and the panel stays
                // editable so the user can correct the input.
                ProductFilter record = BuildRecordFromControls();
                if (ValidRecord(record))
                {
                    succeeded = true;

                    try
                    {
                        // save changes and then log a change
                        _appObject.DataAccess.SaveProductFilter(record);
                        ChangeControlActions action = _edit 
                            ? ChangeControlActions.UpdateExisting 
                            : ChangeControlActions.AddNew;

                        _appObject.ChangeControl.SaveProductFilterChange(record, action);
                    }
                    catch (Exception ex)
                    {
                        ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(this.Icon, ex);
                        errorHandler.ShowDialog();
                        succeeded = false;
                    }

                    if (succeeded)
                    {
                        // Reselects the saved record by ID; if the ID has no value, LoadRecords
                        // falls back to the previously selected record or row.
                        LoadRecords(record.ID);
                    }
                }

                return succeeded;
            }
            finally
            {
                this.Cursor = originalCursor;
            }
        }

        /// <summary>
        /// Shows a message and returns false on the first broken rule: empty name, name longer than
        /// 50 characters, or a name already used by another record.
        /// </summary>
        private bool ValidRecord(ProductFilter record)
        {
            if (string.IsNullOrEmpty(record.Name))
            {
                MessageBox.Show(this,
                    TemplatesLogicCore.Strings.TheNameIsRequired,
                    this.Text,
                    MessageBoxButtons.OK);
                return false;
            }

            // the name should not be too long
            else if (record.Name.Length > 50)
            {
                MessageBox.Show(this,
                    string.Format(TemplatesLogicCore.Strings.TheNameIsTooLong, "product filter", 50, record.Name.Length),
                    this.Text,
                    MessageBoxButtons.OK);
                return false;
            }

            // the name should be unique
            foreach (ProductFilter otherRecord in _records)
            {
                // A record is not compared with itself: editing record 7 and keeping its name
                // passes because both IDs are 7, while a new record has no ID and is compared with
                // every record. The comparison is case-sensitive, so "Abc" and "abc" both pass.
                if (record.ID != otherRecord.ID &&
                    otherRecord.Name.Equals(record.Name))
                {
                    MessageBox.Show(this,
                        TemplatesLogicCore.Strings.TheNameAlreadyExists,
                        this.Text,
                        MessageBoxButtons.OK);
                    return false;
                }
            }

            // if we get here then everything is valid (no concurrency issue as a 
            // unique key violation exception would be thrown)
            return true;
        }

        private void LoadRecords(int? recordIdToSelect)
        {
            // Selection and row index are captured before rebinding, because replacing the data
            // source changes the grid's current row.
            ProductFilter oldSelection = GetSelectedRecord();
            int? oldSelectedIndex = dgvRecords.CurrentRow?.Index;

            _records = _appObject.DataAccess.GetProductFilters();
            var sortOrder = clmnName.HeaderCell.SortGlyphDirection;
            // The Name header's current glyph is kept, the fetched list is reversed when it shows
            // descending, and the same glyph is written back after binding.
            if (sortOrder == SortOrder.Descending)
            {
                _records.Reverse();
            }

            // On the first load the dropdowns are still empty, so ClearProperties sets their
            // indexes to -1; InitializeDropdownLists must run after _records is replaced because
            // it adds values used only by those records.
            ClearProperties();
            InitializeDropdownLists();

            // databind the grid
            dgvRecords.AutoGenerateColumns = false;
            dgvRecords.DataSource = _records;
            clmnName.DataPropertyName = "Name";
            clmnName.SortMode = DataGridViewColumnSortMode.Programmatic;
            clmnName.HeaderCell.SortGlyphDirection = sortOrder;

            // select the record
            bool selectionSuccessful = false;
            int? rowId;
            // Selection falls back in order: the requested ID, then the previously selected
            // record's ID, then the old row index, then the first row.
            if (recordIdToSelect.HasValue)
            {
                foreach (DataGridViewRow row in dgvRecords.Rows)
                {
                    rowId = GetRecordFromGridRow(row).ID;
                    if (rowId == recordIdToSelect.Value)
                    {
                        dgvRecords.CurrentCell = row.Cells[clmnName.Index];
                        selectionSuccessful = true;
                    }
                }
            }

            if (null != oldSelection && !selectionSuccessful)
            {
                foreach (DataGridViewRow row in dgvRecords.Rows)
                {
                    rowId = GetRecordFromGridRow(row).ID;
                    if (rowId == oldSelection.ID)
                    {
                        dgvRecords.CurrentCell = row.Cells[clmnName.Index];
                        selectionSuccessful = true;
                    }
                }
            }

            if (oldSelectedIndex.HasValue && !selectionSuccessful)
            {
                // Clamps the old index when rows were removed: deleting the last of 5 rows at
                // index 4 leaves 4 rows, so row 3 is selected; with no rows the index becomes -1
                // and nothing is selected.
                if (oldSelectedIndex.Value >= dgvRecords.RowCount)
                {
                    oldSelectedIndex = dgvRecords.RowCount - 1;
                }
                if (oldSelectedIndex.Value >= 0)
                {
                    dgvRecords.CurrentCell = dgvRecords.Rows[oldSelectedIndex.Value].Cells[clmnName.Index];
                }
            }

            // default to the first record
            if (dgvRecords.CurrentCell == null &&
                dgvRecords.Rows.Count != 0)
            {
                dgvRecords.CurrentCell = dgvRecords.Rows[0].Cells[clmnName.Index];
            }

            // Fills the properties panel from whichever row ended up selected and leaves the form
            // in browsing mode.
            RefreshProperties();
        }

        private void RefreshProperties()
        {
            // Any refresh ends an edit, so a later save will not reuse the selected ID unless Edit
            // is clicked again.
            _edit = false;
            SetPropertiesEnableState(false);
            ClearProperties();

            var record = GetSelectedRecord();
            if (record != null)
            {
                textBoxName.Text = record.Name;

                comboBoxFilterDirection.SelectedIndex = (record.FilterDirection ? _indexOfInclusiveFilterDirection : _indexOfExclusiveFilterDirection);

                // Each value set below exists in its combo box, because InitializeDropdownLists
                // appends values used by records that are missing from the lookup lists.
                if (record.PKClientGroupingID.HasValue)
                {
                    comboBoxClientGroup.SelectedValue = record.PKClientGroupingID;
                }

                if (!string.IsNullOrEmpty(record.SecuritySettingName))
                {
                    comboBoxSecuritySetting.SelectedItem = record.SecuritySettingName;
                }

                if(record.ConfiguratorContext != null)
                {
                    comboBoxConfiguratorContext.SelectedValue = record.ConfiguratorContext;
                }
            }
        }

        private void ClearProperties()
        {
            textBoxName.Clear();
            // The defaults are exclusive direction and the "any" entry at index 0 of the other
            // lists; an empty list gets -1, which happens on the first load before the lists are
            // filled.
            comboBoxFilterDirection.SelectedIndex = comboBoxFilterDirection.Items.Count == 0 ? -1 : _indexOfExclusiveFilterDirection;
            comboBoxClientGroup.SelectedIndex = comboBoxClientGroup.Items.Count == 0 ? -1 : 0;
            comboBoxSecuritySetting.SelectedIndex = comboBoxSecuritySetting.Items.Count == 0 ? -1 : 0;
            comboBoxConfiguratorContext.SelectedIndex = comboBoxConfiguratorContext.Items.Count == 0 ? -1 : 0;
        }

        private void InitializeDropdownLists()
        {
            // fill the list of filter direction comboboxes
            comboBoxFilterDirection.Items.Clear();
            // Exclusive is added first, so it is index 0 and also the entry selected below.
            _indexOfExclusiveFilterDirection = comboBoxFilterDirection.Items.Add(Strings.ProductFilterDirectionExclusive);
            _indexOfInclusiveFilterDirection = comboBoxFilterDirection.Items.Add(Strings.ProductFilterDirectionInclusive);
            comboBoxFilterDirection.SelectedIndex = 0;

            // the list of enums will be the visible (non-hidden in the configurator)
            // enum elements, then add to that (for validity for this combo box) the
            // hidden ones that are currently used by rules.
            // we use the common enum extensions to use the attributes for the display names.
            var enums = TemplatesLogicCore.CoreRoutines.EnumerateHiddenWebConfiguratorContexts().ToList();
            List<EnumComboBox<WebConfiguratorContext>> configuratorContextWrappers = 
                EnumComboBox<WebConfiguratorContext>.CreateDataSourceFor(enums, false, false, CommonLibraryResources.Strings.ResourceManager);
            // The "any" entry at index 0 carries -1 cast to the enum; BuildRecordFromControls
            // treats index 0 as no restriction, so this value is not written to a record.
            configuratorContextWrappers.Insert(0, new EnumComboBox<WebConfiguratorContext>(Strings.ProductFilterAnyConfiguratorContext, (WebConfiguratorContext)(-1)));

            // add the remaining hidden ones
            foreach(var ctx in _records.Where(x => x.ConfiguratorContext != null && !configuratorContextWrappers.Any(y => y.EnumValue == x.ConfiguratorContext.Value)).Select(x => x.ConfiguratorContext.Value).Distinct())
            {
                // Contexts used by records but missing from the list are appended so
                // RefreshProperties can still select and show them.
                configuratorContextWrappers.Add(new EnumComboBox<WebConfiguratorContext>(ctx, CommonLibraryResources.Strings.ResourceManager));
            }

            comboBoxConfiguratorContext.DataSource = configuratorContextWrappers;
            comboBoxConfiguratorContext.ValueMember = "EnumValue";
            comboBoxConfiguratorContext.DisplayMember = "DisplayName";
            comboBoxConfiguratorContext.SelectedIndex = 0;

            // retrieve the list of groups and build basic "name id" objects
            var clientGroupsAdmin = _appObject.DataAccess.GetAllPKClientGroupings();
            var clientGroupsSimplified = clientGroupsAdmin
                .Select(x => new NameID() { ID = x.PKClientGroupID, Name = x.GroupBackendName })
                .OrderBy(x => x.Name)
                .ToList();
            foreach(var clientGroupID in _records.Where(x => x.PKClientGroupingID.HasValue && !clientGroupsSimplified.Any(y => y.ID == x.PKClientGroupingID.Value)).Select(x => x.PKClientGroupingID.Value).Distinct())
            {
                // A group ID used by a record but missing from the fetched groups is shown by its
                // number, after the name-sorted groups.
                clientGroupsSimplified.Add(new NameID() { ID = clientGroupID, Name = clientGroupID.ToString() });
            }
            // Index 0 is the "any client" entry with ID -1; a selection at index 0 leaves
            // PKClientGroupingID unset on save.
            clientGroupsSimplified.Insert(0, new NameID { ID = -1, Name = Strings.ProductFilterAnyClient }); // Allow all clients

            comboBoxClientGroup.DataSource = clientGroupsSimplified;
            comboBoxClientGroup.ValueMember = "ID";
            comboBoxClientGroup.DisplayMember = "Name";
            comboBoxClientGroup.SelectedIndex = 0;

            // retrieve the list of security settings and insert "all" at the front
            var securitySettings = _appObject.DataAccess.GetAllSecuritySettings();
            // Only the fetched settings are sorted; settings found only on records are appended
            // afterwards and the "any user" entry then goes to index 0.
            securitySettings.Sort();
            foreach (var ss in _records.Where(x => !string.IsNullOrEmpty(x.SecuritySettingName) && !securitySettings.Contains(x.SecuritySettingName)).Select(x => x.SecuritySettingName).Distinct())
            {
                securitySettings.Add(ss);
            }
            securitySettings.Insert(0, Strings.ProductFilterAnyUser); // Allow all users

            comboBoxSecuritySetting.DataSource = securitySettings;
            comboBoxSecuritySetting.SelectedIndex = 0;
        }

        private ProductFilter GetSelectedRecord()
        {
            // The grid uses full-row selection without multi-select, so the first selected cell's
            // row is the selected record; with no selection the result is null.
            if (dgvRecords.SelectedCells.Count != 0)
            {
                return GetRecordFromGridRow(dgvRecords.SelectedCells[0].OwningRow);
            }

            return null;
        }

        private ProductFilter GetRecordFromGridRow(DataGridViewRow row)
        {
            return (ProductFilter)row.DataBoundItem;
        }

        private ProductFilter BuildRecordFromControls()
        {
            ProductFilter record = new ProductFilter();

            if (_edit)
            {
                // The grid is disabled while editing, so the selected row is still the record
                // being edited.
                record.ID = GetSelectedRecord().ID;
            }

            // Name
            record.Name = textBoxName.Text;

            // FilterDirection
            record.FilterDirection = comboBoxFilterDirection.SelectedIndex == _indexOfInclusiveFilterDirection;

            // PKClientGroupID
            if (comboBoxClientGroup.SelectedIndex > 0)
            {
                record.PKClientGroupingID = ((NameID)comboBoxClientGroup.SelectedItem).ID;
            }

            // SecuritySetting
            if (comboBoxSecuritySetting.SelectedIndex > 0)
            {
                record.SecuritySettingName = (string)comboBoxSecuritySetting.SelectedItem;
            }

            // ConfiguratorContext
            if (comboBoxConfiguratorContext.SelectedIndex > 0)
            {
                record.ConfiguratorContext = (WebConfiguratorContext?)comboBoxConfiguratorContext.SelectedValue;
            }

            return record;
        }

        private void dgvRecords_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Header clicks can reach this handler only in browsing mode, because the grid is
            // disabled while editing; the refresh redisplays the selection after re-sorting.
            LookupTableUiHelper.ToggleSortOrder<ProductFilter>(dgvRecords);
            RefreshProperties();
        }

        /// <summary>
        /// Record editing controls and record navigation are switched in opposition, so the grid
        /// and the Add/Edit/Delete/Copy buttons cannot be used while a record is open.
        /// </summary>
        private void SetPropertiesEnableState(bool enabled)
        {
            textBoxName.ReadOnly = !enabled;
            comboBoxFilterDirection.Enabled = enabled;
            comboBoxClientGroup.Enabled = enabled;
            comboBoxSecuritySetting.Enabled = enabled;
            comboBoxConfiguratorContext.Enabled = enabled;
            btnCancel.Enabled = enabled;
            btnSave.Enabled = enabled;
            btnAdd.Enabled = !enabled;
            btnEdit.Enabled = !enabled;
            btnDelete.Enabled = !enabled;
            btnCopy.Enabled = !enabled;
            dgvRecords.Enabled = !enabled;

            // With no records there is nothing to edit, delete or copy, so these stay off even in
            // browsing mode.
            if (_records == null || _records.Count == 0)
            {
                btnEdit.Enabled = false;
                btnDelete.Enabled = false;
                btnCopy.Enabled = false;
            }
        }

        private void FormAddEditProductFilters_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Prompts only when closing has not already been cancelled and a record is open.
            if (e.Cancel == false && IsAddingOrEditing)
            {
                switch (MessageBox.Show(this,
                    Strings.DoYouWantToSaveYourChanges,
                    this.Text,
                    MessageBoxButtons.YesNoCancel))
                {
                    case DialogResult.Yes:
                        // Closing goes ahead only when the save succeeds; after a failed save the
                        // form stays open with the record still editable.
                        e.Cancel = !TrySave();
                        return;
                    case DialogResult.No:
                        // Reverting the panel ends editing, so the form closes without saving.
                        btnCancel_Click(null, null);
                        return;
                    case DialogResult.Cancel:
                        // fall through to cancellation instruction
                        break;
                }

                // Reached for Cancel or any other dialog result, which keeps the form open and the
                // record in editing mode.
                e.Cancel = true;
            }
        }
    }
}
