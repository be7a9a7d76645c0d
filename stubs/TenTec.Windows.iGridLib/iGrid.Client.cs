// Members of the iGrid stand-in (see iGrid.cs) that TorraTo's workflow tasks tab calls: sorting the
// rows by the sort object's columns, grouping them under group rows by the group object's
// columns, and the mouse clicks of the grid inside.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        private readonly List<DataGridViewColumn> m_alHiddenByGrouping = new List<DataGridViewColumn>();

        public event iGCustomGroupValueEventHandler CustomGroupValue;

        public event iGAfterAutoGroupRowCreatedEventHandler AfterAutoGroupRowCreated;

        public iGSortObject SortObject { get; } = new iGSortObject();

        public iGGroupObject GroupObject { get; } = new iGGroupObject();

        /// <summary>The column whose cell shows a group row's text: the first one shown.</summary>
        public iGCol RowTextCol
        {
            get { return iGCol.Of(this, m_oGrid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).First()); }
        }

        /// <summary>Sorts the rows by the sort object's columns, within each group where the rows are
        /// grouped (group rows and what they hide stay); a column of sort type None is skipped,
        /// ByAuxValue ones sort by the cells' aux values.</summary>
        public void Sort()
        {
            OnBeforeContentsSorted();
            List<DataGridViewRow> rows = new List<DataGridViewRow>(), run = new List<DataGridViewRow>();
            foreach (DataGridViewRow row in m_oGrid.Rows.Cast<DataGridViewRow>().Concat(new DataGridViewRow[] { null }))
            {
                if (row != null && !((iGRow)row.Tag).IsGroupRow)
                {
                    run.Add(row);
                    continue;
                }
                rows.AddRange(Sorted(run));
                run.Clear();
                if (row != null)
                    rows.Add(row);
            }
            SetRows(rows);
        }

        private IEnumerable<DataGridViewRow> Sorted(List<DataGridViewRow> rows)
        {
            IOrderedEnumerable<DataGridViewRow> sorted = rows.OrderBy(r => 0);
            for (int i = 0; i < SortObject.Count; i++)
            {
                iGSortItem item = SortObject[i];
                iGCol col = item.ColKey == null ? Cols[item.ColIndex] : Cols[item.ColKey];
                if (col.SortType == iGSortType.None)
                    continue;
                Func<DataGridViewRow, object> key = r => col.SortType == iGSortType.ByAuxValue ? Cells[r.Index, col.Index].AuxValue : r.Cells[col.Index].Value;
                sorted = item.SortOrder == iGSortOrder.Descending ? sorted.ThenByDescending(key, ValueComparer) : sorted.ThenBy(key, ValueComparer);
            }
            return sorted.ToList();
        }

        /// <summary>
        /// Puts a group row (level 0 for the first column, and so on) before the rows of each group
        /// value, groups in ascending order and rows in their order within; a column with custom
        /// grouping takes each row's value from CustomGroupValue. Then raises
        /// AfterAutoGroupRowCreated for each group row.
        /// </summary>
        public void Group()
        {
            List<DataGridViewRow> rows = DataRows();
            SetRows(rows);
            foreach (DataGridViewColumn column in m_alHiddenByGrouping)
                column.Visible = true;
            m_alHiddenByGrouping.Clear();

            int[] colIndexes = GroupObject.Keys.Select(key => m_oGrid.Columns[key].Index).ToArray();
            Dictionary<DataGridViewRow, object[]> values = rows.ToDictionary(r => r, r => colIndexes.Select(c => GroupValue(r.Index, c)).ToArray());
            List<DataGridViewRow> ordered = new List<DataGridViewRow>();
            List<Tuple<DataGridViewRow, DataGridViewRow, int, string>> groupRows = new List<Tuple<DataGridViewRow, DataGridViewRow, int, string>>();
            AddGroups(rows, values, colIndexes, 0, ordered, groupRows);
            SetRows(ordered);

            foreach (int colIndex in colIndexes)
            {
                DataGridViewColumn column = m_oGrid.Columns[colIndex];
                if (!Cols[colIndex].ShowWhenGrouped && column.Visible)
                {
                    column.Visible = false;
                    m_alHiddenByGrouping.Add(column);
                }
            }
            foreach (Tuple<DataGridViewRow, DataGridViewRow, int, string> groupRow in groupRows)
            {
                // Until AfterAutoGroupRowCreated, the text is the column's header and the value.
                groupRow.Item1.Cells[RowTextCol.Index].Value = groupRow.Item4;
                if (AfterAutoGroupRowCreated != null)
                    AfterAutoGroupRowCreated(this, new iGAfterAutoGroupRowCreatedEventArgs(groupRow.Item1.Index, groupRow.Item2.Index, groupRow.Item3));
            }
        }

        private void AddGroups(List<DataGridViewRow> rows, Dictionary<DataGridViewRow, object[]> values, int[] colIndexes, int level, List<DataGridViewRow> ordered, List<Tuple<DataGridViewRow, DataGridViewRow, int, string>> groupRows)
        {
            if (level == colIndexes.Length)
            {
                foreach (DataGridViewRow row in rows)
                    ((iGRow)row.Tag).Level = level;
                ordered.AddRange(rows);
                return;
            }
            foreach (IGrouping<object, DataGridViewRow> group in rows.GroupBy(r => values[r][level], new ValueEquality()).OrderBy(g => g.Key, ValueComparer))
            {
                DataGridViewRow groupRow = (DataGridViewRow)m_oGrid.RowTemplate.Clone();
                groupRow.CreateCells(m_oGrid);
                groupRow.Tag = new iGRow(this, groupRow) { Level = level, IsGroupRow = true };
                ordered.Add(groupRow);
                groupRows.Add(Tuple.Create(groupRow, group.First(), colIndexes[level], m_oGrid.Columns[colIndexes[level]].HeaderText + ":" + group.Key));
                AddGroups(group.ToList(), values, colIndexes, level + 1, ordered, groupRows);
            }
        }

        private object GroupValue(int rowIndex, int colIndex)
        {
            object value = m_oGrid.Rows[rowIndex].Cells[colIndex].Value;
            if (Cols[colIndex].CustomGrouping && CustomGroupValue != null)
            {
                iGCustomGroupValueEventArgs e = new iGCustomGroupValueEventArgs(rowIndex, colIndex, value);
                CustomGroupValue(this, e);
                value = e.Value;
            }
            return value;
        }

        private List<DataGridViewRow> DataRows()
        {
            return m_oGrid.Rows.Cast<DataGridViewRow>().Where(r => !((iGRow)r.Tag).IsGroupRow).ToList();
        }

        private void SetRows(List<DataGridViewRow> rows)
        {
            m_oGrid.Rows.Clear();
            m_oGrid.Rows.AddRange(rows.ToArray());
        }

        /// <summary>Nulls first; values of one type by their own order, numbers of two types as
        /// numbers, anything else by its text.</summary>
        private static readonly IComparer<object> ValueComparer = Comparer<object>.Create((a, b) =>
        {
            if (a == null || b == null)
                return (a == null ? 0 : 1) - (b == null ? 0 : 1);
            if (a.GetType() == b.GetType() && a is IComparable)
                return ((IComparable)a).CompareTo(b);
            if (IsNumber(a) && IsNumber(b))
                return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        });

        private static bool IsNumber(object value)
        {
            return value is int || value is long || value is short || value is decimal || value is double || value is float;
        }

        private class ValueEquality : IEqualityComparer<object>
        {
            public new bool Equals(object a, object b)
            {
                return ValueComparer.Compare(a, b) == 0;
            }

            public int GetHashCode(object value)
            {
                return value == null ? 0 : IsNumber(value) ? Convert.ToDecimal(value).GetHashCode() : value.ToString().GetHashCode();
            }
        }

        /// <summary>The grid inside fills the control: its clicks, keys and mouse releases are the control's.</summary>
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            e.Control.MouseClick += (sender, args) => OnMouseClick(args);
            e.Control.MouseDoubleClick += (sender, args) => OnMouseDoubleClick(args);
            e.Control.MouseUp += (sender, args) => OnMouseUp(args);
            e.Control.KeyDown += (sender, args) => OnKeyDown(args);
        }
    }
}
