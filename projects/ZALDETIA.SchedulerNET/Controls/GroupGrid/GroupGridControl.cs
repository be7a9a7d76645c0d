// The group grid (written from its callers, ZALDETIA.SchedulerNET's view grid adapters). It is the iGrid
// stand-in's grid (a WinForms DataGridView inside a control, stubs/TenTec.Windows.iGridLib), whose
// rows the adapters read as iGRow. It shows the rows added with AddRow sorted by the columns'
// comparers and, once grouped, under a group row for each value of each group column, which gives
// the value, the count of its rows and the other columns' totals. Each cell's text, colours and
// image come through the row formatter and the column's formatter. Above the rows a line names the
// group columns (the group box). A click on a header sorts by that column instead of the columns'
// own sort until ResetSort; a double click on a group row hides or shows its rows.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using ZALDETIA.Controls.GroupGrid.Aggregates;

namespace ZALDETIA.Controls.GroupGrid
{
    public class GroupGridControl : iGrid
    {
        private const string CheckColumnKey = "GroupGridCheck";

        /// <summary>The grid inside the iGrid stand-in, for what its members don't reach: cell alignment, padding and images.</summary>
        private readonly DataGridView m_oView;
        private readonly Label m_oGroupBox = new Label { Dock = DockStyle.Top, Height = 22, TextAlign = ContentAlignment.MiddleLeft };

        /// <summary>The rows added, in their order.</summary>
        private readonly List<Row> m_oRows = new List<Row>();

        /// <summary>For each row shown, the row added (null for a group row).</summary>
        private readonly List<Row> m_oShown = new List<Row>();

        /// <summary>The sort the user chose by a header click (column key and order); null while the columns' own applies.</summary>
        private List<KeyValuePair<string, iGSortOrder>> m_oUserSort;

        private CheckBoxBehavior m_oCheckBoxBehavior;
        private bool m_bGrouped;
        private bool m_bLoading;
        private bool m_bHideGroupBox;
        private bool m_bManageGroupBox;

        public GroupGridControl()
        {
            m_oView = Controls.OfType<DataGridView>().First();
            Controls.Add(m_oGroupBox);
            BackColor = SystemColors.Window;
            RowMode = true;
            SelectionMode = iGSelectionMode.MultiExtended;
            Columns = new GroupGridColumnCollection();
            m_oView.CellPainting += OnViewCellPainting;
            m_oView.RowPostPaint += OnViewRowPostPaint;
            m_oView.CellDoubleClick += OnViewCellDoubleClick;
            ColHdrClick += OnColHdrClick;
            AfterCommitEdit += OnAfterCommitEdit;
            ToolBarButtons = new List<ToolStripItem>
            {
                new ToolStripButton("Expand All", null, (sender, e) => SetAllExpanded(true)),
                new ToolStripButton("Collapse All", null, (sender, e) => SetAllExpanded(false)),
                new ToolStripButton("Reset Sort", null, (sender, e) => ResetSort())
            };
            UpdateGroupBox();
        }

        #region Properties
        public GroupGridColumnCollection Columns { get; set; }

        /// <summary>True while the rows are sorted as the user chose by a header click.</summary>
        public bool SortIsOverridden
        {
            get { return m_oUserSort != null; }
        }

        /// <summary>True once the rows have been ordered by a sort column (until Clear(false)).</summary>
        public bool IsSorted { get; private set; }

        /// <summary>Null: no check boxes.</summary>
        public CheckBoxBehavior CheckBoxBehavior
        {
            get { return m_oCheckBoxBehavior; }
            set
            {
                m_oCheckBoxBehavior = value;
                if (m_oRows.Count > 0)
                    Render();
            }
        }

        /// <summary>Groups made between BeginLoading and EndLoading come collapsed.</summary>
        public bool CollapseGroupsWhenLoading { get; set; }

