using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor.RuleBuilder.UI.Forms
{
    public partial class DetailDrawingsForm : Form
    {
        /// <summary>
        /// True only between EnableEditing and DisableEditing. The type and checkbox handlers act
        /// only while it is set, so loading values into those controls never triggers their rules.
        /// </summary>
        private bool m_IsEditing = false;
        private string m_sOriginalName = null;
        /// <summary>
        /// Assigned last in the constructor and read by LoadDetailDrawingData, which keeps Edit and
        /// Remove disabled while it is true.
        /// </summary>
        private bool m_bReadOnly = false;

        /// <summary>
        /// Data access used to load and store the detail drawings
        /// </summary>
        private Data.IEditorDataAccess _dataAccess;

        /// <summary>
        /// Creates the form
        /// </summary>
        /// <param name="readOnly"></param>
        /// <param name="dataAccess"></param>
        public DetailDrawingsForm(bool readOnly, Data.IEditorDataAccess dataAccess)
        {
            InitializeComponent();

            _dataAccess = dataAccess;
            // In read-only mode the record buttons start disabled and double-clicking the grid
            // does not start editing.
            if (readOnly)
            {
                btnAdd.Enabled = false;
                btnEdit.Enabled = false;
                btnRemove.Enabled = false;
            }
            else
            {
                //  Double clicking the data grid starts editing the selected row
                dgDetailDrawings.DoubleClick += (s, e) =>
                    {
                        EnableEditing();
                    };
            }

            //  Load Type combo box
            cbType.DisplayMember = "DisplayName";
            cbType.ValueMember = "EnumValue";
            // DisplayMember and ValueMember are set before DataSource so the binding picks them
            // up. SelectedValue then holds a DetailDrawingType.
            cbType.DataSource = EnumComboBox<DetailDrawingType>.CreateDataSourceFor(null, false, false, PKToolsBusinessLogic.Strings.ResourceManager);
            // Needs the enum data source to hold at least one item, or setting index 0 throws.
            cbType.SelectedIndex = 0;

            m_bReadOnly = readOnly;
        }

        /// <summary>
        /// Loads the data for the selected detail drawing type
        /// </summary>
        private void LoadDetailDrawingDetails()
        {
            // Reset first so it stays null when no row is current.
            m_sOriginalName = null;
            // With no current row the fields keep their previous values and are not cleared.
            if (dgDetailDrawings.CurrentRow != null && dgDetailDrawings.Rows.Count > 0)
            {
                // The ID, name and display order cells are read with ToString, so they are assumed
                // non-null.
                txtID.Text = dgDetailDrawings.CurrentRow.Cells[colID.Index].Value.ToString();
                m_sOriginalName = dgDetailDrawings.CurrentRow.Cells[colName.Index].Value.ToString();
                txtName.Text = m_sOriginalName;
                // A null cell counts as unchecked rather than failing the cast to bool.
                chkSaveToLineItem.Checked = (dgDetailDrawings.CurrentRow.Cells[colSaveToLineItem.Index].Value != null && (bool)dgDetailDrawings.CurrentRow.Cells[colSaveToLineItem.Index].Value);
                chkPrimary.Checked = (dgDetailDrawings.CurrentRow.Cells[colPrimaryOnLineItem.Index].Value != null && (bool)dgDetailDrawings.CurrentRow.Cells[colPrimaryOnLineItem.Index].Value);
                
                // A missing type falls back to the enum default.
                DetailDrawingType type = default(DetailDrawingType);
	            if(dgDetailDrawings.CurrentRow.Cells[colTypeEnumValue.Index].Value != null)
	            {
		            type = (DetailDrawingType)dgDetailDrawings.CurrentRow.Cells[colTypeEnumValue.Index].Value;
	            }
                // The type is set after the checkboxes. While editing, the type handler may then
                // clear flags that the type does not support.
                cbType.SelectedValue = type;
                txtDisplayOrder.Text = dgDetailDrawings.CurrentRow.Cells[colDisplayOrder.Index].Value.ToString();
            }
        }

        /// <summary>
        /// Loads the selected detail drawing type
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void DetailDrawingsForm_Load(object sender, EventArgs e)
        {
            //  Load the data grid
            LoadDetailDrawingData();

            //   Initialize text fields
            LoadDetailDrawingDetails();
        }

        /// <summary>
        /// Queries the detail drawings and populates the data grid
        /// </summary>
        private void LoadDetailDrawingData()
        {
            // Captured before the grid is rebuilt. Adding rows moves the current row, and
            // SelectionChanged then overwrites these text boxes.
            String sID = txtID.Text;
            String sName = txtName.Text;

            //  Maintain selection
            int selectedRowIndex = dgDetailDrawings.CurrentRow == null ? -1 : dgDetailDrawings.CurrentRow.Index;

            List<DetailDrawing> detailDrawings = _dataAccess.GetAllDetailDrawings();

            //  Clear existing data
            dgDetailDrawings.Rows.Clear();

            //  Re-populate
            foreach (DetailDrawing dd in detailDrawings)
            {
                //  Add new data row
                //  Note this sequence matches the form display columns
                dgDetailDrawings.Rows.Add(
                                            dd.ID,
                                            dd.Name,
                                            dd.SaveToLineItem,
                                            dd.PrimaryOnLineItem,
                                            dd.Type,
                                            EnumUIStaticLibrary.GetLocalizedName(dd.Type, PKToolsBusinessLogic.Strings.ResourceManager),
                                            dd.DisplayOrder
                                         );
            }

            //  Control buttons
            btnRemove.Enabled = btnEdit.Enabled = dgDetailDrawings.Rows.Count > 0 && !m_bReadOnly;

            //  Empty data grid
            if (dgDetailDrawings.Rows.Count == 0)
            {
                ClearValues();
            }
            else    //  Attempt maintain selection
            {
                // Reselection tries the same ID, then the same name, then the old row index.
                bool found = false;

                //  Look for the originally loaded ID
                if (!String.IsNullOrEmpty(sID))
                {
                    //  Look for the detail drawing type with the same ID first
                    foreach (DataGridViewRow row in dgDetailDrawings.Rows)
                    {
                        // The loop has no break, so with duplicates the last matching row ends up
                        // current.
                        if (row.Cells[colID.Index].Value != null && row.Cells[colID.Index].Value.ToString() == sID)
                        {
                            found = true;
                            // CurrentCell is only set when the row differs, to avoid an extra
                            // SelectionChanged.
                            if (row != dgDetailDrawings.CurrentRow)
                                dgDetailDrawings.CurrentCell = row.Cells[colID.Index];
                        }
                    }
                }
                //  Search by name if previous selection by ID failed
                if (!found && !String.IsNullOrEmpty(sName))
                {
                    foreach (DataGridViewRow row in dgDetailDrawings.Rows)
                    {
                        if (row.Cells[colName.Index].Value != null && row.Cells[colName.Index].Value.ToString() == sName)
                        {
                            found = true;
                            if (row != dgDetailDrawings.CurrentRow)
                                dgDetailDrawings.CurrentCell = row.Cells[colName.Index];
                        }
                    }
                }
                //  Search by index as last resource
                if (!found && selectedRowIndex >= 0)
                {
                    // The old index is clamped. For example, old index 5 with 3 rows left selects
                    // row 2.
                    if (selectedRowIndex >= dgDetailDrawings.Rows.Count)
                        selectedRowIndex = dgDetailDrawings.Rows.Count - 1;

                    if (dgDetailDrawings.CurrentRow == null || dgDetailDrawings.CurrentRow.Index != selectedRowIndex)
                        dgDetailDrawings.CurrentCell = dgDetailDrawings.Rows[selectedRowIndex].Cells[colID.Index];

                    found = true;
                }
                //  If a selection was detected then pupulate fields
                if (found)
                {

                    // Called explicitly because CurrentCell may not have changed, so
                    // SelectionChanged need not fire.
                    LoadDetailDrawingDetails();
                }
            }
        }

        /// <summary>
        /// When the grid selection changed, update the fields
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgDetailDrawings_SelectionChanged(object sender, EventArgs e)
        {
            LoadDetailDrawingDetails();
        }

        /// <summary>
        /// Starts editing the selected detail drawing
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnEdit_Click(object sender, EventArgs e)
        {
            EnableEditing();
        }

        /// <summary>
        /// Enables the form fields for editing
        /// </summary>
        private void EnableEditing()
        {
            m_IsEditing = true;
            txtName.ReadOnly = !m_IsEditing;
            txtDisplayOrder.ReadOnly = !m_IsEditing;
            DetailDrawingType type = CurrentDetailDrawingType;
            // Save to line item is offered only for types that support it.
            chkSaveToLineItem.Enabled = m_IsEditing && DetailDrawing.DetailDrawingTypeSupportsSavingToLineItem(type);
            // Primary needs save to line item already checked and a type that supports a primary
            // drawing.
            chkPrimary.Enabled = chkSaveToLineItem.Checked && m_IsEditing && DetailDrawing.DetailDrawingTypeSupportsPrimaryDrawing(type);
            cbType.Enabled = m_IsEditing;

            // The toolbar and grid stay disabled so the selection cannot change in the middle of
            // an edit.
            btnAdd.Enabled = btnEdit.Enabled = btnRemove.Enabled = false;
            dgDetailDrawings.Enabled = false;

            btnSave.Enabled = btnCancel.Enabled = true;
            txtName.Focus();
        }

        /// <summary>
        /// Disables the form fields for editing
        /// </summary>
        private void DisableEditing()
        {
            // Cleared before the combo is reset below, so the resulting SelectedIndexChanged
            // leaves the checkboxes alone.
            m_IsEditing = false;
            txtName.ReadOnly = !m_IsEditing;
            txtDisplayOrder.ReadOnly = !m_IsEditing;
            chkSaveToLineItem.Enabled = m_IsEditing;
            chkPrimary.Enabled = m_IsEditing;
            cbType.Enabled = m_IsEditing;
            cbType.SelectedIndex = 0;

            btnAdd.Enabled = true;
            // Edit and Remove are offered only when the grid has rows.
            btnEdit.Enabled = btnRemove.Enabled = (dgDetailDrawings.Rows.Count > 0);
            dgDetailDrawings.Enabled = true;

            btnSave.Enabled = btnCancel.Enabled = false;
        }

        /// <summary>
        /// Clears the text boxes, check boxes and the type combo
        /// </summary>
        private void ClearValues()
        {
            txtName.Text = "";
            // An empty ID is what makes the next save an add instead of an update.
            txtID.Text = "";
            chkSaveToLineItem.Checked = false;
            chkPrimary.Checked = false;
            cbType.Enabled = false;
            cbType.SelectedIndex = 0;
            txtDisplayOrder.Text = string.Empty;
        }

        /// <summary>
        /// Validates the fields and adds or updates the detail drawing
        /// </summary>
        /// <returns></returns>
        private bool SaveDetailDrawing()
        {
            // Any non-empty name passes this check.
            if (txtName.Text.Length > 0)
            {
                // populate
                DetailDrawing detailDrawing = new DetailDrawing();

                // Placeholder value. The add path reads detailDrawing.ID back into txtID, so the
                // reload reselects the new row by that ID.
                detailDrawing.ID = -1;
                detailDrawing.Name = txtName.Text;
                detailDrawing.SaveToLineItem = chkSaveToLineItem.Checked;
                detailDrawing.PrimaryOnLineItem = chkPrimary.Checked;
                detailDrawing.Type = CurrentDetailDrawingType;

                // An empty order saves as 0. For example, "" gives 0, "12" gives 12, and "1.5" is
                // rejected.
                int displayOrder = 0;
                //  Order can be empty
                if (txtDisplayOrder.Text.Length == 0 || int.TryParse(txtDisplayOrder.Text, out displayOrder))
                {
                    detailDrawing.DisplayOrder = displayOrder;
                }
                else
                {
                    //  Input is invalid.. return
                    MessageBox.Show(this, Strings.EnterValueForOrderField, this.Text);
                    // Returning false leaves the form in editing state with the entered values
                    // intact.
                    return false;
                }

                //  Save. If we have no ID it's a new... 
                if (txtID.Text.Length == 0)
                {
                    _dataAccess.AddDetailDrawing(detailDrawing);
                    txtID.Text = detailDrawing.ID.ToString();
                }
                else    // ..otherwise update
                {
                    detailDrawing.ID = Convert.ToInt32(txtID.Text);
                    _dataAccess.UpdateDetailDrawing(detailDrawing);
                }
            }
            else
            {
                //  Name is empty
                MessageBox.Show(this, Strings.DetailDrawingRequiredData, this.Text);
                return false;
            }
            return true;
        }

        #region Button Actions

        /// <summary>
        /// The save runs before DisableEditing and the reload. The reload then reselects the row
        /// using txtID.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            if (SaveDetailDrawing())
            {
                DisableEditing();
                LoadDetailDrawingData();
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Restores the row's values, then leaves editing mode.
            LoadDetailDrawingDetails();
            DisableEditing();
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            if (dgDetailDrawings.CurrentRow == null)
                return;

            int detailDrawingID = Convert.ToInt32(dgDetailDrawings.CurrentRow.Cells[colID.Index].Value);
            // Deletion is refused if any rule uses the drawing. Each rule ID is listed on its own
            // line.
            List<int> rulesIDs = _dataAccess.GetRulesUsingDetailDrawing(detailDrawingID);

            if (rulesIDs.Count > 0)
            {
                System.Text.StringBuilder message = new System.Text.StringBuilder(Strings.RecordUsedByRulesNoDeleteMsg);
                message.AppendLine();
                message.AppendLine();
                message.AppendLine(Strings.RuleIds);
                foreach (int ruleID in rulesIDs)
                {
                    message.AppendLine(ruleID.ToString());
                }
                ZALDETIABox.Show(message.ToString(), this.Text, MessageBoxButtons.OK, null, true, this);
            }
            else
            {
                // txtName mirrors the current row, so the prompt names the drawing about to be
                // deleted.
                if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, txtName.Text), this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    _dataAccess.DeleteDetailDrawing(detailDrawingID);

                    // The deleted ID and name no longer match, so the selection usually falls back
                    // to the clamped old index.
                    LoadDetailDrawingData();
                }
            }
        }

        /// <summary>
        /// Clears all fields and enable editing
        /// </summary>
        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Blanking txtID marks the pending save as an add. EnableEditing then re-enables the
            // type combo that ClearValues disabled.
            ClearValues();
            EnableEditing();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            // Closing during an edit offers to save first.
            if (m_IsEditing)
            {
                if (MessageBox.Show(this, Strings.DoYouWantToSaveYourChanges, this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    if (SaveDetailDrawing())
                    {
                        // If validation fails the form stays open so the input can be corrected.
                        this.Dispose();
                    }                 
                }
                else    //  Close and lose changes
                {
                    this.Dispose();
                }
            }
            else
            {
                this.Dispose();
            }
        }

        #endregion

        /// <summary>
        /// Enable/disable various options depending on the type
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cbType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_IsEditing)
            {
                //  Disable or enable on-line-item check depending on whether this type of detail drawing
                //  is saved on the line item or just by the estimate
                DetailDrawingType dtype = CurrentDetailDrawingType;
                bool bIsSavedToLineItem = DetailDrawing.DetailDrawingTypeSupportsSavingToLineItem(dtype);
                bool bIsPrimaryDrawingOk = DetailDrawing.DetailDrawingTypeSupportsPrimaryDrawing(dtype);

                //  If it does not support saving to a line item, uncheck and disable the control
                chkSaveToLineItem.Enabled = bIsSavedToLineItem;
                // A flag the new type does not support is unchecked as well as disabled, so it
                // cannot be saved.
                chkSaveToLineItem.Checked = chkSaveToLineItem.Checked && bIsSavedToLineItem;
                //  If it does not support primary drawing, uncheck and disable the control
                chkPrimary.Enabled = bIsPrimaryDrawingOk && chkSaveToLineItem.Checked;
                // Primary is kept only when the type allows it and save to line item is still
                // checked.
                chkPrimary.Checked = chkPrimary.Checked && bIsPrimaryDrawingOk && chkSaveToLineItem.Checked;
            }
        }

        /// <summary>
        /// The detail drawing type selected in the type combo
        /// </summary>
        private DetailDrawingType CurrentDetailDrawingType
        {
            get
            {
                // SelectedValue can be null, for example before any item is selected. The enum
                // default is used then.
                if (cbType.SelectedValue == null)
                {
                    return default(DetailDrawingType);
                }
                return (DetailDrawingType)cbType.SelectedValue;
            }
        }

        /// <summary>
        /// Check if not an empty string and is a number before continuing to lose focus
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void txtDisplayOrder_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            int tmp;
            // An empty order is allowed. Any other text must parse as an int, or focus stays in
            // the box.
            if (txtDisplayOrder.Text.Length > 0 && !int.TryParse(txtDisplayOrder.Text, out tmp))
            {
                MessageBox.Show(this, Strings.EnterValueForOrderField, this.Text);
                e.Cancel = true;
            }
        }

        /// <summary>
        /// If we're editing, enable or clear and disable the primary drawing flag
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkSaveToLineItem_CheckedChanged(object sender, EventArgs e)
        {
            // Programmatic checks made while loading a row must not change chkPrimary.
            if (m_IsEditing)
            {
                if (chkSaveToLineItem.Checked)
                {
                    chkPrimary.Enabled = DetailDrawing.DetailDrawingTypeSupportsPrimaryDrawing(CurrentDetailDrawingType);
                }
                else
                {
                    // Primary depends on save to line item, so unchecking save also clears
                    // primary.
                    chkPrimary.Checked = false;
                    chkPrimary.Enabled = false;
                }
            }
        }
    }
}
