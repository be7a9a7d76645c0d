using System;
using System.Linq;
using System.Windows.Forms;

namespace TormeVex
{
    /// <summary>
    /// Copies a DataGridView's selected cells to the clipboard as tab-separated lines and pastes
    /// such text back from the current cell (written from the lookup screens' and the editor's
    /// calls; in no project).
    /// </summary>
    public class DataGridViewCopyPasteManager
    {
        /// <summary>
        /// The drop-down column whose cells take a pasted value that is not among their items.
        /// In the other drop-down columns such a value is not pasted.
        /// </summary>
        public string ColumnNameWithUnlimitedDropdown { get; set; }

        /// <summary>
        /// Copies the selected cells without header text, which the paste would take for a value;
        /// with nothing selected the clipboard is left as it is.
        /// </summary>
        public static void CopySelectedToClipboard(DataGridView grid)
        {
            grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            DataObject data = grid.GetClipboardContent();
            SetShownCellsText(grid, data);
            if (data != null)
                Clipboard.SetDataObject(data);
        }

        /// <summary>
        /// Sets the grid's clipboard content's text (where there is content) to the selected block's shown cells, a line
        /// a row and a tab a column (unselected cells empty), as Windows' GetClipboardContent gives it; Mono's copies the
        /// hidden columns' cells too, which a paste that maps the text onto the shown columns puts into the wrong ones.
        /// Left as it is with no shown cell selected.
        /// </summary>
        public static void SetShownCellsText(DataGridView grid, DataObject data)
        {
            var cells = grid.SelectedCells.Cast<DataGridViewCell>().Where(c => c.OwningColumn.Visible).ToList();
            if (data == null || cells.Count == 0)
                return;
            int first = cells.Min(c => c.OwningColumn.DisplayIndex), last = cells.Max(c => c.OwningColumn.DisplayIndex), top = cells.Min(c => c.RowIndex);
            var columns = grid.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible && c.DisplayIndex >= first && c.DisplayIndex <= last).OrderBy(c => c.DisplayIndex).ToList();
            string text = string.Join("\r\n", Enumerable.Range(top, cells.Max(c => c.RowIndex) - top + 1).Where(r => grid.Rows[r].Visible)
                .Select(r => string.Join("\t", columns.Select(c => grid[c.Index, r].Selected ? Convert.ToString(grid[c.Index, r].FormattedValue) : ""))));
            data.SetData(DataFormats.Text, text);
            data.SetData(DataFormats.UnicodeText, text);
        }

        /// <summary>
        /// Pastes the clipboard's lines from the current cell, a line a row and a tab a shown column
        /// (as the copy leaves hidden columns out): inserted as new rows before the current row, or
        /// over the rows from it, rows added as needed. Read-only cells and columns past the last are skipped.
        /// </summary>
        public void PasteClipboard(DataGridView grid, bool insertRows)
        {
            string text = Clipboard.GetText();
            if (string.IsNullOrEmpty(text) || grid.Columns.Count == 0)
                return;

            string[] lines = text.TrimEnd('\r', '\n').Split(new[] { "\r\n", "\n" }, StringSplitOptions.None);
            DataGridViewCell start = grid.CurrentCell ?? grid[0, 0 < grid.Rows.Count ? 0 : grid.Rows.Add()];
            int rowIndex = start.RowIndex;
            DataGridViewColumn[] columns = grid.Columns.Cast<DataGridViewColumn>()
                .Where(c => c.Visible && c.DisplayIndex >= start.OwningColumn.DisplayIndex).OrderBy(c => c.DisplayIndex).ToArray();
            foreach (string line in lines)
            {
                if (insertRows || rowIndex >= grid.Rows.Count || grid.Rows[rowIndex].IsNewRow)
                    DataGridViewHelper.InsertRowAt(grid, Math.Min(rowIndex, grid.NewRowIndex < 0 ? grid.Rows.Count : grid.NewRowIndex));

                string[] values = line.Split('\t');
                for (int i = 0; i < values.Length && i < columns.Length; i++)
                {
                    DataGridViewCell cell = grid[columns[i].Index, rowIndex];
                    if (cell.ReadOnly)
                        continue;

                    var comboCell = cell as DataGridViewComboBoxCell;
                    if (comboCell != null && !comboCell.Items.Cast<object>().Any(item => Equals(item, values[i])))
                    {
                        if (grid.Columns[cell.ColumnIndex].Name != this.ColumnNameWithUnlimitedDropdown)
                            continue;
                        comboCell.Items.Add(values[i]);
                    }
                    cell.Value = values[i];
                }
                rowIndex++;
            }
        }
    }
}