        public bool HideGroupBox
        {
            get { return m_bHideGroupBox; }
            set
            {
                m_bHideGroupBox = value;
                UpdateGroupBox();
            }
        }

        /// <summary>The grid shows the group box only while the rows are grouped.</summary>
        public bool ManageGroupBox
        {
            get { return m_bManageGroupBox; }
            set
            {
                m_bManageGroupBox = value;
                UpdateGroupBox();
            }
        }

        /// <summary>Asked once for each row: its style is the row's cells', its image shows in the row header.</summary>
        public IGroupGridCellFormatter RowFormatter { get; set; }

        /// <summary>The images the formatters' image indexes name.</summary>
        public ImageList ImageList { get; set; }

        /// <summary>The grid's own buttons for its caller's tool bar: expand and collapse the groups, reset the sort.</summary>
        public List<ToolStripItem> ToolBarButtons { get; private set; }

        /// <summary>The rows (not group rows) whose check box is checked.</summary>
        public IEnumerable<iGRow> CheckedRows
        {
            get
            {
                for (int i = 0; i < m_oShown.Count; i++)
                {
                    if (m_oShown[i] != null && m_oShown[i].Checked)
                        yield return Rows[i];
                }
            }
        }

        private int CheckColumnIndex
        {
            get { return Columns.Count; }
        }
        #endregion

        #region Rows
        /// <summary>Adds a row of the cells (one for each column, in order); the tag is the row's Tag and
        /// its key as text, and the RowIndex its formatters see where it is a number.</summary>
        public void AddRow(GroupGridCellInfo[] cells, object tag)
        {
            Row row = new Row(cells, tag);
            m_oRows.Add(row);
            if (ColumnsShown())
                ShowRow(row, m_bGrouped ? GroupColumns().Count : 0);
            else
                Render();
        }

        /// <summary>Sorts the rows and puts them under their groups' rows.</summary>
        public new void Group()
        {
            m_bGrouped = true;
            Render();
            if (m_bLoading && CollapseGroupsWhenLoading)
                SetAllExpanded(false);
        }

        /// <summary>Removes the rows and the columns; SaveGroupSort keeps the sort the user chose for the next columns of the same keys.</summary>
        public void Clear(bool SaveGroupSort)
        {
            m_oRows.Clear();
            m_oShown.Clear();
            Rows.Clear();
            Cols.Clear();
            Columns.Clear();
            m_bGrouped = false;
            if (!SaveGroupSort)
            {
                m_oUserSort = null;
                IsSorted = false;
            }
            UpdateGroupBox();
        }

        public void BeginLoading()
        {
            BeginLoading("Loading...");
        }

        /// <summary>Shows the message in the group box and the wait cursor until EndLoading.</summary>
        public void BeginLoading(string message)
        {
            m_bLoading = true;
            Cursor = Cursors.WaitCursor;
            m_oGroupBox.Text = message;
            m_oGroupBox.Visible = true;
        }

        public void EndLoading()
        {
            m_bLoading = false;
            Cursor = Cursors.Default;
            UpdateGroupBox();
        }

        public void CheckAll()
        {
            SetAllChecked(true);
        }

        public void UncheckAll()
        {
            SetAllChecked(false);
        }

        public void ClearSelection()
        {
            PerformAction(iGActions.SelectCellsUnselectAll);
        }

        public void SelectAll()
        {
            PerformAction(iGActions.SelectRowsSelectAll);
        }

        /// <summary>Selects count rows from the index on, and no others.</summary>
        public void SelectRange(int index, int count)
        {
            ClearSelection();
            for (int i = Math.Max(index, 0); i < index + count && i < Rows.Count; i++)
                Rows[i].Selected = true;
        }

        /// <summary>Back to the columns' own sort.</summary>
        public void ResetSort()
        {
            m_oUserSort = null;
            if (m_oRows.Count > 0)
                Render();
        }

