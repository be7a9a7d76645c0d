using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor
{
    public partial class FormCallSizeGroups : Form
    {
        #region Private Members

        // Dependency Injections
        private EditorAppObject m_OA;
        private TemplateList m_oTemplateList;

        // References to UI Components to facilitate copy and paste operations
        private ContextMenu m_ctmGridRightClickMenu;

        // Data object representing the most recently saved data to the data base for the group being viewed or edited.
        private WindowCallSizeGroup m_oLoadedGroup;

        // Synchronization variable to indicate the group list is being reloaded
        private bool m_bReloadingList;

        // Synchronization variable to establish whether a save should set a group as an INSERT or UPDATE
        private bool m_bCSEditing;

        // List of call size groups, bound to a list of items available to the user.
        private WindowCallSizeGroupList m_oCSGroupList;

        // List of cells that are considered holders or spaces
        private List<DataGridViewCell> m_lsCSHolderCells;

        // List of templates that support short side (window shape templates)
        private List<Template> m_lsShortSideShapes = new List<Template>();

        // List of templates that support radius (frame shape templates)
        private List<Template> m_lsRadiusShapes = new List<Template>();

        // Localized value of "Window" for use outside of cboLevel
        private readonly String m_sGroupLevelWindow = Strings.CallSizeGroupLevelWindow;

        // Localized value of "Windowset" for use outside of cboLevel
        private readonly String m_sGroupLevelWindowset = Strings.CallSizeGroupLevelWindowset;

        // Localized value of "ShortSide" for use outside of cboCallHeight
        private readonly String m_sHeightTypeShortSide = Strings.CallSizeHeightTypeShortSide;

        // Localized value of "FrameHeight" for use outside of cboCallHeight
        private readonly String m_sHeightTypeFrameHeight = Strings.CallSizeHeightTypeFrameHeight;

        // Column Index of the first width for call sizes
        private readonly int m_iFirstWidthColumnIndex = 2;

        // Row Index of the first height for call sizes
        private readonly int m_iFirstHeightRowIndex = 4;

        // Max length of text in display name or backend name
        private readonly int m_iAnswerNameMaxLength = 50;

        // Max length of text for name of call size group
        private readonly int m_iGroupNameMaxLength = 255;

        #endregion

        #region Constructor(s)

        public FormCallSizeGroups(EditorAppObject appObject, bool readOnly)
        {
            InitializeComponent();
            this.Load += new EventHandler(FormCallSizeGroups_Load);
            m_OA = appObject;
            // Applied after InitializeComponent. Load runs later and populates the form without
            // undoing this.
            if (readOnly) MakeReadOnly();
        }

        #endregion

        #region Control Events

        // If for some reason the form is brought out of read only mode, we should still correctly load.
        // Load event will leave the form in a read only mode and should leverage the operations that allow it to be saved and reloaded.
        private void FormCallSizeGroups_Load(Object sender, EventArgs e)
        {
            InitializeMain();
        }

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // Runs after the base scaling so the helper's changes are applied on top of it.
            UIHelper.ScaleRemainingControls(this, factor);
        }

        #region spcCallSizes

        // Test a save after any edits
        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        // Go through a save cycle if the end user is attempting to leave the screen with unsaved changes.
        private void FormCallSizeGroups_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Save is enabled only in edit mode, so this prompt appears whenever the form closes
            // while editing.
            if (tsbCSSave.Enabled)
            {
                switch (MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button3))
                {
                    case DialogResult.Yes:
                        // Yes closes only if the save succeeds. No closes without saving.
                        e.Cancel = !TrySaveCallSizeGroup(false);
                        return;
                    case DialogResult.Cancel:
                        break;
                    default:
                        return;
                }
                // Cancel, the default button, keeps the form open.
                e.Cancel = true;
            }
        }

        // The popup that warns users asking if they're sure they want to delete a group, case, or answer
        private DialogResult DisplayAreYouSureMessageBox(String MessageBody)
        {
            return MessageBox.Show(this, MessageBody, Text, MessageBoxButtons.YesNo, MessageBoxIcon.None);
        }

        // All DataGridViews should have the copy-paste context menu added to their control when editing.
        private void dgv_EditingControlShowing(Object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // The editing control's default menu is replaced so copy and paste still work inside a
            // cell being edited.
            e.Control.ContextMenu = m_ctmGridRightClickMenu;
        }

        // Copy the selection of the active grid
        private void ctmGridRightClickMenu_Copy_Click(Object sender, EventArgs e)
        {
            DoCopy(BuildCopyPasteArgs(GridCopyPasteFunctionTypes.Copy));
        }

        // Paste to the selection of the active grid using logic to properly fit the number of rows and columns
        private void ctmGridRightClickMenu_Paste_Click(Object sender, EventArgs e)
        {
            DoPaste(BuildCopyPasteArgs(GridCopyPasteFunctionTypes.Paste));
        }

        // Open a blank version of the screen
        private void tsbCSAdd_Click(Object sender, EventArgs e)
        {
            // Clearing the editing flag makes the next save an insert and lets the level be
            // chosen.
            m_bCSEditing = false;
            chkStandardGrid.Checked = false;
            tbxCSGroupName.Clear();
            // Window is selected before the table is built, because default answers are read for
            // the selected level.
            SelectLevel(true);
            SelectCallHeight(false);
            chkStandardGrid.Checked = false;
            chkStandardRadius.Checked = false;
            CreateNewCase();
            CreateNewCallSizeTable(true);
            SetCallSizesEditEnableState(true);
            // Entering cell (0,0) turns off both delete buttons for the new grid.
            dgvCallSizes_CellEnter(dgvCallSizes, new DataGridViewCellEventArgs(0, 0));
            tbxCSGroupName.Focus();
        }

        // Turn editable options to ON
        private void tsbCSEdit_Click(Object sender, EventArgs e)
        {
            if (GetCurrentGroup() != null)
            {
                // The flag is set before enabling controls so the level combo stays locked and the
                // save updates this group.
                m_bCSEditing = true;
                SetCallSizesEditEnableState(true);
            }
        }

        // Delete the currently selected group in the dgvCSGroups
        private void tsbCSDelete_Click(Object sender, EventArgs e)
        {
            var group = GetCurrentGroup();

            if (group != null &&
                MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, group.Name), Text, MessageBoxButtons.YesNo, MessageBoxIcon.None) == DialogResult.Yes)
            {
                DeleteCallSize(group);
                // Passing null keeps the same row position. When the last row is deleted, the one
                // before it is selected.
                InitializeCallSizes(null);
            }
        }

        // Create a new call sizes based off of the currently displayed group
        private void tsbCSCopy_Click(Object sender, EventArgs e)
        {
            if (GetCurrentGroup() != null)
            {
                // The editing flag is still false from the last load, so saving inserts a new
                // group with the same sizes and cases. The copied cases must then change, since a
                // case can belong to only one group per level.
                tbxCSGroupName.Text = string.Format(Strings.CopyOf0, tbxCSGroupName.Text);
                SetCallSizesEditEnableState(true);
                dgvCallSizes_CellEnter(dgvCallSizes, new DataGridViewCellEventArgs(0, 0));
            }
        }
        #endregion

        #region spcCallSizeGroups

        #region CaseList

        #region Events

        // Renumber the case headers after the cases are sorted
        private void dgvCases_Sorted(Object sender, EventArgs e)
        {
            // Headers number rows by their current position, so they are renumbered after a sort.
            ApplyCaseHeaders();
        }

        // Add a blank case
        private void tsbCSAddCase_Click(Object sender, EventArgs e)
        {
            AddCase();
            SettsbCSDeleteCaseEnableState();
        }

        // Add the currently selected case as a new case at the end of the list, 
        // or if nothing is selected just use the last case and create a new case
        private void tsbCSCopyCase_Click(Object sender, EventArgs e)
        {
            // A pending edit is committed first so the copy includes it. A refused edit cancels
            // the copy.
            if (dgvCases.IsCurrentCellInEditMode && !dgvCases.EndEdit())
            {
                return;
            }

            int fromRowIndex;
            int selectedColumnIndex;
            if (dgvCases.CurrentCell != null)
            {
                fromRowIndex = dgvCases.CurrentCell.RowIndex;
                selectedColumnIndex = dgvCases.CurrentCell.ColumnIndex;
            }
            else
            {
                // With no current cell, the last existing row is copied. It is read before AddCase
                // appends the new row.
                fromRowIndex = dgvCases.Rows.Count - 1;
                selectedColumnIndex = 0;
            }

            var newRowIndex = AddCase();

            // An empty grid gives -1, so only a blank case is added.
            if (fromRowIndex >= 0 && fromRowIndex < dgvCases.Rows.Count)
            {
                // Copy col by col so that the col swap doesn't get aggitated
                for (var i = 0; i < dgvCases.ColumnCount; i++)
                {
                    dgvCases.Rows[newRowIndex].Cells[i].Value = dgvCases.Rows[fromRowIndex].Cells[i].Value;
                }
            }

            if (selectedColumnIndex >= 0 && selectedColumnIndex < dgvCases.ColumnCount)
            {
                dgvCases.CurrentCell = dgvCases.Rows[newRowIndex].Cells[selectedColumnIndex];
            }

            SettsbCSDeleteCaseEnableState();
        }

        // Remove the currently selected row from the dgvCases
        private void tsbCSDeleteCase_Click(Object sender, EventArgs e)
        {
            // With no current cell, the last case is the one removed.
            var currentIndex = dgvCases.CurrentCell != null ? dgvCases.CurrentCell.RowIndex : dgvCases.RowCount - 1;
            if (currentIndex >= 0 && currentIndex < dgvCases.RowCount)
            {
                var deletedCaseName = dgvCases.Rows[currentIndex].HeaderCell.Value.ToString();
                var deleteMessage = $"Are you sure you want to delete {deletedCaseName}?";
                if (DisplayAreYouSureMessageBox(deleteMessage) == DialogResult.Yes)
                {
                    // There is currently no known reason for Paradigm to track what a Case that doesn't have
                    // a product attached in the underlying data layer, so no need to update UI or underlying data.
                    // This will also happen in the SaveCallSizeGroup naturally.
                    dgvCases.Rows.RemoveAt(currentIndex);
                }
            }

            SettsbCSDeleteCaseEnableState();
            ApplyCaseHeaders();
        }
        #endregion
        #endregion

        #region CallSizeGrid

        #region Events

        // Add a blank CallHeight
        private void tsbCSAddHeight_Click(Object sender, EventArgs e)
        {
            AddCallSizeRow();
            SettsbCSDeleteHeightEnableState();
        }

        // Remove the currently selected row from the dgvCallSizes
        private void tsbCSDeleteHeight_Click(Object sender, EventArgs e)
        {
            // The row header cell holds the height's name, which is used in the message.
            if (dgvCallSizes.CurrentCell != null)
            {
                var answerHeader = dgvCallSizes[0, dgvCallSizes.CurrentCell.RowIndex];
                var headerName = answerHeader.Value != null ? answerHeader.Value.ToString() : String.Empty;
                var deleteMessage = headerName.Length > 0
                    ? string.Format(Strings.CallSizeConfirmRemoveNamedHeight, headerName)
                    : Strings.CallSizeConfirmRemoveUnnamedHeight;
                deleteMessage += Environment.NewLine + Environment.NewLine + Strings.CallSizeConfirmRemoveHeightNote;

                if (DisplayAreYouSureMessageBox(deleteMessage) == DialogResult.Yes)
                {
                    dgvCallSizes.Rows.RemoveAt(dgvCallSizes.CurrentCell.RowIndex);
                }
            }

            SettsbCSDeleteHeightEnableState();
        }

        // Add a blank call width
        private void tsbCSAddWidth_Click(Object sender, EventArgs e)
        {
            AddCallSizeColumn();
            SettsbCSDeleteWidthEnableState();
        }

        // Remove the currently selected column from the dgvCallSizes
        private void tsbCSDeleteWidth_Click(Object sender, EventArgs e)
        {
            if (dgvCallSizes.CurrentCell != null)
            {
                var answerHeader = dgvCallSizes[dgvCallSizes.CurrentCell.ColumnIndex, 0];
                var headerName = answerHeader.Value != null ? answerHeader.Value.ToString() : String.Empty;
                var deleteMessage = headerName.Length > 0
                    ? string.Format(Strings.CallSizeConfirmRemoveNamedWidth, headerName)
                    : Strings.CallSizeConfirmRemoveUnnamedWidth;
                deleteMessage += Environment.NewLine + Environment.NewLine + Strings.CallSizeConfirmRemoveWidthNote;

                if (DisplayAreYouSureMessageBox(deleteMessage) == DialogResult.Yes)
                {
                    // Delete Width is enabled only from column 2, so this removes a width column,
                    // not a fixed one.
                    dgvCallSizes.Columns.RemoveAt(dgvCallSizes.CurrentCell.ColumnIndex);
                }
            }

            SettsbCSDeleteWidthEnableState();
        }

        // Execute the copy-selected process requested by the user
        private void tsbCSCopyCallSizes_Click(Object sender, EventArgs e)
        {
            DoCopy(new GridCopyPasteEventArgs(dgvCallSizes, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Copy));
        }

        // Execute the deselect, copy-selected, paste, and reselect process requested by the user
        private void tsbCSPasteCallSizes_Click(Object sender, EventArgs e)
        {
            DoPaste(new GridCopyPasteEventArgs(dgvCallSizes, GridControlTypes.DataGridView, GridCopyPasteFunctionTypes.Paste));
        }
        #endregion

        #endregion

        #region Control Events

        // ---- CALL SIZE GROUPS -----

        #region Call Size Groups List

        #region Context Tool Strip ====

        // Save the new group, apply changes to an existing group, finally reload the
        // list of groups to show new or removed items.
        private void tsbCSSave_Click(Object sender, EventArgs e)
        {
            if (TrySaveCallSizeGroup(true))
                m_bCSEditing = false;
        }

        // If you hit cancel, disable all call size group controls
        private void tsbCSCancel_Click(Object sender, EventArgs e)
        {
            if (dgvCallSizes.IsCurrentCellDirty)
            {
                // CancelEdit drops text still being typed. ShowCurrentGroup then reloads the
                // stored group over every other change.
                dgvCallSizes.CancelEdit();
            }
            m_bCSEditing = false;
            ShowCurrentGroup();
            SetCallSizesEditEnableState(false);
        }
        #endregion

        #region Main Group Display ====

        #region dgvCallSizes

        // Enable the delete width and delete height options only where the entered cell allows them
        private void dgvCallSizes_CellEnter(Object sender, DataGridViewCellEventArgs e)
        {
            // The fixed header columns (0 and 1) and rows (0 to 3) can never be deleted.
            if (e.ColumnIndex < m_iFirstWidthColumnIndex) tsbCSDeleteWidth.Enabled = false;
            else SettsbCSDeleteWidthEnableState();

            if (e.RowIndex < m_iFirstHeightRowIndex) tsbCSDeleteHeight.Enabled = false;
            else SettsbCSDeleteHeightEnableState();
        }
        #endregion

        #endregion

        #region dgvCSGroups

        // Update the UI to display current call size group
        private void dgvCSGroups_SelectionChanged(Object sender, EventArgs e)
        {
            ShowCurrentGroup();
        }

        // Post sort, display the currently selected group.
        private void dgvCSGroups_Sorted(Object sender, EventArgs e)
        {
            dgvCSGroups_SelectionChanged(sender, e);
        }
        #endregion

        #endregion

        #region Main Group Controls

        private void RefreshUI()
        {
            if (dgvCallSizes.Rows.Count > 1) dgvCallSizes.Rows[2].Visible = chkStandardRadius.Checked;
            // Row 3 column 1 shows the selected height type.
            if (dgvCallSizes.Rows.Count > 3 && dgvCallSizes.ColumnCount > 0) dgvCallSizes.Rows[3].Cells[1].Value = cboCallHeight.Text;

            var flag = false;
            // The height type and radius controls are usable only in edit mode at window level.
            if (tsbCSSave.Enabled && IsWindowLevelSelected()) flag = true;
            cboCallHeight.Enabled = flag;
            chkStandardRadius.Enabled = flag;
        }

        /// <summary>
        /// This function verifies if any of the cases has a shape from the desired list.
        /// </summary>
        /// <param name="desiredShapes"></param>
        /// <param name="cases"></param>
        /// <returns></returns>
        private static bool HasShapeCase(List<Template> desiredShapes, IEnumerable<WindowCallSizeCase> cases)
        {
            // Cases with no shape are skipped. An empty case list returns false. A match needs
            // both template ID and type.
            foreach (var caseRow in cases)
            {
                if (caseRow.Shape != null && desiredShapes.Any(x => x.ID == caseRow.Shape.ID && x.Type == caseRow.Shape.Type))
                {
                    return true;
                }
            }

            return false;
        }
        #region Combobox Management

        #region cboLevel

        private Boolean IsWindowLevelSelected()
        {
            // An empty level selection counts as Window.
            return String.IsNullOrEmpty(cboLevel.Text) || cboLevel.Text == m_sGroupLevelWindow;
        }
        #endregion

        #region cboCallHeight

        private Boolean IsShortSideSelected()
        {
            return cboCallHeight.Text == m_sHeightTypeShortSide;
        }
        #endregion

        // IMPORTANT:
        // Combobox functions are to allow the code to work despite the current state of the
        // language settings and not try to reference hard coded text values but rather use
        // a reference approach ensuring backwards compatability and retaining the active language
        // setting

        // Select the proper level cboLevel based off of input
        private void SelectLevel(Boolean useWindow)
        {
            if (cboLevel.Items.Count == 0) return;
            cboLevel.SelectedItem = useWindow ? m_sGroupLevelWindow : m_sGroupLevelWindowset;
        }
        // Select the proper call width height cboCallHeight based off of input
        private void SelectCallHeight(Boolean useShortSide)
        {
            if (cboCallHeight.Items.Count == 0) return;
            cboCallHeight.SelectedItem = useShortSide ? m_sHeightTypeShortSide : m_sHeightTypeFrameHeight;
        }

        #endregion

        #region CallSizeGrid

        #region Control Events

        // Invalidly formatted numbers and the lack of a checkbox like format make it difficult to 
        // spot where to highlight the user
        private void dgvCallSizes_DataError(Object sender, DataGridViewDataErrorEventArgs e)
        {
            DataGridViewHelper.HandleNumericDataError(sender, e);
        }

        // ctrl-v and space needs to work with this grid
        private void dgvCallSizes_KeyDown(Object sender, KeyEventArgs e)
        {
            // Shortcuts do nothing while the grid is read-only.
            if (dgvCallSizes.ReadOnly) return;
            if (e.Modifiers == Keys.Control && e.KeyCode == Keys.V)
            {
                tsbCSPasteCallSizes_Click(sender, new EventArgs());
            }
            else if (e.KeyCode == Keys.Space)
            {
                SpaceKeyDown(dgvCallSizes);
            }

            // Toggle the delete buttons as cells are deleted.
            DataGridViewHelper.HandleDeleteKeyDown(sender, e, false, true, true);
        }

        // process right mouse menu
        private void dgvCallSizes_MouseUp(Object sender, MouseEventArgs e)
        {
            // The grid menu is shown only when the editing control will not show its own, so two
            // menus never appear.
            if (e.Button == MouseButtons.Right && !dgvCallSizes.ReadOnly && !DataGridViewHelper.WillEditControlShowContextMenu(dgvCallSizes))
            {
                m_ctmGridRightClickMenu.Show(dgvCallSizes, e.Location);
            }
        }

        // All DataGridViews should have this event to support context option features.
        private void dgvCallSizes_CellMouseDown(Object sender, DataGridViewCellMouseEventArgs e)
        {
            // A right-click moves the current cell unless it lands on a holder cell.
            if (e.Button == MouseButtons.Right && e.ColumnIndex >= 0 && e.RowIndex >= 0 && GetCallSizeCellDataType(dgvCallSizes[e.ColumnIndex, e.RowIndex]) != CellDataTypes.ReadOnly)
            {
                dgvCallSizes.CurrentCell = dgvCallSizes[e.ColumnIndex, e.RowIndex];
            }
        }
        #endregion

        #region Function

        // Apply on screen entries with the available template options, assign localized UI items
        private void InitializeMain()
        {
            StartPosition = FormStartPosition.CenterScreen;
            if (m_OA != null && m_OA.AppIcon != null) Icon = m_OA.AppIcon;

            m_oTemplateList = m_OA.DataAccess.GetAllTemplates();
            // Set before the column lists are built from this list.
            m_oTemplateList.AddBlankAnswers = true;

            // The standard product configuration (ID 0) is added when the database has none, so
            // that choice is always offered.
            if (m_oTemplateList.GetByID(0, TemplateTypes.ProductConfig) == null)
            {
                m_oTemplateList.Add(Template.ProductConfigStandard);
            }

            // proper level combo box
            cboLevel.Items.Add(m_sGroupLevelWindow);
            cboLevel.Items.Add(m_sGroupLevelWindowset);
            SelectLevel(true);

            // proper call width height combo box
            cboCallHeight.Items.Add(m_sHeightTypeFrameHeight);
            cboCallHeight.Items.Add(m_sHeightTypeShortSide);
            SelectCallHeight(false);

            m_ctmGridRightClickMenu = new ContextMenu();
            LookupTableUiHelper.AddCopyPasteContextMenuItems(m_ctmGridRightClickMenu, ctmGridRightClickMenu_Copy_Click, ctmGridRightClickMenu_Paste_Click, true);

            // build the template sets for the screen
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Rectangular);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ExtendedRectangularAboveSpringline);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Triangle);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ExtendedTriangleAboveSpringline);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Quarter);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ExtendedQuarterAboveSpringline);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Trapezoid);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ExtendedTrapezoidAboveSpringline);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ExtendedHalfRoundAboveSpringline);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Pentagon);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Hexagon);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.Diamond);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ClipCorner);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ClippedCornerTopLeft);
            AddShapeIfExists(m_oTemplateList, m_lsShortSideShapes, WindowTypes.ClippedCornerTopRight);

            AddShapeIfExists(m_oTemplateList, m_lsRadiusShapes, WindowTypes.HalfRound);
            AddShapeIfExists(m_oTemplateList, m_lsRadiusShapes, WindowTypes.Quarter);
            AddShapeIfExists(m_oTemplateList, m_lsRadiusShapes, WindowTypes.Pentagon);
            AddShapeIfExists(m_oTemplateList, m_lsRadiusShapes, WindowTypes.Fan);

            SetupCaseColumns();
            InitializeCallSizes(null);
        }

        // Adds a shape to the list of template for use within the windows if that template exists in the database.
        private void AddShapeIfExists(TemplateList allTemplates, List<Template> listToUpdate, WindowTypes shape)
        {
            var template = allTemplates.GetByID((int)shape, TemplateTypes.WindowType);
            if (template != null)
            {
                listToUpdate.Add(template);
            }
        }

        // Generic copy-paste context menu event arguments
        private GridCopyPasteEventArgs BuildCopyPasteArgs(GridCopyPasteFunctionTypes FuntionType)
        {
            return new GridCopyPasteEventArgs
            {
                FuntionType = FuntionType,
                GridControlType = GridControlTypes.DataGridView,
                GridControl = dgvCallSizes
            };
        }

        // Generic copy behavior
        private void DoCopy(GridCopyPasteEventArgs e)
        {
            if (e.GridControlType == GridControlTypes.DataGridView)
            {
                var dataGridView = (DataGridView)e.GridControl;
                DataGridViewCopyPasteManager.CopySelectedToClipboard(dataGridView);
            }
        }

        // Generic paste behavior
        private void DoPaste(GridCopyPasteEventArgs e)
        {
            if (e.GridControlType == GridControlTypes.DataGridView)
            {
                var dgv = (DataGridView)e.GridControl;
                var manager = new DataGridViewCopyPasteManager();
                // The multiple-cell flag is on only for MultipleCellPaste. These handlers pass
                // Paste, so it is off.
                manager.PasteClipboard(dgv, e.FuntionType == GridCopyPasteFunctionTypes.MultipleCellPaste);
            }
        }

        // To handle pressing space to toggle a checkbox or clear its data.
        private void SpaceKeyDown(DataGridView grid)
        {
            if (grid.ReadOnly) return;

            grid.BeginEdit(false);

            foreach (DataGridViewCell cell in grid.SelectedCells)
            {
                if (GetCellDataType(grid, cell) == CellDataTypes.Checkbox)
                {
                    // Only checkbox cells are toggled. Checkbox cells are created holding false,
                    // so the cast has a value.
                    cell.Value = (Boolean)cell.Value ? false : true;
                }
            }

            grid.EndEdit();
            grid.Refresh();
        }

        private CellDataTypes GetCellDataType(DataGridView grid, DataGridViewCell cell)
        {
            return GetCallSizeCellDataType(cell);
        }

        // Get the call size groups for use and apply them to the grid.
        // Publish any defaults into the forms if none are found.
        private void InitializeCallSizes(WindowCallSizeGroup groupToSelect)
        {
            var priorCursor = Cursor.Current;

            try
            {
                // The reloading flag silences ShowCurrentGroup while DataSource and sort raise
                // selection events. The finally block clears it and displays the current group
                // once, even if loading fails.
                m_bReloadingList = true;
                Cursor.Current = Cursors.WaitCursor;

                // With no group to select, the previous row position is kept. After the last of
                // five rows is deleted, row 3 is selected instead.
                var selectionIndex = -1;

                if (dgvCSGroups.CurrentRow != null)
                {
                    selectionIndex = dgvCSGroups.CurrentRow.Index;
                }

                m_oCSGroupList = new WindowCallSizeGroupList();

                foreach (WindowCallSizeGroup group in m_OA.DataAccess.GetAllWindowCallSizeGroups())
                {
                    m_oCSGroupList.Add(group);
                }

                foreach (WindowCallSizeGroup group in m_OA.DataAccess.GetAllWindowsetCallSizeGroups())
                {
                    m_oCSGroupList.Add(group);
                }

                m_bCSEditing = false;
                // This needs the new group list already in place, because
                // SetCallSizesEditEnableState reads its count.
                SetCallSizesEditEnableState(false);

                dgvCSGroups.AutoGenerateColumns = false;
                dgvCSGroups.DataSource = m_oCSGroupList;
                dgvCSGroups.Columns["clmnCSGroups"].DataPropertyName = nameof(WindowCallSizeGroup.Name);
                dgvCSGroups.Sort(dgvCSGroups.Columns["clmnCSGroups"], System.ComponentModel.ListSortDirection.Ascending);

                var rowToSelect = selectionIndex;

                if (groupToSelect != null)
                {
                    for (int i = 0; i < m_oCSGroupList.Count; i++)
                    {
                        // Matching needs both ID and level, because window and windowset IDs are
                        // numbered separately and can collide.
                        if (m_oCSGroupList[i].ID == groupToSelect.ID && m_oCSGroupList[i].IsWindowLevel == groupToSelect.IsWindowLevel)
                        {
                            rowToSelect = i;
                            break;
                        }
                    }
                }

                if (rowToSelect >= 0)
                {
                    // if our selection index was past the end of the new list, select 
                    // the closest new item
                    if (rowToSelect >= dgvCSGroups.Rows.Count)
                    {
                        rowToSelect = dgvCSGroups.Rows.Count - 1;
                    }

                    if (rowToSelect >= 0)
                    {
                        dgvCSGroups.CurrentCell = dgvCSGroups.Rows[rowToSelect].Cells["clmnCSGroups"];
                    }
                }
            }
            finally
            {
                m_bReloadingList = false;
                ShowCurrentGroup();
                Cursor.Current = priorCursor;
            }
        }

        private Int32 AddCase()
        {
            var rowIndex = dgvCases.Rows.Add();
            // Every header is rewritten, so the numbering stays continuous after adds.
            ApplyCaseHeaders();
            return rowIndex;
        }

        // Show ID's for the user to reference work easily
        private void ApplyCaseHeaders()
        {
            for (var i = 0; i < dgvCases.Rows.Count; i++)
            {
                dgvCases.Rows[i].HeaderCell.Value = String.Format(Strings.CallSizeHeaderCaseNumber, i + 1);
            }
        }

        // Basic settings for new case list
        private void CreateNewCase()
        {
            dgvCases.Rows.Clear();
            AddCase();
            SettsbCSDeleteCaseEnableState();
        }

        // Setup the dgvCases comboboxes with their correct datasources
        private void SetupCaseColumns()
        {
            colCaseSeries.ValueMember = nameof(Template.ID);
            colCaseSeries.DisplayMember = nameof(Template.DisplayName);
            colCaseSeries.DataSource = m_oTemplateList.GetByType(TemplateTypes.Series, true, true);

            colCaseProductType.ValueMember = nameof(Template.ID);
            colCaseProductType.DisplayMember = nameof(Template.DisplayName);
            colCaseProductType.DataSource = m_oTemplateList.GetByType(TemplateTypes.ProductType, true, true);

            colCaseShape.ValueMember = nameof(Template.ID);
            colCaseShape.DisplayMember = nameof(Template.DisplayName);
            colCaseShape.DataSource = m_oTemplateList.GetByType(TemplateTypes.WindowType, true, true);

            colCaseBaseProductType.ValueMember = nameof(Template.ID);
            colCaseBaseProductType.DisplayMember = nameof(Template.DisplayName);
            // Base product type shares the product type list, so a template added to one shows up
            // in both.
            colCaseBaseProductType.DataSource = colCaseProductType.DataSource;

            colCaseProductConfiguration.ValueMember = nameof(Template.ID);
            colCaseProductConfiguration.DisplayMember = nameof(Template.DisplayName);
            colCaseProductConfiguration.DataSource = m_oTemplateList.GetByType(TemplateTypes.ProductConfig, true, true);
        }

        // Basic settings for new call sizes table
        private void CreateNewCallSizeTable(Boolean addDefaultAnswers)
        {
            // Create list of holder cells
            m_lsCSHolderCells = new List<DataGridViewCell>();

            // Reset the call sizes grid
            dgvCallSizes.Rows.Clear();
            dgvCallSizes.Columns.Clear();

            // Create the first two columns
            dgvCallSizes.Columns.Add(new DataGridViewTextBoxColumn());
            dgvCallSizes.Columns.Add(new DataGridViewTextBoxColumn());

            // Create the rows
            dgvCallSizes.Rows.Add(m_iFirstHeightRowIndex);

            // Build the frame heights and call widths area of the grid
            foreach (DataGridViewRow row in dgvCallSizes.Rows)
            {
                switch (row.Index)
                {
                    case 0:
                    case 1:
                    case 2:
                        // Build
                        foreach (DataGridViewTextBoxCell cell in row.Cells)
                        {
                            switch (cell.ColumnIndex)
                            {
                                case 0:
                                    // Call Widths header column
                                    cell.Style.BackColor = Color.Black;
                                    cell.ReadOnly = true;
                                    m_lsCSHolderCells.Add(cell);
                                    break;
                                case 1:
                                    // Set which column header type we need to create 
                                    cell.Style.BackColor = Color.DarkBlue;
                                    cell.Style.ForeColor = Color.White;
                                    cell.ReadOnly = true;
                                    if(cell.RowIndex == 0) cell.Value = Strings.CallSizeHeaderCallWidth;
                                    else if (cell.RowIndex == 1) cell.Value = Strings.CallSizeHeaderFrameWidth; 
                                    else cell.Value = Strings.CallSizeHeaderFrameRadius;
                                    m_lsCSHolderCells.Add(cell);
                                    break;
                                default:
                                    // Frame Width and radius column content
                                    cell.Style.BackColor = Color.LightBlue;
                                    break;
                            }
                        }
                        break;
                    default:
                        // Build
                        foreach (DataGridViewTextBoxCell cell in row.Cells)
                        {
                            switch (cell.ColumnIndex)
                            {
                                case 0:
                                case 1:
                                    cell.Style.BackColor = Color.DarkBlue;
                                    cell.Style.ForeColor = Color.White;
                                    cell.ReadOnly = true;
                                    if(cell.ColumnIndex == 0) cell.Value = Strings.CallSizeHeaderCallHeight;
                                    else cell.Value = cboCallHeight.Text;
                                    m_lsCSHolderCells.Add(cell);
                                    break;
                                default:
                                    cell.Style.BackColor = Color.Black;
                                    cell.ReadOnly = true;
                                    m_lsCSHolderCells.Add(cell);
                                    break;
                            }
                        }
                        break;
                }
            }

            // New groups start with two widths and two heights: the most used "empty" answer
            // (value 0 or -1) and the most used custom answer (-99). Built-in defaults are used
            // when none has been used yet.
            if (addDefaultAnswers)
            {
                // The answers are read for the level currently selected, which is why
                // tsbCSAdd_Click selects Window before building the table.
                var existingAnswers = m_OA.DataAccess.GetCallSizeDimensionAnswers(IsWindowLevelSelected());
                var useCounts = m_OA.DataAccess.GetDimensionAnswersUsedByCallSizeGroups(IsWindowLevelSelected());

                var defaultWidths = existingAnswers.Where(x => x.FloatValue == 0f || x.FloatValue == -1f).ToList();
                var defaultWidth = GetMostUsedAnswer(defaultWidths, useCounts) ?? GetDefaultUnasweredAnswer();

                var customs = existingAnswers.Where(x => x.FloatValue == -99f).ToList();
                var custom = GetMostUsedAnswer(customs, useCounts) ?? GetDefaultCustomAnswer();

                // Build a simple default list/grid for new submissions
                AddCallSizeColumn();
                dgvCallSizes.Rows[0].Cells[dgvCallSizes.ColumnCount - 1].Value = defaultWidth.DisplayName;
                dgvCallSizes.Rows[1].Cells[dgvCallSizes.ColumnCount - 1].Value = defaultWidth.FloatValue;
                AddCallSizeColumn();
                dgvCallSizes.Rows[0].Cells[dgvCallSizes.ColumnCount - 1].Value = custom.DisplayName;
                dgvCallSizes.Rows[1].Cells[dgvCallSizes.ColumnCount - 1].Value = custom.FloatValue;
                AddCallSizeRow();
                dgvCallSizes.Rows[dgvCallSizes.Rows.Count - 1].Cells[0].Value = defaultWidth.DisplayName;
                dgvCallSizes.Rows[dgvCallSizes.Rows.Count - 1].Cells[1].Value = defaultWidth.FloatValue;
                AddCallSizeRow();
                dgvCallSizes.Rows[dgvCallSizes.Rows.Count - 1].Cells[0].Value = custom.DisplayName;
                dgvCallSizes.Rows[dgvCallSizes.Rows.Count - 1].Cells[1].Value = custom.FloatValue;
            }

            // The radius row is shown only when radius is in use. Its values are still read on
            // save.
            dgvCallSizes.Rows[2].Visible = chkStandardRadius.Checked;
        }

        /// <summary>
        /// This function takes only the subset of potential answers that might be assigned,
        /// and find the most frequently used answer after checking how many times it is 
        /// assigned to any of potential group-specific values.
        /// </summary>
        /// <param name="subsetOfAnswers"></param>
        /// <param name="useCounts"></param>
        /// <returns></returns>
        private DimensionAnswerClass GetMostUsedAnswer(IEnumerable<DimensionAnswerClass> subsetOfAnswers, List<Tuple<Guid, int>> useCounts)
        {
            // Answers with no use count are skipped. A tie keeps the earlier answer. The result is
            // null when nothing in the subset has been used, and callers fall back to a default.
            DimensionAnswerClass mostUsedAnswer = null;
            int maxCount = -1;

            foreach (var answer in subsetOfAnswers)
            {
                var useCount = useCounts.FirstOrDefault(x => x.Item1 == answer.ID);
                if (useCount != null && useCount.Item2 > maxCount)
                {
                    mostUsedAnswer = answer;
                    maxCount = useCount.Item2;
                }
            }

            return mostUsedAnswer;
        }

        /// <summary>
        /// Convenience function to provide the single dimension answer used for the [Empty] option.
        /// </summary>
        /// <returns></returns>
        private DimensionAnswerClass GetDefaultUnasweredAnswer()
        {
            // The display name is a single space, not empty. SaveDimensionAnswer treats a blank
            // name with -1 as this default.
            return new DimensionAnswerClass
            {
                DisplayName = " ",
                FloatValue = -1f,
                BackendName = "Uanswered",
                Order = 0,
                Visible = true,
            };
        }

        /// <summary>
        /// Convenience function to provide the single dimension answer used for the [Custom] option.
        /// </summary>
        /// <returns></returns>
        private DimensionAnswerClass GetDefaultCustomAnswer()
        {
            return new DimensionAnswerClass
            {
                DisplayName = "Custom",
                FloatValue = -99f,
                BackendName = "Custom",
                Order = 100000, // Custom goes at the end of the list, work outwards with more negative order numbers.
                Visible = true,
            };
        }

        // Build a new row of the proper data type for the call sizes grid
        private void AddCallSizeRow()
        {
            // Columns 0 and 1 hold the height's name (text) and value (Single). Every width column
            // gets an unchecked checkbox.
            var newRow = new DataGridViewRow();
            // Width is header or number, a height being a header is caught earlier.
            for (int i = 0; i < dgvCallSizes.Columns.Count; i++)
            {
                switch (i)
                {
                    case 0:
                    case 1:
                        var colorCell = new DataGridViewTextBoxCell();
                        colorCell.Style.BackColor = Color.LightBlue;
                        colorCell.ValueType = i == 0 ? typeof(System.String) : typeof(System.Single);
                        newRow.Cells.Add(colorCell);
                        break;
                    default:
                        var checkBoxCell = new DataGridViewCheckBoxCell();
                        checkBoxCell.Value = false;
                        newRow.Cells.Add(checkBoxCell);
                        break;
                }
            }
            dgvCallSizes.Rows.Add(newRow);
        }

        // Build a new column of the proper data type for the call sizes grid
        private void AddCallSizeColumn()
        {
            DataGridViewTextBoxCell cell;
            DataGridViewCheckBoxCell checkBoxCell;

            // The new column arrives with plain text cells, and each row's last cell is replaced.
            // Rows 0 to 2 become editable name, value and radius cells, row 3 becomes a locked
            // holder, and answer rows become unchecked checkboxes.
            dgvCallSizes.Columns.Add(new DataGridViewTextBoxColumn());

            foreach (DataGridViewRow row in dgvCallSizes.Rows)
            {
                switch (row.Index)
                {
                    case 0:
                    case 1:
                    case 2:
                        cell = new DataGridViewTextBoxCell();
                        cell.Style.BackColor = Color.LightBlue;
                        cell.ValueType = row.Index == 0 ? typeof(System.String) : typeof(System.Single);
                        row.Cells[row.Cells.Count - 1] = cell;
                        break;
                    case 3:
                        cell = new DataGridViewTextBoxCell();
                        cell.Style.BackColor = Color.Black;
                        row.Cells[row.Cells.Count - 1] = cell;
                        row.Cells[row.Cells.Count - 1].ReadOnly = true;
                        m_lsCSHolderCells.Add(row.Cells[row.Cells.Count - 1]);
                        break;
                    default:
                        checkBoxCell = new DataGridViewCheckBoxCell();
                        checkBoxCell.Value = false;
                        row.Cells[row.Cells.Count - 1] = checkBoxCell;
                        break;
                }
            }
        }

        // enable state for tsbCSDelete based off of location in grid
        private Boolean SettsbCSDeleteHeightEnableState()
        {
            tsbCSDeleteHeight.Enabled = false;

            if (dgvCallSizes.CurrentCell != null)
            {
                // Enabled only on an answer row while in edit mode.
                tsbCSDeleteHeight.Enabled = dgvCallSizes.CurrentCell.RowIndex >= m_iFirstHeightRowIndex && tsbCSSave.Enabled;
            }

            return tsbCSDeleteHeight.Enabled;
        }

        // enable state for tsbCSDelete based off of location in grid
        private Boolean SettsbCSDeleteWidthEnableState()
        {
            tsbCSDeleteWidth.Enabled = false;

            if (dgvCallSizes.CurrentCell != null)
            {
                tsbCSDeleteWidth.Enabled = dgvCallSizes.CurrentCell.ColumnIndex >= m_iFirstWidthColumnIndex && tsbCSSave.Enabled;
            }

            return tsbCSDeleteWidth.Enabled;
        }

        // enable state for tsbCSDelete based off of location in grid
        private Boolean SettsbCSDeleteCaseEnableState()
        {
            // Needs at least one case and edit mode.
            tsbCSDeleteCase.Enabled = dgvCases.Rows.Count > 0 && tsbCSSave.Enabled;
            return tsbCSDeleteCase.Enabled;
        }

        // activate or deactivate all editable controls
        private void SetCallSizesEditEnableState(Boolean Enabled)
        {
            tsbCSAddCase.Enabled = Enabled;
            tsbCSCopyCase.Enabled = Enabled;
            tsbCSAddHeight.Enabled = Enabled;
            tsbCSAddWidth.Enabled = Enabled;
            tsbCSCancel.Enabled = Enabled;
            tsbCSSave.Enabled = Enabled;
            tbxCSGroupName.Enabled = Enabled;
            tsbCSCopyCallSizes.Enabled = Enabled;
            tsbCSPasteCallSizes.Enabled = Enabled;
            chkStandardGrid.Enabled = Enabled;

            // turn off inner control state
            tsbCSDeleteCase.Enabled = Enabled ? SettsbCSDeleteCaseEnableState() : Enabled;
            tsbCSDeleteHeight.Enabled = Enabled ? SettsbCSDeleteHeightEnableState() : Enabled;
            tsbCSDeleteWidth.Enabled = Enabled ? SettsbCSDeleteWidthEnableState() : Enabled;

            // turn off outer control state
            tsbCSAdd.Enabled = !Enabled;
            tsbCSDelete.Enabled = !Enabled;
            tsbCSEdit.Enabled = !Enabled;
            tsbCSCopy.Enabled = !Enabled;
            dgvCSGroups.Enabled = !Enabled;

            // Read only version of controls
            dgvCases.ReadOnly = !Enabled;
            dgvCallSizes.ReadOnly = !Enabled;

            // Level selector control should only be available to new entries, so that the copy is still available
            // when checking an entry.
            cboLevel.Enabled = Enabled && !m_bCSEditing;

            // If there are no call sizes for the end user to work with, and editing isn't enabled
            if (m_oCSGroupList.Count == 0)
            {
                tsbCSDelete.Enabled = false;
                tsbCSEdit.Enabled = false;
                tsbCSCopy.Enabled = false;
            }
            // Turn on or off call width height dropdown and frame radius checkbox
            cboCallHeight.Enabled = Enabled && IsWindowLevelSelected();
            chkStandardRadius.Enabled = Enabled && IsWindowLevelSelected();

            // ensure the all entries are read only
            if (Enabled && dgvCallSizes.Rows.Count >= m_iFirstHeightRowIndex && dgvCallSizes.Columns.Count >= m_iFirstWidthColumnIndex)
            {
                dgvCallSizes[0, 0].ReadOnly = true;
                dgvCallSizes[1, 0].ReadOnly = true;
                dgvCallSizes[0, 1].ReadOnly = true;
                dgvCallSizes[1, 1].ReadOnly = true;
                dgvCallSizes[0, 2].ReadOnly = true;
                dgvCallSizes[1, 2].ReadOnly = true;
                for (int i = 0; i < dgvCallSizes.Columns.Count; i++)
                {
                    dgvCallSizes[i, 3].ReadOnly = true;
                }
            }
            // Drop-down buttons are hidden in the case grid while it is read-only.
            var displayStyle = Enabled ? DataGridViewComboBoxDisplayStyle.DropDownButton : DataGridViewComboBoxDisplayStyle.Nothing;
            colCaseSeries.DisplayStyle = displayStyle;
            colCaseProductType.DisplayStyle = displayStyle;
            colCaseShape.DisplayStyle = displayStyle;
            colCaseBaseProductType.DisplayStyle = displayStyle;
            colCaseProductConfiguration.DisplayStyle = displayStyle;
        }

        // Display the currently selected call size group
        private void ShowCurrentGroup()
        {
            // SelectionChanged fires while the list is rebound. This guard skips those calls, and
            // InitializeCallSizes shows the group once in its finally block.
            if (m_bReloadingList) return;

            var group = GetCurrentGroup();
            if (group != null)
            {
                // The group is read again from the database for its level and ID. m_oLoadedGroup
                // keeps this copy, which editing later uses for the values the form does not show.
                group = m_OA.DataAccess.GetCallSizeGroup(group.IsWindowLevel, group.ID);
            }
            m_oLoadedGroup = group;

            // Present found data in screen
            tbxCSGroupName.Text = group?.Name ?? String.Empty;
            SelectLevel(group == null ? true : group.IsWindowLevel);
            // The grid checkbox is taken from the first answer and stays unchecked when a group
            // has no answers.
            chkStandardGrid.Checked = group != null && !(group.CallSizeAnswers.Count == 0) && group.CallSizeAnswers[0].UsesCallSizeGrid;
            chkStandardRadius.Checked = group != null && group.UsesRadius;
            SelectCallHeight(group != null && group.UsesShortSide);

            // Display Call Width Cases
            SyncCases(group);

            // Display Call Width Grid
            SyncCallSizes(group);

            RefreshUI();
        }

        // updates the UI to represent current case group in the UI
        private void SyncCases(WindowCallSizeGroup group)
        {
            dgvCases.Rows.Clear();
            if (group == null) return;

            if (group.Cases != null && group.Cases.Count > 0)
            {
                foreach (WindowCallSizeCase caseLine in group.Cases)
                {
                    var row = AddCase();
                    var dataRow = dgvCases.Rows[row];

                    SetTemplateCellValue(dataRow.Cells[colCaseSeries.Index], caseLine.Series);
                    SetTemplateCellValue(dataRow.Cells[colCaseProductType.Index], caseLine.ProductType);
                    SetTemplateCellValue(dataRow.Cells[colCaseShape.Index], caseLine.Shape);
                    SetTemplateCellValue(dataRow.Cells[colCaseBaseProductType.Index], caseLine.BaseProductType);
                    SetTemplateCellValue(dataRow.Cells[colCaseProductConfiguration.Index], caseLine.ProductConfig);
                }
            }
        }

        // Set the value of a specific cell
        private void SetTemplateCellValue(DataGridViewCell cell, Template templateToSelect)
        {
            // A template missing from the column's list is added from the full list so the combo
            // cell can display it. A null template stores 0, the blank entry.
            if (templateToSelect != null)
            {
                var templates = (TemplateList)((DataGridViewComboBoxColumn)cell.OwningColumn).DataSource;
                if (templates.GetByID(templateToSelect.ID, templateToSelect.Type) == null)
                {
                    var actualTemplate = m_oTemplateList.GetByID(templateToSelect.ID, templateToSelect.Type);
                    if (actualTemplate != null)
                    {
                        templates.Add(actualTemplate);
                    }
                }
            }


            cell.Value = templateToSelect != null ? templateToSelect.ID : 0;
        }

        // updates the UI to represent current call size group in the UI
        private void SyncCallSizes(WindowCallSizeGroup group)
        {
            // The grid is emptied before the null check, so no group leaves a blank grid rather
            // than the previous group's sizes.
            dgvCallSizes.Rows.Clear();
            dgvCallSizes.Columns.Clear();
            if (group == null) return;
            CreateNewCallSizeTable(false);

            var uniqueHeights = group.CallSizeAnswers.GetUniqueHeights();
            var uniqueWidths = group.CallSizeAnswers.GetUniqueWidths();
            var uniqueRadii = group.CallSizeAnswers.GetUniqueRadii();
            DimensionAnswerClass uniqueHeight;
            DimensionAnswerClass uniqueWidth;

            if (uniqueHeights != null && uniqueHeights.Count > 0)
            {
                for (int i = 0; i < uniqueHeights.Count; i++)
                {
                    // Height rows are added before width columns. Each AddCallSizeColumn then
                    // creates a checkbox cell in every height row.
                    AddCallSizeRow();
                    dgvCallSizes[0, dgvCallSizes.RowCount - 1].Value = uniqueHeights[i].DisplayName;
                    dgvCallSizes[1, dgvCallSizes.RowCount - 1].Value = uniqueHeights[i].FloatValue;
                }
            }

            if (uniqueWidths != null && uniqueWidths.Count > 0)
            {
                for (int i = 0; i < uniqueWidths.Count; i++)
                {
                    AddCallSizeColumn();
                    dgvCallSizes[dgvCallSizes.ColumnCount - 1, 0].Value = uniqueWidths[i].DisplayName;
                    dgvCallSizes[dgvCallSizes.ColumnCount - 1, 1].Value = uniqueWidths[i].FloatValue;
                }
            }

            // A radius is found by the width answer's ID and written into row 2 of that width's
            // column.
            if (uniqueRadii != null && uniqueWidths.Count > 0)
            {
                for (int i = 0; i < uniqueWidths.Count; i++)
                {
                    foreach (var radius in uniqueRadii)
                    {
                        if (radius.ID == uniqueWidths[i].ID)
                        {
                            dgvCallSizes[i + m_iFirstWidthColumnIndex, 2].Value = radius.FloatValue;
                            break;
                        }
                    }
                }
            }

            for (int r = m_iFirstHeightRowIndex; r < dgvCallSizes.Rows.Count; r++)
            {
                // Check marks are rebuilt by looking up each height and width pair by display name
                // and value only. The lookup objects carry no ID.
                uniqueHeight = new DimensionAnswerClass();
                uniqueHeight.DisplayName = dgvCallSizes[0, r].Value.ToString();
                uniqueHeight.FloatValue = (Single)dgvCallSizes[1, r].Value;

                for (int c = m_iFirstWidthColumnIndex; c < dgvCallSizes.Columns.Count; c++)
                {
                    uniqueWidth = new DimensionAnswerClass();
                    uniqueWidth.DisplayName = dgvCallSizes[c, 0].Value.ToString();
                    uniqueWidth.FloatValue = (Single)dgvCallSizes[c, 1].Value;
                    var answer = group.CallSizeAnswers.GetCallSizeAnswer(uniqueHeight, uniqueWidth) != null;
                    dgvCallSizes[c, r].Value = answer;
                }
            }
        }

        private void LoadDimensionIDs(Boolean isWindowLevel, out Guid widthDimensionID, out Guid heightDimensionID)
        {
            var widths = m_OA.DataAccess.GetCallSizeDimensionIDs(isWindowLevel, true);
            var heights = m_OA.DataAccess.GetCallSizeDimensionIDs(isWindowLevel, false);

            // Exactly one dimension must match. Zero or several matches give Guid.Empty, which
            // validation turns into a missing-dimension message.
            widthDimensionID = widths.Count == 1 ? widths[0] : Guid.Empty;
            heightDimensionID = heights.Count == 1 ? heights[0] : Guid.Empty;
        }

        // Peform all UI and database checks for a valid call size state
        private String ValidCallSizeEntry(WindowCallSizeGroup group, DimensionAnswerClassList widths, DimensionAnswerClassList radii, DimensionAnswerClassList heights, Guid widthDimensionID, Guid heightDimensionID)
        {
            // Verify group has a name at all
            if (String.IsNullOrEmpty(group.Name))
                return TemplatesLogicCore.Strings.TheNameIsRequired;

            // Verify group has a limited name length
            if (group.Name.Length > m_iGroupNameMaxLength)
                return string.Format(TemplatesLogicCore.Strings.TheNameIsTooLong, "call size group", m_iGroupNameMaxLength, group.Name.Length);

            // Verify group is unique
            foreach (WindowCallSizeGroup search in m_oCSGroupList)
            {
                // When editing, the group is not compared with itself (same ID and level). Names
                // are compared case-sensitively and only against groups of the same level.
                if (!m_bCSEditing || search.ID != group.ID || search.IsWindowLevel != group.IsWindowLevel)
                    if (group.Name.Equals(search.Name) && search.IsWindowLevel == group.IsWindowLevel)
                        return Strings.CallSizeDuplicateGroupName;
            }

            // Verify a at least one call size or dimension exists
            if (widthDimensionID == Guid.Empty || heightDimensionID == Guid.Empty)
            {
                return group.IsWindowLevel
                    ? string.Format(Strings.CallSizeMissingWindowDimensions, "Call Width", "Call Height")
                    : string.Format(Strings.CallSizeMissingWindowsetDimensions, "Overall Call Width", "Overall Call Height");
            }

            // Verify a at least one call size case exists
            if (group.Cases.Count == 0) return Strings.CallSizeNoCase;

            // Verify a at least one call size case is fully entered
            foreach (WindowCallSizeCase verifyCaseLine in group.Cases)
            {
                // Series, product type, shape and base product type must each be chosen (non-zero
                // ID). Product configuration may stay blank.
                if (verifyCaseLine.Series == null || verifyCaseLine.Series.ID == 0 ||
                    verifyCaseLine.ProductType == null || verifyCaseLine.ProductType.ID == 0 ||
                    verifyCaseLine.Shape == null || verifyCaseLine.Shape.ID == 0 ||
                    verifyCaseLine.BaseProductType == null || verifyCaseLine.BaseProductType.ID == 0)
                {
                    return Strings.CallSizeCaseIncomplete;
                }
            }

            var caseDescriptionsInThisGroup = new List<string>();

            // Verify all cases are unique within the group and for the scope of level
            for (var caseLineIndex = 0; caseLineIndex < group.Cases.Count; caseLineIndex++)
            {
                var caseLine = group.Cases[caseLineIndex];
                var caseDescription = caseLine.ShortDescription;
                if (caseDescriptionsInThisGroup.Contains(caseDescription))
                {
                    // The reported number is index + 1, which matches the "Case n" row headers
                    // from ApplyCaseHeaders.
                    return String.Format(Strings.CallSizeCaseDuplicateWithinGroup, caseLineIndex + 1);
                }

                caseDescriptionsInThisGroup.Add(caseDescription);

                var matchingGroups = m_OA.DataAccess.GetCallSizeGroupsUsingCase(group.IsWindowLevel, caseDescription);

                foreach (NameID matchingGroup in matchingGroups)
                {
                    // Another group already holding this case at this level blocks the save. A
                    // match with the group's own ID is ignored only while editing, so a copied
                    // group must change its cases.
                    if (!m_bCSEditing || group.ID != matchingGroup.ID)
                        return String.Format(Strings.CallSizeCaseDuplicateAcrossGroups, caseLineIndex + 1, matchingGroup.Name);
                }
            }

            // At least one case must use a shape from the short-side list. The message then lists
            // the allowed shapes, joined with the culture's list separator, such as ", ".
            if (group.UsesShortSide && !HasShapeCase(m_lsShortSideShapes, group.Cases))
            {
                return Strings.CallSizeCasesDoNotAllowShortSide + Environment.NewLine + Environment.NewLine
                    + string.Join(CultureInfo.CurrentCulture.TextInfo.ListSeparator + " ", m_lsShortSideShapes.Select(x => x.DisplayName));
            }

            if (group.UsesRadius && !HasShapeCase(m_lsRadiusShapes, group.Cases))
            {
                return Strings.CallSizeCasesDoNotAllowRadius + Environment.NewLine + Environment.NewLine
                    + string.Join(CultureInfo.CurrentCulture.TextInfo.ListSeparator + " ", m_lsRadiusShapes.Select(x => x.DisplayName));
            }

            // Verify at least one width and height is available
            if (widths.Count == 0) return Strings.CallSizeNoWidth;
            if (heights.Count == 0) return Strings.CallSizeNoHeight;

            // Verify each width and height entry is valid for its data type
            foreach (var list in new DimensionAnswerClassList[] { widths, heights })
            {
                var currentList = new List<string>();

                foreach (DimensionAnswerClass answer in list)
                {
                    // NaN here means the cell was blank or could not be parsed.
                    if (Single.IsNaN(answer.FloatValue)) return Strings.CallSizeAnswerNotANumber;
                    if (String.IsNullOrEmpty(answer.DisplayName)) return Strings.CallSizeAnswerMissingName;
                    // The backend name includes the value text, so it can hit the 50-character
                    // limit before the display name does. A 48-character name with value 36.5
                    // gives 52 characters and fails.
                    if (answer.DisplayName.Length > m_iAnswerNameMaxLength || answer.BackendName.Length > m_iAnswerNameMaxLength)
                        return String.Format(Strings.CallSizeAnswerNameTooLong, m_iAnswerNameMaxLength);

                    // If too many answers are available, we need to throw away what Excel exposes to the user
                    // and use a widely permissible backend name (ie no funny spaces)
                    var answerGUID = answer.BackendName;
                    // Duplicates are found by BackendName, so only the same name with the same
                    // value counts twice. "36" at 36 and "36" at 37 are allowed.
                    if (currentList.Contains(answerGUID)) return list == widths ? Strings.CallSizeDuplicateWidth : Strings.CallSizeDuplicateHeight;
                    currentList.Add(answerGUID);
                }
            }

            // A blank radius is accepted when the group does not use radius.
            if (group.UsesRadius)
            {
                foreach (DimensionAnswerClass answer in radii)
                {
                    if (Single.IsNaN(answer.FloatValue)) return Strings.CallSizeAnswerNotANumber;
                }
            }

            // Each width must be checked in at least one height row, and each height in at least
            // one width column. Otherwise the save is refused.
            foreach (DimensionAnswerClass width in widths)
            {
                if (!group.CallSizeAnswers.Any(x => x.Width == width))
                {
                    return Strings.CallSizeNotAssigned;
                }
            }

            foreach (DimensionAnswerClass height in heights)
            {
                if (!group.CallSizeAnswers.Any(x => x.Height == height))
                {
                    return Strings.CallSizeNotAssigned;
                }
            }
            return null;
        }

        // attempt a save of the call size group
        private Boolean TrySaveCallSizeGroup(Boolean reInitialize)
        {
            // If the current cell's edit cannot be committed, the save is abandoned and the form
            // stays in edit mode.
            if (dgvCallSizes.IsCurrentCellDirty)
            {
                if (!dgvCallSizes.EndEdit())
                {
                    return false;
                }
            }

            btnClose.Focus();

            var priorCursor = Cursor.Current;

            try
            {
                Cursor.Current = Cursors.WaitCursor;

                // Save order matters. The group and its answer lists are built from the grid
                // first, then the level's dimension IDs are looked up, then everything is
                // validated. Nothing is written to the database until validation returns no
                // message.
                BuildCallSizeGroup(out WindowCallSizeGroup group, out DimensionAnswerClassList widths, out DimensionAnswerClassList radii,
                    out DimensionAnswerClassList heights);

                LoadDimensionIDs(group.IsWindowLevel, out Guid widthDimensionID, out Guid heightDimensionID);

                string validationMessage = ValidCallSizeEntry(group, widths, radii, heights, widthDimensionID, heightDimensionID);
                if (!String.IsNullOrEmpty(validationMessage))
                {
                    MessageBox.Show(this, validationMessage, Text);
                    return false;
                }

                SaveCallSizeGroup(group, widths, radii, heights, widthDimensionID, heightDimensionID);
                m_oLoadedGroup = group;

                // The normal save reloads the list and selects the saved group. A save during
                // close leaves the list as is and locks the form instead.
                if (reInitialize)
                {
                    InitializeCallSizes(group);
                }
                else
                {
                    // The save during close locks the form instead of reloading, because the form
                    // is about to close.
                    SetCallSizesEditEnableState(false);
                    m_bCSEditing = false;
                    MakeReadOnly();
                }
            }
            finally
            {
                Cursor.Current = priorCursor;
            }
            return true;
        }

        // add or edit windowCallSizeGroup based onf selected controls on form
        private void SaveCallSizeGroup(WindowCallSizeGroup group, DimensionAnswerClassList widths, DimensionAnswerClassList radii, DimensionAnswerClassList heights,
            Guid widthDimensionID, Guid heightDimensionID)
        {
            // Load up any existing answers for this value.
            var existingAnswers = m_OA.DataAccess.GetCallSizeDimensionAnswers(group.IsWindowLevel);

            // Remove any steps that might be added for this answer
            if (m_bCSEditing)
            {
                // On an update, the group's existing radius and short-side associations are
                // cleared first. The loops below then re-add only the ones the grid still holds.
                m_OA.DataAccess.DeleteCasesFromWindowDimensionAnswersToTargetDimensionValue(group.ID);
            }
            else
            {
                // New groups get the next ID from the table for their level. Window and windowset
                // groups are numbered separately, so the same ID can exist once at each level.
                if (group.IsWindowLevel)
                    group.ID = m_OA.DataAccess.GetMaxID("WindowCallSizeGroups") + 1;
                else
                    group.ID = m_OA.DataAccess.GetMaxID("WindowsetCallSizeGroups") + 1;
            }

            // save all the widths to the database at the index of this group
            // save any work width radii into the database
            for (int i = 0; i < widths.Count; i++)
            {
                var widthAnswerFromUser = widths[i];
                SaveDimensionAnswer(widthAnswerFromUser, group.IsWindowLevel, widthDimensionID, existingAnswers);
                // A radius has no answer of its own. It takes the ID of the width in the same
                // column, which is how SyncCallSizes later puts it back under that width.
                radii[i].ID = widthAnswerFromUser.ID;

                // Radii are stored only for window-level groups with radius turned on. Otherwise
                // the grid's radius row is read but not saved.
                if (group.IsWindowLevel && group.UsesRadius)
                {
                    var newRadius = radii[i];
                    newRadius.ID = widthAnswerFromUser.ID;
                    m_OA.DataAccess.AddWindowDimensionAnswersToTargetDimensionValue(group, widthAnswerFromUser.ID, newRadius.FloatValue, widthDimensionID, MeasurementTypes.WindowRadius);
                }
            }

            // save all the heights to the database at the index of this group
            // save any short sides into the database
            for (int i = 0; i < heights.Count; i++)
            {
                var answerFromUser = heights[i];
                SaveDimensionAnswer(heights[i], group.IsWindowLevel, heightDimensionID, existingAnswers);

                // Short-side entries reference each height answer with no value. They are written
                // only at window level when the height type is short side.
                if (group.IsWindowLevel && group.UsesShortSide)
                {
                    m_OA.DataAccess.AddWindowDimensionAnswersToTargetDimensionValue(group, answerFromUser.ID, null, heightDimensionID, MeasurementTypes.WindowShortSide);
                }
            }

            // Save the group (and its cases)
            if (group.IsWindowLevel)
            {
                m_OA.DataAccess.AddWindowCallSizeGroup(group, m_bCSEditing);
            }
            else
            {
                m_OA.DataAccess.AddWindowsetCallSizeGroup(group, m_bCSEditing);
            }

            // The change is logged as Update or Insert according to the editing flag, which
            // matches the flag passed to the add call above.
            ChangeControlActions action = m_bCSEditing ? ChangeControlActions.Update : ChangeControlActions.Insert;
            m_OA.ChangeControl.SaveCallSizeGroupChange(group, action);

            // Pass along if the table uses the grid
            if (group.CallSizeAnswers.Count != 0)
            {
                if (group.IsWindowLevel)
                    m_OA.DataAccess.UpdateWindowCallSizeGroupAnswers(group.ID, group.CallSizeAnswers[0].UsesCallSizeGrid);
                else
                    m_OA.DataAccess.UpdateWindowsetCallSizeGroupAnswers(group.ID, group.CallSizeAnswers[0].UsesCallSizeGrid);
            }

        }

        // Get the group the user is currently focused on
        private WindowCallSizeGroup GetCurrentGroup()
        {
            return (WindowCallSizeGroup)dgvCSGroups.CurrentRow?.DataBoundItem;
        }

        // Iterates through the dgvCases displayed to the user and ensures a valid 1:1 matching
        // object is built to represent the data in the grid is built.
        private List<WindowCallSizeCase> CreateCasesFromGrid()
        {
            List<WindowCallSizeCase> result = new List<WindowCallSizeCase>();

            // Loop through and valides all cases in the textbox
            for (int i = 0; i < dgvCases.RowCount; i++)
            {
                result.Add(CreateCaseFromRow(i));
            }

            return result;
        }

        // Assign a window case level object from a dgvCases given its row index
        private WindowCallSizeCase CreateCaseFromRow(Int32 rowIndex)
        {
            var caseLine = new WindowCallSizeCase();
            DataGridViewRow row = dgvCases.Rows[rowIndex];

            caseLine.Series = GetCaseCellSelectedItem(row.Cells[colCaseSeries.Index]);
            caseLine.ProductType = GetCaseCellSelectedItem(row.Cells[colCaseProductType.Index]);                   
            caseLine.Shape = GetCaseCellSelectedItem(row.Cells[colCaseShape.Index]);
            caseLine.BaseProductType = GetCaseCellSelectedItem(row.Cells[colCaseBaseProductType.Index]);
            caseLine.ProductConfig = GetCaseCellSelectedItem(row.Cells[colCaseProductConfiguration.Index]);

            // Standardize differing shape tools to the overview, where Excel appended "Above Spingline" to every shape,
            // every other shape is unimpacted.
            var newShape = caseLine.Shape.BackendName;

            // Extended shape names are rewritten to the WindowTypes form. "Extended Half Round"
            // becomes "HalfRoundAboveSpringline" once spaces are removed. "Clipped Corner" becomes
            // "ClipCorner".
            if (caseLine.Shape.BackendName.StartsWith("Extended "))
            {
                newShape = caseLine.Shape.BackendName.Substring(8);
                newShape = newShape + "AboveSpringline";
            }

            newShape = newShape.Replace(" ", "");
            // Solve for Clip Corner Difference
            newShape = newShape.Replace("ClippedCorner", "ClipCorner");

            // The backend name changes only when the result names a WindowTypes member. Otherwise
            // it is left as it was.
            if (Enum.IsDefined(typeof(WindowTypes), newShape))
            {
                caseLine.Shape.BackendName = Enum.Parse(typeof(WindowTypes), newShape).ToString();
            }
             

            return caseLine;
        }

        // Given a cell containing an item from a drop list, make sure it corresponds eitehr to 0 (for a blank entry) or the
        // value suggested by the end user.
        private Template GetCaseCellSelectedItem(DataGridViewCell cell)
        {
            // A null or negative cell value falls back to ID 0, the blank entry in the column's
            // list.
            var selectedRow = 0;

            if (cell.Value != null)
            {
                selectedRow = (int)cell.Value;
                if (selectedRow < 0) selectedRow = 0;
            }

            return ((TemplateList)((DataGridViewComboBoxColumn)cell.OwningColumn).DataSource).GetByID(selectedRow);
        }

        // Parse the dgvCallSizes for the widths, radii, and heights
        private void GetDimensionAnswersFromGrid(out DimensionAnswerClassList widths, out DimensionAnswerClassList radii, out DimensionAnswerClassList heights)
        {
            Single floatValue;
            String displayName;

            widths = new DimensionAnswerClassList();
            radii = new DimensionAnswerClassList();
            for (int i = m_iFirstWidthColumnIndex; i < dgvCallSizes.Columns.Count; i++)
            {
                displayName = dgvCallSizes[i, 0].Value?.ToString();
                // Blank and unparsable cells both become NaN here. NaN makes validation reject a
                // width or height, and a radius too when radius is in use.
                floatValue = GetAnswerFloatValue(dgvCallSizes[i, 1], Single.NaN, Single.NaN);
                widths.Add(ConstructDimensionAnswer(displayName, floatValue));

                floatValue = GetAnswerFloatValue(dgvCallSizes[i, 2], Single.NaN, Single.NaN);
                radii.Add(ConstructDimensionAnswer(displayName, floatValue));
            }

            heights = new DimensionAnswerClassList();
            for (int i = m_iFirstHeightRowIndex; i < dgvCallSizes.Rows.Count; i++)
            {
                displayName = dgvCallSizes[0, i].Value?.ToString();
                floatValue = GetAnswerFloatValue(dgvCallSizes[1, i], Single.NaN, Single.NaN);
                heights.Add(ConstructDimensionAnswer(displayName, floatValue));
            }
        }

        // Construct Dimension Answer
        private DimensionAnswerClass ConstructDimensionAnswer(String displayName, Single floatValue)
        {
            // BackendName joins the display name and the value written with "R" in the invariant
            // culture. For example, "Custom" with -99 gives "Custom-99". The same name with two
            // different values therefore gives two distinct backend names.
            return new DimensionAnswerClass
            {
                BackendName = displayName + floatValue.ToString("R", CultureInfo.InvariantCulture),
                DisplayName = displayName,
                FloatValue = floatValue,
                Visible = true,
                Order = (int)floatValue,    // Line these answer up with their respective size on the grid.
                                            // The options excel adds will be pushed to the end of the
                                            // list, sorted well, but the default answer helps with this
                                            // heuristic.  The expectations would be to add items
                                            // sequentially left-to-right so more values means more data.
            };
        }

        // Convert Data Grid Value To Float
        private Single GetAnswerFloatValue(DataGridViewCell cell, Single blankValue, Single invalidValue)
        {
            // EditedFormattedValue includes text still being typed in the cell. Parsing uses the
            // current culture.
            var value = cell.EditedFormattedValue?.ToString();

            if (String.IsNullOrEmpty(value))
            {
                return blankValue;
            }

            if (Single.TryParse(value, out Single result))
            {
                return result;
            }

            return invalidValue;
        }

        /// <summary>
        /// From the UI (bound to the grid cells that represent our potential answers), build the associations.
        /// </summary>
        /// <param name="group">Construct and assign attributes to the group that represent the current form state.</param>
        /// <param name="widths">Construct and assign content to the ordered width parameters from the grid.</param>
        /// <param name="radii">Construct and assign content to the ordered radius parameters from the grid.</param>
        /// <param name="heights">Construct and assign content to the ordered height parameters from the grid.</param>
        private void BuildCallSizeGroup(out WindowCallSizeGroup group, out DimensionAnswerClassList widths, out DimensionAnswerClassList radii,
                                            out DimensionAnswerClassList heights)
        {
            group = new WindowCallSizeGroup();
            group.IsWindowLevel = IsWindowLevelSelected();
            group.Name = tbxCSGroupName.Text;
            group.UsesRadius = chkStandardRadius.Checked;
            group.UsesShortSide = IsShortSideSelected();

            // When editing, the ID and entry door assignments come from the loaded group because
            // the form does not show them. New groups get their ID in SaveCallSizeGroup.
            if (m_bCSEditing)
            {
                group.AssignedEntryDoor = m_oLoadedGroup.AssignedEntryDoor;
                group.AssignedEntryDoorSidelite = m_oLoadedGroup.AssignedEntryDoorSidelite;
                group.ID = m_oLoadedGroup.ID;
            }

            // Create Cases
            foreach (WindowCallSizeCase caseLine in CreateCasesFromGrid())
            {
                group.Cases.Add(caseLine);
            }

            // Fill In Widths
            // Fill In Heights
            GetDimensionAnswersFromGrid(out widths, out radii, out heights);

            // Build The Level
            for (int rowIndex = m_iFirstHeightRowIndex; rowIndex < dgvCallSizes.Rows.Count; rowIndex++)
            {
                for (int columnIndex = m_iFirstWidthColumnIndex; columnIndex < dgvCallSizes.Columns.Count; columnIndex++)
                {
                    // continue if the cell shows a check mark
                    if (dgvCallSizes[columnIndex, rowIndex].Value != null)
                    {
                        if ((bool)dgvCallSizes[columnIndex, rowIndex].Value)
                        {
                            // Establishes which width/height combination it will be assigned to.
                            int heightIndex = rowIndex - m_iFirstHeightRowIndex;
                            int widthIndex = columnIndex - m_iFirstWidthColumnIndex;

                            // Creates an individual call size given specific UI state.
                            WindowCallSizeAnswer setCell = new WindowCallSizeAnswer();
                            // The check cell's position gives the list indexes. Column 3 and row 5
                            // map to width 1 and height 1. The answer shares the width's radius.
                            setCell.Height = heights[heightIndex];
                            setCell.Width = widths[widthIndex];
                            setCell.Radius = radii[widthIndex];
                            setCell.UsesCallSizeGrid = chkStandardGrid.Checked;                            
                            
                            group.CallSizeAnswers.Add(setCell);
                        }
                    }
                }
            }
        }

        // Save the answer from the grid to the database, including the answers association to the correct side (top/side)
        private void SaveDimensionAnswer(DimensionAnswerClass answerFromUser, Boolean isWindowLevel, Guid dimensionID, List<DimensionAnswerClass> existingAnswers)
        {
            // Check the answers already in the database for one with matching attributes.  If found, assume its been
            // saved before and we only need to attach the window to the found value.
            var matchingAnswerInDb = existingAnswers.FirstOrDefault((x) =>
                x.DisplayName == answerFromUser.DisplayName &&
                x.FloatValue == answerFromUser.FloatValue);

            // An answer already stored with the same display name and value is reused instead of
            // added again. New answers are appended to existingAnswers, so a later width or height
            // in the same save with that name and value reuses the new ID.
            if (matchingAnswerInDb == null)
            {
                var defaultUnasweredAnswer = GetDefaultUnasweredAnswer();
                var defaultCustomAnswer = GetDefaultCustomAnswer();

                // An "empty" answer (-1) with a blank name gets the default backend name.
                // Otherwise its display name is used, and it is ordered first (0).
                if (answerFromUser.FloatValue == defaultUnasweredAnswer.FloatValue)
                {
                    if (String.IsNullOrWhiteSpace(answerFromUser.DisplayName))
                    {
                        answerFromUser.BackendName = defaultUnasweredAnswer.BackendName;
                    }
                    else
                    {
                        answerFromUser.BackendName = answerFromUser.DisplayName;
                    }
                    answerFromUser.Order = defaultUnasweredAnswer.Order;
                }
                else if (answerFromUser.FloatValue == GetDefaultCustomAnswer().FloatValue)
                {
                    answerFromUser.BackendName = answerFromUser.DisplayName;
                    answerFromUser.Order = defaultCustomAnswer.Order;
                }

                // The ID is assigned before the insert because the caller copies it into radii and
                // the group's answers.
                answerFromUser.ID = Guid.NewGuid();
                m_OA.DataAccess.AddDimensionAnswer(isWindowLevel, answerFromUser);
                existingAnswers.Add(answerFromUser);
            }
            else
            {
                // The database values overwrite the in-memory answer. The group's call size
                // answers hold these same objects, so the group is saved with the stored IDs.
                answerFromUser.ID = matchingAnswerInDb.ID;
                answerFromUser.DisplayName = matchingAnswerInDb.DisplayName;
                answerFromUser.BackendName = matchingAnswerInDb.BackendName;
                answerFromUser.Order = matchingAnswerInDb.Order;
                answerFromUser.FloatValue = matchingAnswerInDb.FloatValue;
                answerFromUser.Visible = matchingAnswerInDb.Visible;
            }

            // Associate the found answer from the database (and the answer object in memory as it will be used to save the call size group object)
            if (isWindowLevel)
            {
                m_OA.DataAccess.AddWindowDimensionToDimensionAnswer(dimensionID, answerFromUser.ID);
            }
            else
            {
                m_OA.DataAccess.AddWindowsetDimensionToDimensionAnswer(dimensionID, answerFromUser.ID);
            }
        }

        // Assumes all applicable dependies to the call size group are already removed in the database
        // surgial deletion methods for granular dependencies are expected, afterwards this operation
        // will utilize pieced together methods to ensure the group is cleanly removed from the database.
        private void DeleteCallSize(WindowCallSizeGroup group)
        {
            if (group.IsWindowLevel)
            {
                m_OA.DataAccess.DeleteWindowCallSizeGroup(group.ID);
            }
            else
            {
                m_OA.DataAccess.DeleteWindowsetCallSizeGroup(group.ID);
            }

            // The deletion is logged only after the database delete call returns.
            m_OA.ChangeControl.SaveCallSizeGroupChange(group, ChangeControlActions.Delete);
        }
        #endregion

        private CellDataTypes GetCallSizeCellDataType(DataGridViewCell cell)
        {
            CellDataTypes result = CellDataTypes.Checkbox;
            // Holder cells are checked first. Cells outside the fixed rows and columns default to
            // Checkbox.
            if (m_lsCSHolderCells.Contains(cell)) result = CellDataTypes.ReadOnly;
            else if (cell.RowIndex >= m_iFirstHeightRowIndex && cell.ColumnIndex == 0) result = CellDataTypes.Text;
            else if (cell.RowIndex >= m_iFirstHeightRowIndex && cell.ColumnIndex == 1) result = CellDataTypes.Float;
            else if (cell.ColumnIndex >= m_iFirstWidthColumnIndex && cell.RowIndex == 0) result = CellDataTypes.Text;
            else if (cell.ColumnIndex >= m_iFirstWidthColumnIndex && cell.RowIndex == 1) result = CellDataTypes.Float;
            else if (cell.ColumnIndex >= m_iFirstWidthColumnIndex && cell.RowIndex == 2) result = CellDataTypes.Float;
            return result;
        }

        // Update screen based on user selction
        private void chkStandardRadius_CheckedChanged(Object sender, EventArgs e)
        {
            RefreshUI();
        }

        // Update screen based on user selction
        private void cboCallHeight_SelectedIndexChanged(Object sender, EventArgs e)
        {
            RefreshUI();
        }

        // Update screen based on user selction
        private void cboLevel_SelectionChangeCommitted(object sender, EventArgs e)
        {
            // Switching level by hand resets radius and the height type, since only window-level
            // groups save them. SelectLevel calls from code do not raise this event.
            chkStandardRadius.Checked = false;
            SelectCallHeight(false);
            RefreshUI();
        }
        #endregion
        #endregion
        #endregion
        #endregion
        #endregion

        #region Read Only
        // Ensure all control classes handle read settings.
        private void MakeReadOnly()
        {
            // Disabling the three tool strips blocks adding, editing and deleting. The Load event
            // still fills the form for viewing.
            tspCallSizeMain.Enabled = false;
            toolStripCases.Enabled = false;
            toolStripSizes.Enabled = false;
        }
        #endregion
    }
}
