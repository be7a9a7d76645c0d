/*
 * Lists the attribute groups of one pricing type in a grid and lets the user add, edit or delete
 * them through the PricingCodes dialog. The constructor sets the title and the attribute-format
 * column from the type. RefreshGroups runs on Load, after an add or edit confirmed with OK, and
 * after a delete. It reloads the full list, applies the show-generated filter and reselects the
 * earlier row. Header clicks rebind a sorted copy of the bound list, and every rebind raises
 * DataBindingComplete, which bolds groups that have a lookup.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using WeltaRiaEditor.PKToolsBusinessLogic;
using WeltaRiaEditor.Properties;

namespace WeltaRiaEditor
{
    public partial class PricingByGroup : Form
    {
        private EditorAppObject _appObject;
        private PricingType pType;
        /// <summary>
        /// Full list from the last reload; the grid binds this list or a filtered copy, so toggling
        /// the filter needs no new query.
        /// </summary>
        private List<AttributesGroup> _unfilteredAttributeGroups;
        /// <summary>
        /// Created for the first bound row with a lookup and shared by every such row; the Disposed
        /// handler in the constructor releases it.
        /// </summary>
        private Font _boldFont;

        public PricingByGroup(EditorAppObject appObject, PricingType type)
        {
            InitializeComponent();
            _appObject = appObject;
            pType = type;
            // Columns come only from the designer; with auto-generation on, binding would also add
            // a column for each public property of the group type.
            dataGridViewGroups.AutoGenerateColumns = false;
            Disposed += (s, e) => _boldFont?.Dispose();
            Initialize();
        }

        private void Initialize()
        {
            // Types not matched below keep the designer title and hide the attribute-format
            // column.
            var showAttributeType = false;
            switch (pType)
            {
                case PricingType.Attribute:
                    this.Text = Strings.EditorPricingAttributesByGroup;
                    showAttributeType = true;
                    break;
                case PricingType.Dimension:
                    this.Text = Strings.EditorPricingDimensionsByGroup;
                    break;
                case PricingType.NonDimension:
                    this.Text = Strings.EditorPricingNonDimensionsByGroup;
                    break;
                case PricingType.EditorAttribute:
                    this.Text = Strings.EditorAttributesByGroup;
                    showAttributeType = true;
                    break;
                case PricingType.DimensionAttribute:
                    this.Text = Strings.EditorDimensionAttributesByGroup;
                    break;
            }

            colAttributeType.Visible = showAttributeType;
            if (showAttributeType)
            {
                // The combo column turns each bound AttributeFormat value into its display text by
                // matching EnumValue and showing DisplayName.
                colAttributeType.DataSource =
                    EnumComboBox<AttributesTableFormat>.CreateDataSourceFor(null, false, false, PKToolsBusinessLogic.Strings.ResourceManager);
                colAttributeType.DisplayMember = "DisplayName";
                colAttributeType.ValueMember = "EnumValue";
            }
        }

        /// <summary>
        /// Selection is captured by GroupId and by row index before rebinding, because rebinding
        /// resets both. For example, if group 7 sat at row 3 and was deleted, no row matches its
        /// id, so row 3 is selected instead. If only 3 rows remain, index 3 is out of range and the
        /// grid keeps its own default.
        /// </summary>
        private void RefreshGroups()
        {
            // Get the current item so we can reselect it
            var currentItem = GetPricingGroupFromSelectedItem();
            var row = dataGridViewGroups.CurrentCell?.RowIndex;
            _unfilteredAttributeGroups = _appObject.DataAccess.GetAllAttributeGroups(pType);

            UpdateGroupsFilter();

            DataGridViewRow oldRow = null;
            if (currentItem != null)
            {
                // Find the item that was originally selected
                foreach (DataGridViewRow r in dataGridViewGroups.Rows)
                {
                    var g = (AttributesGroup)r.DataBoundItem;
                    if (g != null && g.GroupId == currentItem.GroupId)
                    {
                        oldRow = r;
                        break;
                    }
                }
            }

            if (oldRow == null && row.HasValue && row.Value >= 0 && row.Value < dataGridViewGroups.Rows.Count)
            {
                oldRow = dataGridViewGroups.Rows[row.Value];
            }

            if (oldRow != null) // If we did not find it, set the current cell back to whatever it was
            {
                // Under FullRowSelect, setting the current cell selects the whole row, and
                // GetPricingGroupFromSelectedItem reads that selection.
                dataGridViewGroups.CurrentCell = oldRow.Cells[0];
            }
        }

        private void UpdateGroupsFilter()
        {
            // When unchecked, groups with a lookup are hidden. When checked, or when no list has
            // been loaded, the list is bound as it is.
            if (!toolStripButtonShowGenerated.Checked && _unfilteredAttributeGroups != null)
            {
                // Remove any groups which have lookup tables as they will have been auto-generated
                dataGridViewGroups.DataSource = _unfilteredAttributeGroups.Where((x) => !x.HasLookup).ToList();
            }
            else
            {
                dataGridViewGroups.DataSource = _unfilteredAttributeGroups;
            }
        }

        private AttributesGroup GetPricingGroupFromSelectedItem()
        {
            AttributesGroup item = null;
            // Returns null unless exactly one row is selected; since MultiSelect is off, that
            // means only when nothing is selected.
            if (dataGridViewGroups.SelectedRows != null && dataGridViewGroups.SelectedRows.Count == 1)
            {
                item = (AttributesGroup) dataGridViewGroups.SelectedRows[0].DataBoundItem;
            }
            return item;
        }

        private void butAdd_Click(object sender, EventArgs e)
        {
            var attributeFormat = AttributesTableFormat.VerticalList;
            
            // New groups default to VerticalList, but Attribute and EditorAttribute groups start
            // as HorizontalTable.
            if (pType == PricingType.EditorAttribute || pType == PricingType.Attribute)
            {
                attributeFormat = AttributesTableFormat.HorizontalTable;
            }
            
            // The template group carries the pricing type and starting format. If the dialog is
            // cancelled, the grid is not reloaded.
            using (var pricingCodes = new PricingCodes(_appObject, pType, new AttributesGroup { GroupType = pType, AttributeFormat = attributeFormat }))
            {
                pricingCodes.Icon = this.Icon;
                if (pricingCodes.ShowDialog(this) == DialogResult.OK)
                {
                    RefreshGroups();
                }
            }
        }

        private void butEdit_Click(object sender, EventArgs e)
        {
            var item = GetPricingGroupFromSelectedItem();
            if (item != null)
            {
                using (var pricingCodes = new PricingCodes(_appObject, pType, item))
                {
                    pricingCodes.Icon = this.Icon;
                    if (pricingCodes.ShowDialog(this) == DialogResult.OK)
                    {
                        RefreshGroups();
                    }
                }
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            var g = GetPricingGroupFromSelectedItem();
            if (g != null)
            {
                if (MessageBox.Show(this, string.Format(Strings.AreYouSureYouWantToDelete, g.Name), this.Text,
                                    MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    // The group is deleted first and the change recorded afterwards, using the
                    // name and id held in g from before the refresh.
                    _appObject.DataAccess.DeleteAttributeGroup(pType, g.GroupId);
                    _appObject.ChangeControl.SaveAttributeTableDeleted(g.Name, g.GroupId, pType);

                    RefreshGroups();
                }
            }
        }

        private void butClose_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on a modal form closes it and returns OK to the caller.
            DialogResult = DialogResult.OK;
        }

        private void PricingByGroup_Load(object sender, EventArgs e)
        {
            RefreshGroups();
        }

        private void dataGridViewGroups_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            var sortOrder = GetSortOrder(e.ColumnIndex);
            // The cast holds because UpdateGroupsFilter binds only List<AttributesGroup> values.
            // Sorting rebinds a new list, so _unfilteredAttributeGroups keeps its loaded order.
            var items = (List<AttributesGroup>)dataGridViewGroups.DataSource;
            switch (dataGridViewGroups.Columns[e.ColumnIndex].DataPropertyName.ToLower())
            {
                case "groupid":
                    items = sortOrder == SortOrder.Descending ? items.OrderByDescending((x) => x.GroupId).ToList() : items.OrderBy((x) => x.GroupId).ToList();
                    break;
                case "tabletype":
                    items = sortOrder == SortOrder.Descending ? items.OrderByDescending((x) => x.TableType).ToList() : items.OrderBy((x) => x.TableType).ToList();
                    break;
                case "attributeformat":
                    items = sortOrder == SortOrder.Descending ? items.OrderByDescending((x) => x.AttributeFormat).ToList() : items.OrderBy((x) => x.AttributeFormat).ToList();
                    break;
                case "name":
                    items = sortOrder == SortOrder.Descending ? items.OrderByDescending((x) => x.Name).ToList() : items.OrderBy((x) => x.Name).ToList();
                    break;
                default:
                    break;
            }
            // Clearing first forces a rebind even in the default case, where items is still the
            // same list object.
            dataGridViewGroups.DataSource = null;
            dataGridViewGroups.DataSource = items;
            // The glyph is set after rebinding and is the only state GetSortOrder reads.
            dataGridViewGroups.Columns[e.ColumnIndex].HeaderCell.SortGlyphDirection = sortOrder;
        }

        private SortOrder GetSortOrder(int columnIndex)
        {
            // Each header works as a toggle: None or Descending gives Ascending, and Ascending
            // gives Descending.
            if (dataGridViewGroups.Columns[columnIndex].HeaderCell.SortGlyphDirection == SortOrder.None || dataGridViewGroups.Columns[columnIndex].HeaderCell.SortGlyphDirection == SortOrder.Descending)
            {
                return SortOrder.Ascending;
            }
            return SortOrder.Descending;
        }

        private void toolStripButtonShowGenerated_Click(object sender, EventArgs e)
        {
            UpdateGroupsFilter();
        }

        private void dataGridViewGroups_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            // Make the generated ones bold

            for (int i = 0; i < dataGridViewGroups.Rows.Count; i++)
            {
                // Every bound row is an AttributesGroup, since both data sources hold only that
                // type.
                if (((AttributesGroup)dataGridViewGroups.Rows[i].DataBoundItem).HasLookup)
                {
                    if (_boldFont == null)
                    {
                        _boldFont = new Font(dataGridViewGroups.DefaultCellStyle.Font, FontStyle.Bold);
                    }
                    dataGridViewGroups.Rows[i].DefaultCellStyle.Font = _boldFont;
                }
            }
        }

        private void dataGridViewGroups_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // A double-click on the header gives RowIndex -1 and is skipped. The edit button's
            // Enabled state also gates this path, and butEdit_Click ignores its arguments, so
            // nulls are passed.
            if (e.RowIndex >= 0 && e.RowIndex < dataGridViewGroups.RowCount && toolStripButtonEdit.Enabled)
            {
                butEdit_Click(null, null);
            }
        }
    }
}