        /// <summary>The sort columns (group columns aside) and their orders, e.g. "Due Date (Descending), Quote # (Ascending)".</summary>
        public string GetSortDescription()
        {
            return string.Join(", ", SortKeys(false).Select(key => Columns[key.Index].Name + " (" + key.Order + ")"));
        }
        #endregion

        #region Showing the rows
        private bool ColumnsShown()
        {
            return m_oView.Columns.Count == Columns.Count + (CheckBoxBehavior == null ? 0 : 1);
        }

        private void ShowColumns()
        {
            Cols.Clear();
            foreach (GroupGridColumn column in Columns)
            {
                DataGridViewColumn viewColumn = m_oView.Columns[Cols.Add(column.Key, column.Name).Index];
                viewColumn.ReadOnly = true;
                viewColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
                if (column.Width > 0)
                    viewColumn.Width = column.Width;
            }
            if (CheckBoxBehavior != null)
            {
                DataGridViewCheckBoxColumn check = new DataGridViewCheckBoxColumn { Name = CheckColumnKey, HeaderText = string.Empty, Width = 24, SortMode = DataGridViewColumnSortMode.NotSortable };
                m_oView.Columns.Add(check);
                check.DisplayIndex = 0;
            }
        }

        /// <summary>Shows all the rows again: sorted, and under their groups where grouped.</summary>
        private void Render()
        {
            BeginUpdate();
            try
            {
                Rows.Clear();
                m_oShown.Clear();
                if (!ColumnsShown())
                    ShowColumns();
                RowHeader.Visible = RowFormatter != null && ImageList != null;
                List<SortKey> keys = SortKeys(true);
                IsSorted |= keys.Count > 0;
                IOrderedEnumerable<Row> sorted = m_oRows.OrderBy(row => 0);
                foreach (SortKey key in keys)
                {
                    int index = key.Index;
                    sorted = key.Order == iGSortOrder.Descending
                        ? sorted.ThenByDescending(row => row.Cells[index].Value, ValueComparer(Columns[index]))
                        : sorted.ThenBy(row => row.Cells[index].Value, ValueComparer(Columns[index]));
                }
                ShowRows(sorted.ToList(), m_bGrouped ? GroupColumns() : new List<int>(), 0);
                for (int c = 0; c < Columns.Count; c++)
                {
                    SortKey key = keys.FirstOrDefault(k => k.Index == c);
                    m_oView.Columns[c].HeaderCell.SortGlyphDirection = key == null ? SortOrder.None : key.Order == iGSortOrder.Descending ? SortOrder.Descending : SortOrder.Ascending;
                }
            }
            finally
            {
                EndUpdate();
            }
            UpdateGroupBox();
        }

        /// <summary>The rows of each value of the level's group column (they stand together, sorted) under a group row.</summary>
        private void ShowRows(List<Row> rows, List<int> groupColumns, int level)
        {
            if (level == groupColumns.Count)
            {
                foreach (Row row in rows)
                    ShowRow(row, level);
                return;
            }
            int col = groupColumns[level];
            IComparer<object> comparer = ValueComparer(Columns[col]);
            for (int start = 0, end; start < rows.Count; start = end)
            {
                for (end = start + 1; end < rows.Count && comparer.Compare(rows[start].Cells[col].Value, rows[end].Cells[col].Value) == 0; end++)
                {
                }
                List<Row> group = rows.GetRange(start, end - start);
                ShowGroupRow(group, col, level);
                ShowRows(group, groupColumns, level + 1);
            }
        }

        private void ShowRow(Row row, int level)
        {
            iGRow gridRow = Rows.Add();
            gridRow.Key = Convert.ToString(row.Tag, CultureInfo.CurrentCulture);
            gridRow.Tag = row.Tag;
            gridRow.Level = level;
            m_oShown.Add(row);
            int rowIndex = row.Tag is int ? (int)row.Tag : -1;
            GroupGridCellFormat rowFormat = FormatRow(rowIndex);
            row.Image = rowFormat.CurrentValue.ImageIndex;
            for (int c = 0; c < Columns.Count; c++)
                ShowCell(gridRow.Index, c, rowIndex, row.Cells[c].Value, rowFormat.CurrentStyle);
            if (CheckBoxBehavior != null)
                Cells[gridRow.Index, CheckColumnIndex].Value = row.Checked;
        }

