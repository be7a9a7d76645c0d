using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// The editing, selection and key handling that the lookup and attribute grids share (written
    /// from the lookup screens' and the editor's calls).
    /// </summary>
    public static class DataGridViewHelper
    {
        /// <summary>
        /// Ends a cell edit in progress, first undoing it when cancelEdit is set. Returns whether
        /// the grid is out of edit mode.
        /// </summary>
        public static bool CheckGridEditState(DataGridView grid, bool cancelEdit)
        {
            if (!grid.IsCurrentCellInEditMode)
                return true;
            if (cancelEdit && grid.IsCurrentCellDirty)
                grid.CancelEdit();
            return grid.EndEdit();
        }

        /// <summary>
        /// Removes each row that holds a selected cell (the new row stays); a bound row is deleted
        /// through its DataRowView, as Mono's grid leaves a bound row removed from it in place.
        /// </summary>
        public static void RemoveSelectedRows(DataGridView grid)
        {
            foreach (DataGridViewRow row in grid.SelectedCells.Cast<DataGridViewCell>()
                .Select(cell => cell.OwningRow).Distinct().Where(row => !row.IsNewRow).ToList())
            {
                if (row.DataBoundItem is DataRowView)
                    ((DataRowView)row.DataBoundItem).Delete();
                else
                    grid.Rows.Remove(row);
            }
        }

        /// <summary>
        /// Inserts an empty row before the current row, or adds one at the end when there is
        /// none, and makes it current; returns the inserted row's index.
        /// </summary>
        public static int InsertRow(DataGridView grid)
        {
            int index = grid.CurrentCell != null ? grid.CurrentCell.RowIndex
                : (grid.NewRowIndex >= 0 ? grid.NewRowIndex : grid.Rows.Count);
            InsertRowAt(grid, index);
            if (grid.Columns.Count > 0)
                grid.CurrentCell = grid[grid.CurrentCell != null ? grid.CurrentCell.ColumnIndex : 0, index];
            return index;
        }

        /// <summary>
        /// Inserts an empty row at the index: a grid bound to a table takes no rows of its own,
        /// so there the row goes into the table before the bound row at the index, or at its end.
        /// </summary>
        internal static void InsertRowAt(DataGridView grid, int index)
        {
            var view = ListBindingHelper.GetList(grid.DataSource, grid.DataMember) as DataView;
            if (view == null)
            {
                grid.Rows.Insert(index, 1);
                return;
            }
            var bound = index < grid.Rows.Count ? grid.Rows[index].DataBoundItem as DataRowView : null;
            view.Table.Rows.InsertAt(view.Table.NewRow(), bound != null && !bound.IsNew ? view.Table.Rows.IndexOf(bound.Row) : view.Table.Rows.Count);
        }

        /// <summary>
        /// A value the cell's type refuses (a number column's text) is kept in the editor, and
        /// the cell shows why.
        /// </summary>
        public static void HandleNumericDataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            var grid = (DataGridView)sender;
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                grid[e.ColumnIndex, e.RowIndex].ErrorText = e.Exception != null ? e.Exception.Message : string.Empty;
            e.ThrowException = false;
            e.Cancel = true;
        }

        /// <summary>
        /// Delete on an editable grid clears its selected cells but the read-only ones; with
        /// deleteRows, whole selected rows are removed instead. The other flags are taken as the
        /// editor's screens hand them in; these grids' callers pass them without a use here.
        /// </summary>
        public static void HandleDeleteKeyDown(object sender, KeyEventArgs e, bool deleteRows = false, bool flag2 = false, bool flag3 = false)
        {
            var grid = sender as DataGridView;
            if (grid == null || e.KeyCode != Keys.Delete || grid.ReadOnly || grid.IsCurrentCellInEditMode)
                return;

            if (deleteRows && grid.SelectedRows.Count > 0)
            {
                RemoveSelectedRows(grid);
            }
            else
            {
                foreach (DataGridViewCell cell in grid.SelectedCells)
                {
                    if (!cell.ReadOnly)
                        cell.Value = null;
                }
            }
            e.Handled = true;
        }

        /// <summary>
        /// Whether the cell being edited has an editing control with its own context menu, which
        /// then shows instead of the grid's.
        /// </summary>
        public static bool WillEditControlShowContextMenu(DataGridView grid)
        {
            Control editor = grid.EditingControl;
            return grid.IsCurrentCellInEditMode && editor != null
                && (editor.ContextMenu != null || editor.ContextMenuStrip != null);
        }

        /// <summary>
        /// A click on a column header selects the column when allowColumnSelect is set; a click
        /// elsewhere goes back to cell and row header selection.
        /// </summary>
        public static void SetSelectionModeOnMouseDown(DataGridView grid, MouseEventArgs e, bool allowColumnSelect)
        {
            DataGridView.HitTestInfo hit = grid.HitTest(e.X, e.Y);
            DataGridViewSelectionMode mode = allowColumnSelect && hit.Type == DataGridViewHitTestType.ColumnHeader
                ? DataGridViewSelectionMode.ColumnHeaderSelect : DataGridViewSelectionMode.RowHeaderSelect;
            if (grid.SelectionMode != mode)
            {
                if (mode == DataGridViewSelectionMode.ColumnHeaderSelect)
                {
                    foreach (DataGridViewColumn column in grid.Columns)
                    {
                        if (column.SortMode == DataGridViewColumnSortMode.Automatic)
                            column.SortMode = DataGridViewColumnSortMode.Programmatic;
                    }
                }
                grid.SelectionMode = mode;
                if (mode == DataGridViewSelectionMode.ColumnHeaderSelect && hit.ColumnIndex >= 0)
                    grid.Columns[hit.ColumnIndex].Selected = true;
            }
        }

        /// <summary>
        /// When the current cell moves out of the selected column (by the keyboard), the grid goes
        /// back to cell and row header selection.
        /// </summary>
        public static void SetSelectionModeOnCurrentCellChanged(DataGridView grid)
        {
            if (grid.SelectionMode == DataGridViewSelectionMode.ColumnHeaderSelect && grid.CurrentCell != null
                && !grid.Columns[grid.CurrentCell.ColumnIndex].Selected)
            {
                grid.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
            }
        }
    }
}
