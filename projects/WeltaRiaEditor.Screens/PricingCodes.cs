/*
 * Runs a modal dialog for adding or editing one pricing table: a named group plus its rows, shown
 * in a grid whose visible columns depend on the pricing type and, for Attribute and Model tables,
 * on a Standard or Simple format picked in a combo box. The constructor loads the group's notes
 * and rows through the app object's data access and binds them to the grid. The Load handler then
 * fills the unbound business-segment and product-group name columns and greys out whichever
 * pricing choice a row does not use. OK validates, saves the group, any buffered notes and the
 * rows, and writes change-control entries; Close rejects row changes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

using TormeVex;
using TormeVex.ProductGroups;
using ZALDETIA.Errorhandler;
using WeltaRiaEditor.Properties;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor
{
    public partial class PricingCodes : Form
    {
        /// <summary>
        /// Pricing type the dialog was opened for; it picks the visible columns, the required
        /// values in ValidateRecords and the data-access calls.
        /// </summary>
        private PricingType _tableType;
        /// <summary>
        /// Group being added or edited; a GroupId of zero or less means the table has not been
        /// saved yet, and SaveAttributeGroup writes the form's name, type and format back into it.
        /// </summary>
        private AttributesGroup _attributesGroup;
        /// <summary>
        /// Table currently bound to the grid; it is replaced when the format combo switches
        /// formats, so every save and reject works on whichever table is bound at that moment.
        /// </summary>
        private DataTable _attributeRecords;
        private EditorAppObject _appObject;
        /// <summary>
        /// Product group ID to name map, loaded only when the business-segment and product-group
        /// enhancements are on.
        /// </summary>
        private Dictionary<int, string> _prodGroupIDtoName;
        /// <summary>
        /// Business segments used to turn stored codes into names and to seed the segment picker;
        /// also loaded only when the enhancements are on.
        /// </summary>
        private BusinessSegmentList _bizSegments;
        /// <summary>
        /// Grid's default cell background, captured before any row is styled, so greyed-out cells
        /// can be returned to it.
        /// </summary>
        private Color _normalBack;
        /// <summary>
        /// False for Attribute tables even when the configuration turns it on, because the
        /// constructor overrides it for that type.
        /// </summary>
        private bool UseBizSegmentProductGroupEnhancements { get; set; }
        /// <summary>
        /// Notes text for the table; null until loaded, and for a new table it is held here until
        /// OK has saved the group and there is an ID to attach it to.
        /// </summary>
        private string _tableNotes;

        /// <summary>
        /// Runs after the constructor has bound the grid, so every data row is present here; each
        /// row is styled according to which pricing choice it already holds.
        /// </summary>
        private void PricingCodes_Load(Object sender, EventArgs e)
        {
            // With the enhancements off the name columns stay hidden and rows need no styling.
            if (this.UseBizSegmentProductGroupEnhancements)
            {
                foreach (DataGridViewRow dr in dataGridAttributeRecords.Rows)
                {
                    // The product group name column has no data binding, so its text is rebuilt
                    // from the bound ID on every load.
                    if (dr.Cells[colProductGroupID.Index].Value != null &&
                        dr.Cells[colProductGroupID.Index].Value != System.DBNull.Value)
                    {
                        dataGridAttributeRecords.Rows[dr.Index].Cells[colProductGroupName.Index].Value = GetProdGroupNameFromID((int) dr.Cells[colProductGroupID.Index].Value);
                    }

                    // An empty segment code is skipped, which leaves the name cell empty and keeps
                    // the row out of effective-date mode unless it has a date.
                    if (dr.Cells[colBizSegment.Index].Value != null &&
                        dr.Cells[colBizSegment.Index].Value != System.DBNull.Value &&
                        (dr.Cells[colBizSegment.Index].Value.ToString().Length > 0))
                    {
                        dataGridAttributeRecords.Rows[dr.Index].Cells[colBizSegmentName.Index].Value = GetBizSegmentNameFromCode(dr.Cells[colBizSegment.Index].Value.ToString());
                    }
                    // A segment name or an effective date puts the row in effective-date mode,
                    // which wins over a product group; for example, a row with a date and product
                    // group ID 7 loses the group and its ID.
                    if (((dataGridAttributeRecords.Rows[dr.Index].Cells[colBizSegmentName.Index].Value != null &&
                            dataGridAttributeRecords.Rows[dr.Index].Cells[colBizSegmentName.Index].Value != System.DBNull.Value &&
                            dataGridAttributeRecords.Rows[dr.Index].Cells[colBizSegmentName.Index].Value.ToString() != "") ||
                         (dataGridAttributeRecords.Rows[dr.Index].Cells[colEffectiveDate.Index].Value != null &&
                           dataGridAttributeRecords.Rows[dr.Index].Cells[colEffectiveDate.Index].Value != System.DBNull.Value &&
                           dataGridAttributeRecords.Rows[dr.Index].Cells[colEffectiveDate.Index].Value.ToString() != "")))
                    {
                        this.UseEffectiveDate(dr.Index);
                    }
                    else if (dataGridAttributeRecords.Rows[dr.Index].Cells[colProductGroupName.Index].Value != null &&
                             dataGridAttributeRecords.Rows[dr.Index].Cells[colProductGroupName.Index].Value.ToString() != "")
                    {
                        this.UseProdGroup(dr.Index);
                    }
                    else
                    {
                        // Rows with none of the three values keep all three cells enabled so
                        // either choice can be made.
                        this.UseEither(dr.Index);
                    }     
                }
            }
        }

        /// <summary>
        /// The order matters: the controls must exist before anything touches them, and the
        /// enhancements flag must be final before Initialize decides whether to load product groups
        /// and segments.
        /// </summary>
        public PricingCodes(EditorAppObject appObject, PricingType type, AttributesGroup group)
        {
            this.InitializeComponent();
            this.dataGridAttributeRecords.AutoGenerateColumns = false;
            this.UseBizSegmentProductGroupEnhancements = appObject.Config.UseBizSegmentProductGroupEnhancements;
            this._appObject = appObject;
            this._tableType = type;
            this._attributesGroup = group;
            // Forcing the flag off here keeps the segment and product group columns hidden and
            // skips their lookups for Attribute tables.
            if (type == PricingType.Attribute) //We need to sure Attributes tables don't have Biz Segment and Product Group
            {
                this.UseBizSegmentProductGroupEnhancements = false;
            }
            // A GroupId of zero or less marks a table that has not been saved, so the caption
            // reads as adding rather than editing.
            if (this._attributesGroup.GroupId <= 0)
            {
                this.Text = Strings.AddTable;
            }
            else
            {
                this.Text = Strings.EditTable;
            }

            this.Initialize();
        }

        /// <summary>
        /// Loads everything the dialog shows, in order: lookup lists, header fields, format combo,
        /// notes and finally the rows.
        /// </summary>
        private void Initialize()
        {
            // Captured before any row is styled, so it holds the grid's default background and not
            // a grey one.
            this._normalBack = dataGridAttributeRecords.DefaultCellStyle.BackColor;

            if (UseBizSegmentProductGroupEnhancements)
            {
                this._prodGroupIDtoName = this._appObject.DataAccess.GetProductGroups(ProductGroupTypes.Model);
                this._bizSegments = this._appObject.DataAccess.GetBusinessSegments();
            }

            this.textBoxName.Text = this._attributesGroup.Name;
            // A new table has no ID yet, so the ID box stays blank until SaveAttributeGroup fills
            // it.
            if (this._attributesGroup.GroupId > 0)
            {
                this.textBoxId.Text = this._attributesGroup.GroupId.ToString();
            }

            this.textBoxType.Text = this._attributesGroup.TableType;

            // Only Attribute and Model tables offer a Standard or Simple choice; for other types
            // the combo stays hidden and GetSelectedFormat falls back to the group's stored
            // format.
            if (this._tableType == PricingType.Attribute || this._tableType == PricingType.Model)
            {
                // Setting the data source raises SelectedIndexChanged, but no table is bound yet
                // at this point, so that handler returns at once.
                this.comboBoxAttributeType.DataSource = EnumComboBox<AttributesTableFormat>.CreateDataSourceFor(null, false, false, PKToolsBusinessLogic.Strings.ResourceManager);
                this.comboBoxAttributeType.DisplayMember = "DisplayName";
                this.comboBoxAttributeType.ValueMember = "EnumValue";
                this.comboBoxAttributeType.SelectedValue = this._attributesGroup.AttributeFormat;
            }
            else
            {
                this.comboBoxAttributeType.Visible = false;
                this.labelAttributeType.Visible = false;
            }

            this._tableNotes = null;
            // Notes are fetched only for a saved table; a new table starts with none.
            if (this._attributesGroup.GroupId > 0)
            {
                this._tableNotes = this._appObject.DataAccess.GetNotesForAttributeGroup(this._tableType, this._attributesGroup.GroupId);
            }
            this.UpdateNotesIcon();

            // Records are asked for in the group's stored format, which decides which columns the
            // returned table holds.
            DataTable attributeRecords = this._appObject.DataAccess.GetAttributeRecords(this._tableType, this._attributesGroup.GroupId, this._attributesGroup.AttributeFormat);
            if (attributeRecords == null)
            {
                // A null table means data access has no query for this type and format pair, so
                // the dialog cannot be built.
                throw new NotImplementedException(string.Format("Unimplemented table type {0} with format {1}.", this._tableType, this._attributesGroup.AttributeFormat));
            }

            this.PopulateGrid(attributeRecords, this._attributesGroup.AttributeFormat);
        }

        /// <summary>
        /// Used both at start-up and after a format change, so the grid's columns and its bound
        /// table always match the given format.
        /// </summary>
        private void PopulateGrid(DataTable attributeRecords, AttributesTableFormat format)
        {
            // Detaching the source first means the visibility changes are made on an unbound grid,
            // and the new table is bound with the final column set.
            this.dataGridAttributeRecords.DataSource = null;
            this.ShowHideColumnsByType(format);
            this.dataGridAttributeRecords.DataSource = attributeRecords;

            this._attributeRecords = attributeRecords; //Remember current table
        }

        /// <summary>
        /// Returns the combo's format when something is selected, otherwise the group's stored
        /// format; the hidden combo used for Size, ModelMove and Option tables has no data source
        /// and so no selection.
        /// </summary>
        private AttributesTableFormat GetSelectedFormat()
        {
            AttributesTableFormat attributesTableFormat = this._attributesGroup.AttributeFormat;

            if (this.comboBoxAttributeType.SelectedItem != null)
            {
                attributesTableFormat = ((EnumComboBox<AttributesTableFormat>)this.comboBoxAttributeType.SelectedItem).EnumValue;
            }

            return attributesTableFormat;
        }

        /// <summary>
        /// Starts with every column hidden and then shows only the ones for the table type and
        /// format; an unknown type leaves the grid with no visible columns.
        /// </summary>
        private void ShowHideColumnsByType(AttributesTableFormat attributesTableFormat)
        {
            foreach (DataGridViewColumn column in this.dataGridAttributeRecords.Columns)
            {
                // colBizSegment and colProductGroupID are never shown again below; they keep the
                // bound code and ID while the name columns display text.
                column.Visible = false;
            }

            switch (this._tableType)
            {
                case PricingType.Attribute:
                    this.colAttr1.Visible = true;
                    this.colAttr2.Visible = true;
                    this.colAttr3.Visible = true;
                    this.colAttrValue.Visible = true;
                    if (attributesTableFormat == AttributesTableFormat.Standard)
                    {
                        this.colDescription.Visible = true;
                        this.colEffectiveDate.Visible = true;
                    }

                    break;

                // Model tables allow 254 characters of price code in Simple format but only 50 in
                // Standard, and ValidateRecords checks against whichever limit is set here.
                case PricingType.Model:
                    this.colPricecode.Visible = true;
                    this.colPricecode.MaxInputLength = 254;
                    this.colAttr1.Visible = true;
                    this.colAttr2.Visible = true;
                    this.colPrice.Visible = true;
                    if (attributesTableFormat == AttributesTableFormat.Standard)
                    {
                        // Set after the 254 above, so the Standard limit wins when both apply.
                        this.colPricecode.MaxInputLength = 50;
                        this.colDescription.Visible = true;
                        this.colEffectiveDate.Visible = true;
                        this.colPricebook.Visible = true;
                        if (this.UseBizSegmentProductGroupEnhancements)
                        {
                            this.colBizSegmentName.Visible = true;
                            this.colProductGroupName.Visible = true;
                        }
                    }

                    break;

                case PricingType.Size:
                    this.colPricecode.Visible = true;
                    this.colPricecode.MaxInputLength = 50;
                    this.colWidth.Visible = true;
                    this.colHeight.Visible = true;
                    this.colPrice.Visible = true;
                    this.colDescription.Visible = true;
                    this.colEffectiveDate.Visible = true;
                    this.colPricebook.Visible = true;
                    if (this.UseBizSegmentProductGroupEnhancements)
                    {
                        this.colBizSegmentName.Visible = true;
                        this.colProductGroupName.Visible = true;
                    }

                    break;
                
                case PricingType.ModelMove:
                    this.colPricecode.Visible = true;
                    this.colPricecode.MaxInputLength = 50;
                    this.colPrice.Visible = true;
                    this.colDescription.Visible = true;
                    this.colEffectiveDate.Visible = true;
                    this.colPricebook.Visible = true;

                    if (this.UseBizSegmentProductGroupEnhancements)
                    {
                        this.colBizSegmentName.Visible = true;
                        this.colProductGroupName.Visible = true;
                    }

                    break;

                case PricingType.Option:
                    this.colCode.Visible = true;
                    this.colWidth.Visible = true;
                    this.colHeight.Visible = true;
                    this.colAttrValue.Visible = true;
                    this.colDescription.Visible = true;
                    this.colEffectiveDate.Visible = true;
                    this.colPricebook.Visible = true;
                    if (this.UseBizSegmentProductGroupEnhancements)
                    {
                        this.colBizSegmentName.Visible = true;
                        this.colProductGroupName.Visible = true;
                    }

                    break;

                default:
                    break;
            }

        }

        /// <summary>
        /// Linear search by exact, case-sensitive code match; returns an empty string when segments
        /// were never loaded or no segment has the code.
        /// </summary>
        private string GetBizSegmentNameFromCode(string bizSegmentCode)
        {
            if (this._bizSegments == null)
            {
                return string.Empty;
            }
            foreach (BusinessSegment bs in this._bizSegments)
            {
                if (bs.Code == bizSegmentCode)
                {
                    return bs.Name;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns the group's name, or an empty string when the ID is not in the loaded map.
        /// </summary>
        private string GetProdGroupNameFromID(int iD)
        {
            if (this._prodGroupIDtoName.ContainsKey(iD))
            {
                return this._prodGroupIDtoName[iD];
            }

            return string.Empty;
            
        }

        /// <summary>
        /// Only changes the grid's rows; nothing reaches the database until OK.
        /// </summary>
        private void butDelete_Click(object sender, EventArgs e)
        {
            DataGridViewHelper.RemoveSelectedRows(this.dataGridAttributeRecords);
        }

        private void butClose_Click(object sender, EventArgs e)
        {
            // Returns every row of the bound table to its last accepted state, so edits, inserts
            // and deletes made in the grid are dropped.
            this._attributeRecords.RejectChanges();
            // Setting DialogResult on a modal form closes it.
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Checks rows in table order and stops at the first failing row with one message, so the
        /// user sees one problem at a time.
        /// </summary>
        private bool ValidateRecords()
        {
            //Initialize a list of column lookup and length restriction lookup
            List<Tuple<DataColumn, DataGridViewTextBoxColumn>> columnPropertyInfoList = new List<Tuple<DataColumn, DataGridViewTextBoxColumn>>();
            // Collects the length limits to enforce: only visible text columns that have a
            // positive MaxInputLength and a matching column in the bound table.
            foreach (DataGridViewColumn dgvColumn in dataGridAttributeRecords.Columns)
            {
                if (dgvColumn.Visible && dgvColumn.ValueType == typeof(string) && dgvColumn.DataPropertyName != null)
                {
                    DataGridViewTextBoxColumn textBoxColumn = dgvColumn as DataGridViewTextBoxColumn;
                    if (textBoxColumn != null && textBoxColumn.MaxInputLength > 0)
                    {
                        // A DataColumnCollection lookup by a name it does not have returns null,
                        // so unbound columns drop out here.
                        DataColumn dataColumn = this._attributeRecords.Columns[dgvColumn.DataPropertyName];
                        if (dataColumn != null)
                        {
                            columnPropertyInfoList.Add(new Tuple<DataColumn, DataGridViewTextBoxColumn>(dataColumn, textBoxColumn));
                        }
                    }
                }
            }

            foreach (DataRow dr in this._attributeRecords.Rows)
            {
                // Deleted rows cannot be read for their current values, and detached rows are not
                // part of the table's data, so both are skipped.
                if (dr.RowState != DataRowState.Deleted && dr.RowState != DataRowState.Detached)
                {
                    // Size, ModelMove and Model tables carry prices, so a row with no price stops
                    // the save.
                    if (this._tableType == PricingType.Size || this._tableType == PricingType.ModelMove || this._tableType == PricingType.Model) //needs price
                    {
                        if (dr["price"] == System.DBNull.Value)
                        {
                            MessageBox.Show(Strings.PriceIsRequiredPleaseMakeSureRowsHavePrice, this.Text, MessageBoxButtons.OK);
                            return false;
                        }
                    }
                    // Size and Option rows are measured, so both width and height must be present.
                    if (this._tableType == PricingType.Size || this._tableType == PricingType.Option) // needs Width and Height
                    {
                        if (dr["width"] == System.DBNull.Value)
                        {
                            MessageBox.Show(Strings.WidthIsRequiredPleaseMakeSureRowsHaveWidth, this.Text, MessageBoxButtons.OK);
                            return false;
                        }
                        if (dr["height"] == System.DBNull.Value)
                        {
                            MessageBox.Show(Strings.HeightIsRequiredPleaseMakeSureRowsHaveHeight, this.Text, MessageBoxButtons.OK);
                            return false;
                        }     
                    }

                    //Check text length restriction
                    foreach (Tuple<DataColumn, DataGridViewTextBoxColumn> tuple in columnPropertyInfoList)
                    {
                        string value = dr[tuple.Item1]?.ToString();
                        if (value != null && value.Length > tuple.Item2.MaxInputLength)
                        {
                            MessageBox.Show(string.Format(Strings.TextInColumnIsTooLongForAtLeastOneRowPleaseEnterAtMostCharacters, tuple.Item2.HeaderText, tuple.Item2.MaxInputLength), this.Text, MessageBoxButtons.OK);
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Only an empty name is rejected; after a failed validation the dialog stays open so the
        /// user can correct the rows.
        /// </summary>
        private void butOK_Click(object sender, EventArgs e)
        {
            try
            {
                if (this.textBoxName.Text != "")
                {
                    // Repaints the grid before the rows are read.
                    this.dataGridAttributeRecords.Invalidate();

                    if (this.ValidateRecords())
                    {
                        // Taken before SaveAttributeGroup, which stores the group and leaves its
                        // GroupId holding the saved ID, so afterwards it can no longer tell a new
                        // table from an existing one.
                        bool tableAdded = this._attributesGroup.GroupId <= 0;

                        this.SaveAttributeGroup();

                        // Notes for an existing table were saved as soon as they were edited; for
                        // a new one they were buffered and can only be stored now that the group
                        // has an ID.
                        if (tableAdded && !string.IsNullOrEmpty(this._tableNotes))
                        {
                            this._appObject.DataAccess.SaveNotesForAttributeGroup(this._attributesGroup.GroupType, this._attributesGroup.GroupId, this._tableNotes);
                        }

                        // Returns a count of changed records; zero means the rows need no
                        // change-control entry.
                        int oCount = this._appObject.DataAccess.UpdateAttributeRecords(this._attributeRecords, this._attributesGroup.GroupId, this._tableType, this._attributesGroup.AttributeFormat);

                        // A new table was already logged as added in SaveAttributeGroup, so a
                        // modification entry is written only for existing tables.
                        if (oCount > 0 && !tableAdded)
                        {
                            this._appObject.ChangeControl.SaveAttributeTableModified(this._attributesGroup.Name, this._attributesGroup.GroupId, this._tableType, oCount);
                        }

                        this.DialogResult = DialogResult.OK;
                    }
                }
                else
                {
                    MessageBox.Show(this, TemplatesLogicCore.Strings.TheNameIsRequired, this.Text);
                }
            }
            catch (Exception ex)
            {
                // Matching by full type name catches exactly these two types and not their
                // subclasses; both are reported as missing attribute values.
                string exceptionFullName = ex.GetType().FullName;
                if (exceptionFullName == "System.FormatException" || exceptionFullName == "System.ArgumentException")
                {
                    MessageBox.Show(Strings.AttributesCannotHaveNullValuesPleaseMakeSureTheyHaveValues, Strings.DataValidation, MessageBoxButtons.OK);
                }
                else
                {
                    // Any other failure goes to the shared error dialog, and the form stays open.
                    using (var xHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex))
                    {
                        xHandler.ShowDialog();
                    }
                }
            }
        }

        /// <summary>
        /// Copies the header fields into the group, saves it, and writes an added entry for a new
        /// table or an edited entry only when the name, type or format actually changed.
        /// </summary>
        private void SaveAttributeGroup()
        {
            // Old values are kept so the comparison below can tell whether anything the change log
            // cares about was edited.
            string previousName = this._attributesGroup.Name;
            string previousType = this._attributesGroup.TableType;
            AttributesTableFormat previousFormat = this._attributesGroup.AttributeFormat;
            int previousId = this._attributesGroup.GroupId;

            this._attributesGroup.Name = this.textBoxName.Text;
            this._attributesGroup.TableType = this.textBoxType.Text;
            this._attributesGroup.AttributeFormat = this.GetSelectedFormat();

            this._appObject.DataAccess.SaveAttributeGroup(this._attributesGroup);

            // previousId is used because GroupId after the save holds the stored ID.
            if (previousId <= 0)
            {
                this._appObject.ChangeControl.SaveAttributeTableAdded(this._attributesGroup.Name, this._attributesGroup.GroupId, this._attributesGroup.GroupType);
            }
            else if (previousName != this._attributesGroup.Name || previousType != this._attributesGroup.TableType || previousFormat != this._attributesGroup.AttributeFormat)
            {
                this._appObject.ChangeControl.SaveAttributeTableEdited(this._attributesGroup);
            }

            // Shows the ID that the save put into the group, which a new table did not have
            // before.
            this.textBoxId.Text = this._attributesGroup.GroupId.ToString();
        }

        /// <summary>
        /// Inserts one empty row and moves the current cell to the new row's first visible column
        /// so typing can start there.
        /// </summary>
        private void btnIsert_Click(object sender, EventArgs e)
        {
            // Insertion is refused when the helper reports the grid's edit state does not allow
            // it.
            if (!DataGridViewHelper.CheckGridEditState(this.dataGridAttributeRecords, false))
            {
                return;
            }

            // With no current cell, row 0 is used as the comparison point.
            int oldRow = this.dataGridAttributeRecords.CurrentCell == null ? 0 : this.dataGridAttributeRecords.CurrentCell.RowIndex;
            int rIndex = DataGridViewHelper.InsertRow(this.dataGridAttributeRecords);
            // The cell is moved only when the helper returns a valid index that differs from the
            // old current row.
            if (oldRow != rIndex && rIndex >= 0)
            {
                DataGridViewColumn firstVisibleColumn = this.dataGridAttributeRecords.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
                if (firstVisibleColumn != null)
                {
                    this.dataGridAttributeRecords.CurrentCell = this.dataGridAttributeRecords.Rows[rIndex].Cells[firstVisibleColumn.Index];
                }
            }
        }

        private void dataGrid1_KeyDown_1(object sender, KeyEventArgs e)
        {
            // Ctrl+V pastes over the selection without inserting rows; the delete-key handling
            // below still runs for every key.
            if (e.Control && e.KeyCode == Keys.V)
            {
                new DataGridViewCopyPasteManager().PasteClipboard(this.dataGridAttributeRecords, false);
            }
            DataGridViewHelper.HandleDeleteKeyDown(sender, e, true, false, false);
        }

        /// <summary>
        /// Draws 1-based row numbers in the row headers, widening the header when needed.
        /// </summary>
        private void dataGrid1_RowPostPaint(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            using (SolidBrush b = new SolidBrush(this.dataGridAttributeRecords.RowHeadersDefaultCellStyle.ForeColor))
            {
                int rowNum = e.RowIndex + 1;
                string label = rowNum.ToString(CultureInfo.CurrentUICulture);

                SizeF size = e.Graphics.MeasureString(label, this.dataGridAttributeRecords.DefaultCellStyle.Font);
                // The header only grows, never shrinks: a label measuring 21 pixels needs 41, so a
                // 40-pixel header becomes 41 and later narrower labels leave it there.
                if (this.dataGridAttributeRecords.RowHeadersWidth < (int)(size.Width + 20F))
                {
                    this.dataGridAttributeRecords.RowHeadersWidth = (int)(size.Width + 20F);
                }

                // The label is drawn 15 pixels from the row's left edge and centred vertically in
                // the row.
                e.Graphics.DrawString(label, this.dataGridAttributeRecords.DefaultCellStyle.Font, b, e.RowBounds.Location.X + 15, e.RowBounds.Location.Y + ((e.RowBounds.Height - size.Height) / 2.0F));
            }
        }

        /// <summary>
        /// Effective-date mode: a row priced by date and business segment cannot also carry a
        /// product group, so the group name and ID are cleared and the name cell greyed.
        /// </summary>
        private void UseEffectiveDate(int row)
        {
            dataGridAttributeRecords.Rows[row].Cells[colEffectiveDate.Index].Style.BackColor = _normalBack;
            dataGridAttributeRecords.Rows[row].Cells[colBizSegmentName.Index].Style.BackColor = _normalBack;
            dataGridAttributeRecords.Rows[row].Cells[colProductGroupName.Index].Style.BackColor = Color.Gray;
            dataGridAttributeRecords.Rows[row].Cells[colProductGroupName.Index].Value = System.DBNull.Value;
            dataGridAttributeRecords.Rows[row].Cells[colProductGroupID.Index].Value = System.DBNull.Value;
        }

        /// <summary>
        /// Product-group mode: clears the date, the segment name and the bound segment code, and
        /// greys the date and segment cells.
        /// </summary>
        private void UseProdGroup(int row)
        {
            this.dataGridAttributeRecords.Rows[row].Cells[colEffectiveDate.Index].Style.BackColor = Color.Gray;
            this.dataGridAttributeRecords.Rows[row].Cells[colEffectiveDate.Index].Value = System.DBNull.Value;
            this.dataGridAttributeRecords.Rows[row].Cells[colBizSegmentName.Index].Style.BackColor = Color.Gray;
            this.dataGridAttributeRecords.Rows[row].Cells[colBizSegmentName.Index].Value = System.DBNull.Value;
            this.dataGridAttributeRecords.Rows[row].Cells[colBizSegment.Index].Value = System.DBNull.Value;
            this.dataGridAttributeRecords.Rows[row].Cells[colProductGroupName.Index].Style.BackColor = this._normalBack;
        }
        /// <summary>
        /// Neither choice made yet, so all three cells go back to the normal background; no values
        /// are touched.
        /// </summary>
        private void UseEither(int row)
        {
            this.dataGridAttributeRecords.Rows[row].Cells[colEffectiveDate.Index].Style.BackColor = this._normalBack;
            this.dataGridAttributeRecords.Rows[row].Cells[colBizSegmentName.Index].Style.BackColor = this._normalBack;
            this.dataGridAttributeRecords.Rows[row].Cells[colProductGroupName.Index].Style.BackColor = this._normalBack;
        }

        /// <summary>
        /// Finds a column by header text ignoring case; -1 when no header matches.
        /// </summary>
        private int FindCol(string headerText)
        {
            foreach (DataGridViewColumn dgv in this.dataGridAttributeRecords.Columns)
            {
                if (dgv.HeaderText.ToUpper() == headerText.ToUpper())
                {
                    return dgv.Index;
                }

            }
            return -1;
        }

        /// <summary>
        /// After the effective date is edited, the row's mode is worked out again with the same
        /// precedence as at load: date or segment, then product group, then neither.
        /// </summary>
        private void dataGrid1_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Only the effective-date column needs this, and only when the enhancements are on;
            // the two name columns are handled in CellBeginEdit.
            if (UseBizSegmentProductGroupEnhancements &&
                this.dataGridAttributeRecords.Columns[e.ColumnIndex].Name == "colEffectiveDate" &&
                !this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
            {
                if ((this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                     this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString() != "")
                    ||
                    ((this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colBizSegmentName.Index].Value != null &&
                      this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colBizSegmentName.Index].Value.ToString() != "")))
                {
                    this.UseEffectiveDate(e.RowIndex);
                }
                else if (this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colProductGroupName.Index].Value != null &&
                         this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colProductGroupName.Index].Value.ToString() != "")
                {
                    this.UseProdGroup(e.RowIndex);
                }
                else
                {
                    this.UseEither(e.RowIndex);
                }
            }
        }

        /// <summary>
        /// The two name columns are never edited in place: each opens a picker, writes its result
        /// and cancels the text edit.
        /// </summary>
        private void dataGrid1_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (this.UseBizSegmentProductGroupEnhancements)
            {
                if (e.ColumnIndex == this.colBizSegmentName.Index)
                {
                    // The picker starts from the cell's current name and gets the loaded segment
                    // list.
                    using (BusinessSegmentSelector v = new BusinessSegmentSelector(this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value?.ToString(), this._bizSegments))
                    {
                        v.Icon = this.Icon;
                        v.StartPosition = FormStartPosition.CenterParent;
                        v.ShowDialog();
                        if (v.DialogResult == DialogResult.OK)
                        {
                            string name = "";
                            string code = "";
                            // An OK with no result writes empty strings, which clears both the
                            // displayed name and the bound code.
                            if (v.Result != null)
                            {
                                code = v.Result.Code;
                                name = v.Result.Name;
                            }

                            this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = name;
                            this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colBizSegment.Index].Value = code;
                            if (!this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
                            {
                                // A chosen segment or an existing date puts the row in
                                // effective-date mode, clearing any product group; an empty choice
                                // with no date frees both options.
                                if ((this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                                     this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString() !=
                                     "")
                                    ||
                                    ((this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colEffectiveDate.Index]
                                           .Value != null &&
                                      this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colEffectiveDate.Index].Value
                                          .ToString() != "")))
                                {
                                    this.UseEffectiveDate(e.RowIndex);
                                }
                                else
                                {
                                    this.UseEither(e.RowIndex);
                                }
                            }
                        }
                    }
                    // Cancelled whether or not the picker returned OK, so the cell's value changes
                    // only through the picker.
                    e.Cancel = true;
                }
                if (e.ColumnIndex == this.colProductGroupName.Index)
                {
                    // Seeded with the current group name and the loaded ID to name map.
                    using (ProductGroupSelector v = new ProductGroupSelector(this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value?.ToString(), _prodGroupIDtoName))
                    {
                        v.Icon = this.Icon;
                        v.StartPosition = FormStartPosition.CenterParent;
                        v.ShowDialog();
                        if (v.DialogResult == DialogResult.OK)
                        {

                            // The picker's name goes to the display column and its ID to the bound
                            // ID column.
                            this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = v.Result;
                            this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[colProductGroupID.Index].Value = v.ResultID;
                            if (!this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly)
                            {
                                // A non-empty group name switches to product-group mode, clearing
                                // the date and segment; an empty one frees both options.
                                if ((this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                                     this.dataGridAttributeRecords.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString() !=
                                     ""))
                                {
                                    this.UseProdGroup(e.RowIndex);
                                }
                                else
                                {
                                    this.UseEither(e.RowIndex);
                                }
                            }
                        }
                    }
                    // Same as for segments: the typed-text editor never opens for this column.
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Because this handler is attached, the grid does not show its default error dialog;
        /// errors that match no case below are ignored without a message.
        /// </summary>
        private void dataGrid1_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {

            // Only parse failures get a message, chosen by the column's name.
            if (((e.Exception) is System.FormatException))
            {
                string colName = this.dataGridAttributeRecords.Columns[e.ColumnIndex].Name;
                switch (colName)
                {
                    case "colEffectiveDate":
                        MessageBox.Show(this, Strings.PleaseEnterValidDateForEffectiveDate, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None);
                        // Cancelling the edit puts the cell back to its value before the bad
                        // input.
                        this.dataGridAttributeRecords.CancelEdit();
                        break;
                    case "colPrice":
                        MessageBox.Show(this, Strings.PleaseEnterValidNumberForPrice, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None);
                        this.dataGridAttributeRecords.CancelEdit();
                        break;
                    case "colPricebook":
                        MessageBox.Show(this, Strings.PleaseEnterValidIntegerForPriceBook, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None);
                        this.dataGridAttributeRecords.CancelEdit();
                        break;
                    case "colWidth":
                        MessageBox.Show(Strings.PleaseEnterValidNumberForWidth, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None);
                        this.dataGridAttributeRecords.CancelEdit();
                        break;
                    case "colHeight":
                        MessageBox.Show(this, Strings.PleaseEnterValidNumberForHeight, this.Text, MessageBoxButtons.OK, MessageBoxIcon.None);
                        this.dataGridAttributeRecords.CancelEdit();
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Opens the notes editor seeded with an empty string when no notes exist; nothing changes
        /// unless the editor reports its notes as dirty.
        /// </summary>
        private void buttonTableNotes_Click(object sender, EventArgs e)
        {
            using (frmTableNotes notes = new frmTableNotes(this._tableNotes ?? String.Empty, this._appObject.IsTestOnlyMode))
            {
                notes.ShowDialog(this);

                if (notes.NotesAreDirty)
                {
                    this._tableNotes = notes.TableNotes;
                    this.UpdateNotesIcon();

                    // Existing tables save and log notes at once; for a new table they stay in
                    // _tableNotes until OK has stored the group.
                    if (this._attributesGroup.GroupId > 0)
                    {
                        this._appObject.DataAccess.SaveNotesForAttributeGroup(_attributesGroup.GroupType, _attributesGroup.GroupId, _tableNotes);
                        this._appObject.ChangeControl.SaveAttributeTableNoteEdited(this._attributesGroup.Name, this._attributesGroup.GroupId, PKChangeControl.GetChangeControlTypeFromAttributeTableType(this._tableType));
                    }
                }
            }
        }

        /// <summary>
        /// Notes that are empty or only whitespace count as none and show the no-notes image.
        /// </summary>
        private void UpdateNotesIcon()
        {
            if (string.IsNullOrWhiteSpace(this._tableNotes))
            {
                this.buttonTableNotes.Image = Resources.XPNoNotes;
            }
            else
            {
                this.buttonTableNotes.Image = Resources.XPNotes;
            }
        }

        /// <summary>
        /// Converts the bound rows to the newly selected format by copying values between columns
        /// that share a name, then rebinds the grid to the new table.
        /// </summary>
        private void comboBoxAttributeType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Null while Initialize is setting up the combo, before any table is bound, so those
            // early change events are ignored.
            if (this._attributeRecords != null)
            {
                DataTable oldTable = this._attributeRecords;
                // The current format is taken from the bound table's name and not the combo, since
                // the combo already shows the new choice.
                string oldTableName = oldTable.TableName;
                AttributesTableFormat newFormat = this.GetSelectedFormat();

                AttributesTableFormat oldFormat;
                switch (this._tableType)
                {
                    case PricingType.Attribute:
                        oldFormat = (oldTableName == "Attributes") ? AttributesTableFormat.Standard : AttributesTableFormat.Simple;
                        break;
                    case PricingType.Model:
                        oldFormat = (oldTableName == "AttrPricing") ? AttributesTableFormat.Standard : AttributesTableFormat.Simple;
                        break;
                    // Other types have no format choice, so there is nothing to convert.
                    default:
                        return;
                }

                if (oldFormat == newFormat)
                {
                    return;
                }
                // Going from Standard to Simple drops columns the Simple table does not have, so
                // the user is asked first.
                if (oldFormat == AttributesTableFormat.Standard && newFormat == AttributesTableFormat.Simple)
                {
                    if (MessageBox.Show(Strings.ChangingToNewFormatWillWipeOutAnyDescriptionsAndEffectiveDates, this.Text, MessageBoxButtons.YesNo) == DialogResult.No)
                    {
                        // Putting the old value back raises this handler again, but then the old
                        // and new formats match and it returns at once.
                        this.comboBoxAttributeType.SelectedValue = oldFormat;
                        return;
                    }
                }

                //Create a new table to hold the data
                DataTable newTable = this._appObject.DataAccess.GetAttributeRecords(this._tableType, 0, newFormat);
                //Find the column matches
                var columnMatches = new List<Tuple<int, int>>();
                // Column names are matched ignoring case and stored as ordinal pairs; old columns
                // with no match are dropped, and new columns with no match keep their defaults.
                foreach (DataColumn oldColumn in oldTable.Columns)
                {
                    foreach (DataColumn newColumn in newTable.Columns)
                    {
                        if (string.Equals(oldColumn.ColumnName, newColumn.ColumnName,
                                StringComparison.OrdinalIgnoreCase))
                        {
                            columnMatches.Add(new Tuple<int, int>(oldColumn.Ordinal, newColumn.Ordinal));
                        }
                    }

                }

                //Copy the data
                foreach (DataRow oldRow in oldTable.Rows)
                {
                    // Deleted and detached rows are left out, so rows removed in the grid do not
                    // come back in the new table.
                    if (oldRow.RowState != DataRowState.Deleted && oldRow.RowState != DataRowState.Detached)
                    {
                        DataRow newRow = newTable.NewRow();
                        foreach (Tuple<int, int> columnMatch in columnMatches)
                        {
                            newRow[columnMatch.Item2] = oldRow[columnMatch.Item1];
                        }

                        // Rows added through Rows.Add are in the Added state, so the new table
                        // holds only new rows.
                        newTable.Rows.Add(newRow);
                    }
                }

                //Repopulate the grid
                this.PopulateGrid(newTable, newFormat);
            }
        }

        /// <summary>
        /// The helper sets the grid's selection mode from the current cell.
        /// </summary>
        private void dataGridAttributeRecords_CurrentCellChanged(object sender, EventArgs e)
        {
            DataGridViewHelper.SetSelectionModeOnCurrentCellChanged(this.dataGridAttributeRecords);
        }

        /// <summary>
        /// Passes the mouse event to the helper so the selection mode fits where the click landed.
        /// </summary>
        private void dataGridAttributeRecords_MouseDown(object sender, MouseEventArgs e)
        {
            DataGridViewHelper.SetSelectionModeOnMouseDown(this.dataGridAttributeRecords, e, false);
        }

        private void toolStripButtonCopy_Click(object sender, EventArgs e)
        {
            DataGridViewCopyPasteManager.CopySelectedToClipboard(this.dataGridAttributeRecords);
        }

        private void toolStripButtonPaste_Click(object sender, EventArgs e)
        {
            // Pastes over the current selection; false means no new rows are inserted, unlike the
            // insert-copied-rows button.
            new DataGridViewCopyPasteManager().PasteClipboard(this.dataGridAttributeRecords, false);
        }

        /// <summary>
        /// Pastes the clipboard as new rows, but only when the grid's edit state allows it, the
        /// same check used before inserting a blank row.
        /// </summary>
        private void toolStripButtonInsertCopiedRows_Click(object sender, EventArgs e)
        {
            if (DataGridViewHelper.CheckGridEditState(this.dataGridAttributeRecords, false))
            {
                new DataGridViewCopyPasteManager().PasteClipboard(this.dataGridAttributeRecords, true);
            }
        }
    }
}