        /// <summary>A group row: in the group column the value and the count of rows, in the others their totals (none where the group column hides them).</summary>
        private void ShowGroupRow(List<Row> group, int col, int level)
        {
            iGRow gridRow = Rows.Add();
            gridRow.Level = level;
            m_oShown.Add(null);
            int index = gridRow.Index;
            GroupGridCellFormat rowFormat = FormatRow(-1);
            for (int c = 0; c < Columns.Count; c++)
            {
                object value = null;
                if (c == col)
                    value = group[0].Cells[c].Value;
                else if (!Columns[col].HideSummary && Columns[c].AggregateAction != AggregateAction.None)
                    value = Aggregate.Of(Columns[c].AggregateAction, group.Select(row => row.Cells[c].Value), ValueComparer(Columns[c]));
                ShowCell(index, c, -1, value, rowFormat.CurrentStyle);
            }
            DataGridViewRow viewRow = m_oView.Rows[index];
            viewRow.Cells[col].Value = viewRow.Cells[col].Value + " (" + group.Count + ")";
            viewRow.DefaultCellStyle.Font = new Font(m_oView.Font, FontStyle.Bold);
            if (rowFormat.CurrentStyle.BackgroundColor.IsEmpty)
                viewRow.DefaultCellStyle.BackColor = SystemColors.ControlLight;
            if (CheckBoxBehavior != null && CheckBoxBehavior.CheckGroupRows)
                Cells[index, CheckColumnIndex].Value = group.All(row => row.Checked);
            else if (CheckBoxBehavior != null)
            {
                viewRow.Cells[CheckColumnIndex] = new DataGridViewTextBoxCell();
                viewRow.Cells[CheckColumnIndex].ReadOnly = true;
            }
        }

        /// <summary>The row formatter's style and image for the row.</summary>
        private GroupGridCellFormat FormatRow(int rowIndex)
        {
            GroupGridCellFormat format = new GroupGridCellFormat(rowIndex, new GroupGridCellInfo(null, null), new GroupGridCellStyle());
            if (RowFormatter != null)
                format = RowFormatter.FormatValue(RowFormatter.FormatAppearance(format));
            return format;
        }

        /// <summary>The cell's value, style and image through the column's formatter (an empty cell has no value to format).</summary>
        private void ShowCell(int rowIndex, int colIndex, int formatRowIndex, object value, GroupGridCellStyle rowStyle)
        {
            GroupGridColumn column = Columns[colIndex];
            GroupGridCellFormat format = new GroupGridCellFormat(formatRowIndex, new GroupGridCellInfo(value, column), rowStyle.Clone());
            IGroupGridCellFormatter formatter = column.CellFormatProvider;
            if (formatter != null)
            {
                format = formatter.FormatAppearance(format);
                if (format.CurrentValue.Value != null)
                    format = formatter.FormatValue(format);
            }
            int image = ImageList == null || column.ImageDisplayStyle == CellImageDisplayStyle.None ? -1 : format.CurrentValue.ImageIndex;
            DataGridViewCell cell = m_oView.Rows[rowIndex].Cells[colIndex];
            cell.Value = image >= 0 && column.ImageDisplayStyle == CellImageDisplayStyle.IMAGE ? string.Empty : Convert.ToString(format.CurrentValue.Value, CultureInfo.CurrentCulture);
            Cells[rowIndex, colIndex].ImageIndex = image;
            GroupGridCellStyle style = format.CurrentStyle;
            if (!style.ForegroundColor.IsEmpty)
                cell.Style.ForeColor = style.ForegroundColor;
            if (!style.BackgroundColor.IsEmpty)
                cell.Style.BackColor = style.BackgroundColor;
            cell.Style.Alignment = (DataGridViewContentAlignment)Enum.Parse(typeof(DataGridViewContentAlignment), style.TextAlign.ToString());
            if (image >= 0)
                cell.Style.Padding = new Padding(ImageSize(column).Width + 2, 0, 0, 0);
        }

        private Size ImageSize(GroupGridColumn column)
        {
            return column.ImageDisplayStyle == CellImageDisplayStyle.SmallImage ? new Size(16, 16) : ImageList.ImageSize;
        }

        private void UpdateGroupBox()
        {
            if (m_bLoading)
                return;
            List<string> groups = Columns.Where(column => column.IsGroup).Select(column => column.Name).ToList();
            bool grouped = m_bGrouped && groups.Count > 0;
            m_oGroupBox.Text = grouped ? "Grouped by: " + string.Join(", ", groups) : "Not grouped";
            m_oGroupBox.Visible = !m_bHideGroupBox && (!m_bManageGroupBox || grouped);
        }
        #endregion

        #region Sorting
        private List<int> GroupColumns()
        {
            return Enumerable.Range(0, Columns.Count).Where(c => Columns[c].IsGroup).ToList();
        }

        /// <summary>The group columns first (where grouped and asked for), then the user's sort columns, else the columns' own by their SortIndex.</summary>
        private List<SortKey> SortKeys(bool withGroups)
        {
            List<SortKey> groups = m_bGrouped ? GroupColumns().Select(c => new SortKey(c, Columns[c].SortOrder)).ToList() : new List<SortKey>();
            IEnumerable<SortKey> sorts = m_oUserSort != null
                ? m_oUserSort.Select(sort => new SortKey(Columns.FindIndex(column => column.Key == sort.Key), sort.Value)).Where(key => key.Index >= 0)
                : Enumerable.Range(0, Columns.Count).Where(c => Columns[c].SortIndex >= 0).OrderBy(c => Columns[c].SortIndex).Select(c => new SortKey(c, Columns[c].SortOrder));
            List<SortKey> keys = sorts.Where(key => !groups.Any(group => group.Index == key.Index)).ToList();
            return withGroups ? groups.Concat(keys).ToList() : keys;
        }

        /// <summary>The column's comparer (else values of one type by their own order, others by their text); an empty value first.</summary>
        private static IComparer<object> ValueComparer(GroupGridColumn column)
        {
            IComparer comparer = column.SortComparer;
            return Comparer<object>.Create((a, b) =>
            {
                if (a == null || b == null)
                    return (a == null ? 0 : 1) - (b == null ? 0 : 1);
                if (comparer != null)
                    return comparer.Compare(a, b);
                if (a.GetType() == b.GetType() && a is IComparable)
                    return ((IComparable)a).CompareTo(b);
                return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase);
            });
        }

        /// <summary>A header click sorts by the column, ascending, or descending where it already sorted so.</summary>
        private void OnColHdrClick(object sender, iGColHdrClickEventArgs e)
        {
            if (e.ColIndex < 0 || e.ColIndex >= Columns.Count)
                return;
            string key = Columns[e.ColIndex].Key;
            bool descending = m_oUserSort != null && m_oUserSort.Count == 1 && m_oUserSort[0].Key == key && m_oUserSort[0].Value == iGSortOrder.Ascending;
            m_oUserSort = new List<KeyValuePair<string, iGSortOrder>> { new KeyValuePair<string, iGSortOrder>(key, descending ? iGSortOrder.Descending : iGSortOrder.Ascending) };
            Render();
        }
        #endregion

        #region Check boxes, groups shown or hidden, images
        private void SetAllChecked(bool value)
        {
            foreach (Row row in m_oRows)
                row.Checked = value;
            if (CheckBoxBehavior == null)
                return;
            for (int i = 0; i < m_oShown.Count; i++)
            {
                if (m_oShown[i] != null || CheckBoxBehavior.CheckGroupRows)
                    Cells[i, CheckColumnIndex].Value = value;
            }
        }

        /// <summary>A row's box checks the row; a group row's box, its group's rows.</summary>
        private void OnAfterCommitEdit(object sender, iGAfterCommitEditEventArgs e)
        {
            if (CheckBoxBehavior == null || e.ColIndex != CheckColumnIndex || e.RowIndex >= m_oShown.Count)
                return;
            bool value = true.Equals(Cells[e.RowIndex, e.ColIndex].Value);
            if (m_oShown[e.RowIndex] != null)
            {
                m_oShown[e.RowIndex].Checked = value;
                return;
            }
            for (int i = e.RowIndex + 1; i < Rows.Count && Rows[i].Level > Rows[e.RowIndex].Level; i++)
            {
                if (m_oShown[i] != null)
                    m_oShown[i].Checked = value;
                Cells[i, CheckColumnIndex].Value = value;
            }
        }

        private void OnViewCellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.RowIndex < m_oShown.Count && m_oShown[e.RowIndex] == null)
                SetExpanded(e.RowIndex, !Rows[e.RowIndex].Expanded);
        }

        /// <summary>Shows or hides a group row's rows (a group inside that is collapsed keeps its rows hidden).</summary>
        private void SetExpanded(int index, bool expanded)
        {
            Rows[index].Expanded = expanded;
            for (int i = index + 1; expanded && i < Rows.Count && Rows[i].Level > Rows[index].Level; i++)
            {
                if (m_oShown[i] == null && !Rows[i].Expanded)
                    Rows[i].Expanded = false;
            }
        }

        private void SetAllExpanded(bool expanded)
        {
            for (int i = m_oShown.Count - 1; i >= 0; i--)
            {
                if (m_oShown[i] == null)
                    Rows[i].Expanded = expanded;
            }
        }

        private void OnViewCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (ImageList == null || e.RowIndex < 0 || e.ColumnIndex < 0 || e.ColumnIndex >= Columns.Count)
                return;
            int image = Cells[e.RowIndex, e.ColumnIndex].ImageIndex;
            if (image < 0 || image >= ImageList.Images.Count)
                return;
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All);
            Size size = ImageSize(Columns[e.ColumnIndex]);
            e.Graphics.DrawImage(ImageList.Images[image], new Rectangle(e.CellBounds.X + 1, e.CellBounds.Y + (e.CellBounds.Height - size.Height) / 2, size.Width, size.Height));
            e.Handled = true;
        }

        /// <summary>The row formatter's image in the row header.</summary>
        private void OnViewRowPostPaint(object sender, DataGridViewRowPostPaintEventArgs e)
        {
            Row row = e.RowIndex < m_oShown.Count ? m_oShown[e.RowIndex] : null;
            if (!m_oView.RowHeadersVisible || ImageList == null || row == null || row.Image < 0 || row.Image >= ImageList.Images.Count)
                return;
            e.Graphics.DrawImage(ImageList.Images[row.Image], new Rectangle(e.RowBounds.X + (m_oView.RowHeadersWidth - 16) / 2, e.RowBounds.Y + (e.RowBounds.Height - 16) / 2, 16, 16));
        }
        #endregion

        private class Row
        {
            public Row(GroupGridCellInfo[] cells, object tag)
            {
                Cells = cells;
                Tag = tag;
                Image = -1;
            }

            public GroupGridCellInfo[] Cells { get; private set; }

            public object Tag { get; private set; }

            public bool Checked { get; set; }

            /// <summary>The row formatter's image.</summary>
            public int Image { get; set; }
        }

        private class SortKey
        {
            public SortKey(int index, iGSortOrder order)
            {
                Index = index;
                Order = order;
            }

            public int Index { get; private set; }

            public iGSortOrder Order { get; private set; }
        }
    }
}
