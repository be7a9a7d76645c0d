/*
 * Static helpers for iGrid controls: selection queries, tree navigation, visible-order mapping,
 * cell style resolution, column validation, row moving and keyboard handling. Tree navigation
 * treats the rows as a flat list in which each row's Level gives its depth, so children follow
 * their parent until a row of equal or lower Level appears. Style lookups check the cell's own
 * style, then the row's CellStyle, then the column's CellStyle, and the first value that is set
 * wins. IsCellUnlocked builds on those lookups and gates the validation checks and the Delete and
 * Space edits. The key handlers raise the caller's before-commit and after-commit handlers around
 * each value they write, just as an interactive edit would.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
using System.Windows;
using System.Windows.Forms;
using TenTec.Windows.iGridLib;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Stateless; every method works only on the grid, row, column or cell passed in, plus the
    /// shared highlight colours below.
    /// </summary>
    public static class iGridHelper
    {
        /// <summary>
        /// Shared highlight colours; CheckForBlankValues and CheckForMaxLength paint offending
        /// cells with InvalidCellBackColor.
        /// </summary>
        public static readonly Color InvalidCellBackColor = Color.OrangeRed;
        public static readonly Color WarningCellBackColor = Color.Yellow;
        public static readonly Color LockedCellBackColor = Color.LightGray;

        /// <summary>
        /// Gets the selected row number.
        /// </summary>
        public static int GetSelectedRowNumber(iGrid grid)
        {
            // With no whole rows selected, selected cells count as a single row only when they all
            // share one row index. For example, cells in rows 3 and 3 give 3, while cells in rows
            // 3 and 4 give -1.
            if (grid.SelectedRows.Count == 0)
            {
                if (grid.SelectedCells.Count != 0)
                {
                    int rowNum = grid.SelectedCells[0].RowIndex;
                    for (int i = 1; i < grid.SelectedCells.Count; i++)
                    {
                        if (grid.SelectedCells[i].RowIndex != rowNum)
                            return -1;
                    }
                    return rowNum;
                }
            }
            else if (grid.SelectedRows.Count == 1)
            {
                // Exactly one whole row is selected; two or more selected rows fall through to -1.
                return grid.SelectedRows[0].Index;
            }
            // Reached when nothing is selected or the selection covers more than one row.
            return -1;
        }

        /// <summary>
        /// Gets the selected rows.
        /// </summary>
        public static List<int> GetSelectedRowNumbers(iGrid grid)
        {
            List<int> rowNumbers;

            // Whole-row selection takes priority; selected cells are only used when no rows are
            // selected.
            if (grid.SelectedRows.Count == 0)
            {
                // Row indices are collected without duplicates, in the order the cells are
                // enumerated, and are not sorted.
                rowNumbers = new List<int>(grid.SelectedCells.Count);
                foreach (iGCell cell in grid.SelectedCells)
                {
                    if (!rowNumbers.Contains(cell.RowIndex))
                        rowNumbers.Add(cell.RowIndex);
                }
            }
            else
            {
                rowNumbers = new List<int>(grid.SelectedRows.Count);
                foreach (iGRow row in grid.SelectedRows)
                {
                    rowNumbers.Add(row.Index);
                }
            }

            return rowNumbers;
        }

        /// <summary>
        /// Gets the selected rows.
        /// </summary>
        public static List<iGRow> GetSelectedRows(iGrid grid)
        {
            // Converts the row numbers from GetSelectedRowNumbers into row objects, keeping the
            // same order and the same rows-before-cells rule.
            List<int> rowNumbers = GetSelectedRowNumbers(grid);
            List<iGRow> rows = new List<iGRow>(rowNumbers.Count);

            foreach (int rowNum in rowNumbers)
            {
                rows.Add(grid.Rows[rowNum]);
            }

            return rows;
        }

        /// <summary>
        /// Clears the grid selections.
        /// </summary>
        /// <param name="ClearRows">if set to <c>true</c> [clear rows].</param>
        /// <param name="ClearCells">if set to <c>true</c> [clear cells].</param>
        public static void ClearGridSelections(iGrid grid, bool ClearRows, bool ClearCells)
        {
            if (ClearRows)
            {
                grid.PerformAction(iGActions.SelectRowsUnselectAll);
            }
            if (ClearCells)
            {
                // The pending edit is committed before CurCell is cleared, so the text typed into
                // an open editor is applied rather than lost when focus leaves it.
                grid.CommitEditCurCell();
                grid.CurCell = null; //This will make an edit control, which has focus, give up the focus to the grid (and, thus, mimic committing an edit).
                grid.PerformAction(iGActions.SelectCellsUnselectAll);
            }
        }
        
        /// <summary>
        /// Gets the index of the max selected row.
        /// </summary>
        public static int GetMaxSelectedRowIndex(iGrid grid)
        {
            // Starts at -1 so that an empty selection returns -1. As with the other selection
            // queries, selected rows win over selected cells.
            int index = -1;

            if (grid.SelectedRows.Count != 0)
            {
                foreach (iGRow row in grid.SelectedRows)
                {
                    if (row.Index > index)
                        index = row.Index;
                }
            }
            else if (grid.SelectedCells.Count != 0)
            {
                foreach (iGCell cell in grid.SelectedCells)
                {
                    if (cell.RowIndex > index)
                        index = cell.RowIndex;
                }
            }

            return index;
        }

        /// <summary>
        /// Gets the index of the min selected row.
        /// </summary>
        public static int GetMinSelectedRowIndex(iGrid grid)
        {
            // int.MaxValue marks "nothing found" and is turned into -1 below, so both min and max
            // report an empty selection the same way.
            int index = int.MaxValue;

            if (grid.SelectedRows.Count != 0)
            {
                foreach (iGRow row in grid.SelectedRows)
                {
                    if (row.Index < index)
                        index = row.Index;
                }
            }
            else if (grid.SelectedCells.Count != 0)
            {
                foreach (iGCell cell in grid.SelectedCells)
                {
                    if (cell.RowIndex < index)
                        index = cell.RowIndex;
                }
            }

            if (index == int.MaxValue)
                return -1;

            return index;
        }

        /// <summary>
        /// This returns a list of child rows for a specified parent row by index.
        /// Please note that this method will not give you all descendants, but only direct children.
        /// It will also stop as soon as an unmatching row is encountered, so any additional children after the break will be omitted.
        /// </summary>
        public static List<iGRow> GetChildren(iGrid Grid, int ParentRowIndex)
        {
            // A negative parent index means the root: the target level becomes 0 and the scan
            // starts at row 0, returning all top-level rows up to the first row whose Level is
            // below 0.
            int level = (ParentRowIndex < 0) ? -1 : Grid.Rows[ParentRowIndex].Level;

            level += 1;

            List<iGRow> children = new List<iGRow>();
            // Rows deeper than the target level are grandchildren and are skipped, and the first
            // shallower row ends the parent's block. For example, with levels [0,1,2,1,0] and
            // parent 0, the result is rows 1 and 3, and the scan stops at row 4.
            for (int i = ParentRowIndex + 1; i < Grid.Rows.Count; i++)
            {
                iGRow r = Grid.Rows[i];
                if (r.Level == level)
                    children.Add(r);
                else
                    if (r.Level < level)
                        break;
            }

            return children;
        }

        /// <summary>
        /// Returns the rowIndex of the last row that is a child of the given parent row.
        /// WARNING: This assumes that the given row is already a parent of other rows(in other words,
        /// the given rowIndex cannot be greater than Grid.Rows.Count - 1.
        /// </summary>
        public static int GetLastChildRow(iGrid Grid, int ParentRowIndex)
        {
            // Walks forward while rows are deeper than the parent. With levels [0,1,2,0] and
            // parent 0, the walk stops at index 3 and returns 2. A row with no children returns
            // its own index.
            int level = Grid.Rows[ParentRowIndex].Level;

            int lastChildRowIndex = ParentRowIndex + 1;
            while (Grid.Rows.Count > lastChildRowIndex && Grid.Rows[lastChildRowIndex].Level > level)
            {
#pragma warning disable
                lastChildRowIndex += 1;
#pragma warning restore
            }
            return lastChildRowIndex - 1;
        }

        public static int GetParentRow(iGrid Grid, int ChildRowIndex)
        {
            // Root rows (Level 0) have no parent. Otherwise the scan steps back over siblings and
            // their descendants to the first shallower row. With levels [0,1,2,2] and child 3, it
            // skips row 2 and returns row 1.
            int level = Grid.Rows[ChildRowIndex].Level;
            if (level < 1)
                return -1;

            int i = ChildRowIndex - 1;
            while (i >= 0 && Grid.Rows[i].Level >= level)
                i--;
            return i;
        }

        public static int GetPreviousSiblingRow(iGrid Grid, int RowIndex)
        {
            // Skips deeper rows, which are the descendants of earlier siblings. If the first row
            // not deeper than this one has the same Level it is the previous sibling; a shallower
            // row is the parent, so -1 is returned.
            int level = Grid.Rows[RowIndex].Level;
            int i = RowIndex - 1;
            while (i >= 0 && Grid.Rows[i].Level > level)
                i--;

            if (i >= 0 && Grid.Rows[i].Level == level)
                return i;

            return -1;
        }

        public static int GetNextSiblingRow(iGrid Grid, int RowIndex)
        {
            // The mirror of GetPreviousSiblingRow. Deeper rows are this row's own descendants, and
            // reaching a shallower row or the end of the grid gives -1.
            int level = Grid.Rows[RowIndex].Level;
            int i = RowIndex + 1;
            while (i < Grid.Rows.Count && Grid.Rows[i].Level > level)
                i++;

            if (i < Grid.Rows.Count && Grid.Rows[i].Level == level)
                return i;

            return -1;
        }

        public static int GetParentRootRow(iGrid Grid, int RowIndex)
        {
            // Starts at the row itself, so a root row returns its own index.
            int i = RowIndex;
            while (i >= 0 && Grid.Rows[i].Level > 0)
                i--;
            return i; // it will be either -1 or a root row index
        }

        public static int GetNextRootRow(iGrid Grid, int RowIndex)
        {
            // Skips the rest of the current root's subtree. With levels [0,1,1,0] and RowIndex 0,
            // it returns 3; when no later root exists it returns -1.
            int i = RowIndex + 1;
            while (Grid.Rows.Count > i && Grid.Rows[i].Level > 0)
#pragma warning disable
                i++;
#pragma warning restore
            if (Grid.Rows.Count <= i)
                return -1;

            return i;
        }

        /// <summary>
        /// Maps a column's display Order to its position among visible columns only. With orders 0
        /// (hidden), 1 (visible) and 2 (this column), the result is 1. Hidden columns return -1.
        /// </summary>
        public static int GetColumnVisibleOrder(iGCol Col)
        {
            if (!Col.Visible)
                return -1;

            int order = Col.Order;
            int visiblesBefore = 0;

            foreach (iGCol c in Col.Grid.Cols)
            {
                if (c.Order < order)
                {
                    if (c.Visible)
                        visiblesBefore++;
                }
            }

            return visiblesBefore;
        }

        public static iGCol GetColumnFromVisibleOrder(iGrid grid, int VisibleOrder)
        {
            // This is the inverse of GetColumnVisibleOrder. Columns are walked in display order
            // via FromOrder, and null is returned when VisibleOrder exceeds the number of visible
            // columns.
            int count = - 1;//For visible order 0, we want to start from 0.
            for (int i = 0; i < grid.Cols.Count; i++)
            {
                iGCol col = grid.Cols.FromOrder(i);
                if (col.Visible)
                {
                    count++;
                    if (count == VisibleOrder)
                    {
                        return col;
                    }
                    
                }
            }
            return null;
        }

        public static int GetVisibleRowIndex(iGRow Row)
        {
            if (!Row.Visible)
                return -1;

            // Counts the visible rows from 0 up to and including this row, starting at -1 so that
            // the first visible row gets 0.
            int visibleIndex = -1;

            for (int i = 0; i <= Row.Index; i++)
            {
                if (Row.Grid.Rows[i].Visible)
                    visibleIndex += 1;
            }

            return visibleIndex;
        }

        public static iGCell GetUpperLeftSelectedCell(iGrid grid, bool IgnoreInvisibleCols)
        {
            // The lowest row index and the lowest column display order are tracked independently,
            // so for a diagonal selection the returned cell is the selection's top-left corner,
            // which may not itself be selected.
            int lowestRowIndex = int.MaxValue;
            int lowestColIndex = int.MaxValue;
            int lowestColOrder = int.MaxValue;
            foreach (iGCell c in grid.SelectedCells)
            {
                if (IgnoreInvisibleCols && c.Col.Visible == false)
                    continue;

                if (c.RowIndex < lowestRowIndex)
                    lowestRowIndex = c.RowIndex;

                if (c.Col.Order < lowestColOrder)
                {
                    lowestColOrder = c.Col.Order;
                    lowestColIndex = c.ColIndex;

                }
            }

            // The row minimum stays at int.MaxValue only when no qualifying cell was seen, meaning
            // an empty selection or only hidden columns when those are ignored.
            if (lowestRowIndex == int.MaxValue)
                return null;

            return grid.Cells[lowestRowIndex, lowestColIndex];
        }

        /// <summary>
        /// Resolves the drop-down in the order cell style, then row CellStyle, then column
        /// CellStyle. The cell-level setting overrides the row, and the row overrides the column;
        /// null means none is set anywhere.
        /// </summary>
        public static IiGDropDownControl GetCellDropDownControl(iGCell Cell)
        {
            if (Cell.Style != null && Cell.Style.DropDownControl != null)
                return Cell.Style.DropDownControl;

            if (Cell.Row.CellStyle != null && Cell.Row.CellStyle.DropDownControl != null)
                return Cell.Row.CellStyle.DropDownControl;

            if (Cell.Col.CellStyle != null && Cell.Col.CellStyle.DropDownControl != null)
                return Cell.Col.CellStyle.DropDownControl;

            return null;

        }

        /// <summary>
        /// Same cell, row, column precedence; iGCellType.NotSet means no level specifies a type.
        /// </summary>
        public static iGCellType GetCellType(iGCell Cell)
        {
            if (Cell.Style != null && Cell.Style.Type != iGCellType.NotSet)
                return Cell.Style.Type;

            if (Cell.Row.CellStyle != null && Cell.Row.CellStyle.Type != iGCellType.NotSet)
                return Cell.Row.CellStyle.Type;

            if (Cell.Col.CellStyle != null && Cell.Col.CellStyle.Type != iGCellType.NotSet)
                return Cell.Col.CellStyle.Type;

            return iGCellType.NotSet;
        }

        /// <summary>
        /// Same precedence; null means no level declares a value type. DeleteKeyDown and
        /// SpaceBarKeyDown use this to recognise boolean cells.
        /// </summary>
        public static Type GetCellValueType(iGCell Cell)
        {
            if (Cell.Style != null && Cell.Style.ValueType != null)
                return Cell.Style.ValueType;

            if (Cell.Row.CellStyle != null && Cell.Row.CellStyle.ValueType != null)
                return Cell.Row.CellStyle.ValueType;

            if (Cell.Col.CellStyle != null && Cell.Col.CellStyle.ValueType != null)
                return Cell.Col.CellStyle.ValueType;

            return null;
        }

        public static iGBool GetCellEnabled(iGCell Cell)
        {
            // A disabled grid overrides every style level, so the cell reports False even if its
            // own style says enabled.
            if (Cell.Grid != null && Cell.Grid.Enabled == false)
                return iGBool.False;

            if (Cell.Style != null && Cell.Style.Enabled != iGBool.NotSet)
                return Cell.Style.Enabled;

            if (Cell.Row.CellStyle != null && Cell.Row.CellStyle.Enabled != iGBool.NotSet)
                return Cell.Row.CellStyle.Enabled;

            if (Cell.Col.CellStyle != null && Cell.Col.CellStyle.Enabled != iGBool.NotSet)
                return Cell.Col.CellStyle.Enabled;

            return iGBool.NotSet;
        }

        public static iGBool GetCellReadOnly(iGCell Cell)
        {
            // A read-only grid forces True regardless of the cell, row or column styles.
            if (Cell.Grid != null && Cell.Grid.ReadOnly)
                return iGBool.True;

            if (Cell.Style != null && Cell.Style.ReadOnly != iGBool.NotSet)
                return Cell.Style.ReadOnly;

            if (Cell.Row.CellStyle != null && Cell.Row.CellStyle.ReadOnly != iGBool.NotSet)
                return Cell.Row.CellStyle.ReadOnly;

            if (Cell.Col.CellStyle != null && Cell.Col.CellStyle.ReadOnly != iGBool.NotSet)
                return Cell.Col.CellStyle.ReadOnly;

            return iGBool.NotSet;
        }

        private static iGBool GetCellSelectable(iGCell Cell)
        {
            // Same cell, row, column precedence as the other lookups.
            if (Cell.Style != null && Cell.Style.Selectable != iGBool.NotSet)
                return Cell.Style.Selectable;

            if (Cell.Row.CellStyle != null && Cell.Row.CellStyle.Selectable != iGBool.NotSet)
                return Cell.Row.CellStyle.Selectable;

            if (Cell.Col.CellStyle != null && Cell.Col.CellStyle.Selectable != iGBool.NotSet)
                return Cell.Col.CellStyle.Selectable;

            return iGBool.NotSet;
        }

        public static iGCellTypeFlags GetCellTypeFlags(iGCell cell)
        {
            // The first level whose flags are not NotSet wins outright; flags from different
            // levels are not combined.
            if (cell.Style != null && cell.Style.TypeFlags != iGCellTypeFlags.NotSet)
                return cell.Style.TypeFlags;

            if (cell.Row.CellStyle != null && cell.Row.CellStyle.TypeFlags != iGCellTypeFlags.NotSet)
                return cell.Row.CellStyle.TypeFlags;

            if (cell.Col.CellStyle != null && cell.Col.CellStyle.TypeFlags != iGCellTypeFlags.NotSet)
                return cell.Col.CellStyle.TypeFlags;

            //Default
            return iGCellTypeFlags.NotSet;
        }

        public static bool HasCellTypeFlag(iGCell cell, iGCellTypeFlags flag)
        {
            // True only when every bit in flag is present in the resolved flags, not just any one
            // of them.
            iGCellTypeFlags cellFlags = GetCellTypeFlags(cell);
            return ((cellFlags & flag) == flag);
        }

        public static bool IsCellUnlocked(iGCell Cell)
        {
            // NotSet counts as unlocked: a cell is locked only when it resolves explicitly to
            // disabled or explicitly to read-only.
            if (GetCellEnabled(Cell) == iGBool.False)
                return false;

            if (iGBool.True == GetCellReadOnly(Cell))
                return false;

            return true;
        }

        public static List<iGCol> GetVisibleColumnsInDisplayOrder(iGrid grid)
        {
            // Walks columns by display Order rather than by Index, so the list follows what the
            // user sees after columns are reordered.
            List<iGCol> ret = new List<iGCol>(grid.Cols.Count);

            for (int i = 0; i < grid.Cols.Count; i++)
            {
                iGCol c = grid.Cols.FromOrder(i);
                if (c.Visible == false)
                    continue;

                ret.Add(c);
            }

            return ret;
        }

        /// <summary>
        /// Gets the visible cells in display order, might differ from Logic order.
        /// </summary>
        public static List<iGCell> GetVisibleCellsInDisplayOrder(iGRow Row)
        {
            List<iGCol> visCols = GetVisibleColumnsInDisplayOrder(Row.Grid);

            List<iGCell> ret = new List<iGCell>(visCols.Count);

            foreach (iGCol c in visCols)
            {
                // Cells are looked up by the column's logical Index while the list follows display
                // order, so the two can differ after columns are moved.
                ret.Add(Row.Cells[c.Index]);
            }

            return ret;
        }

        public static void SetCellAuxValueBasedOnValue(iGCell Cell)
        {
            IiGDropDownControl dd = GetCellDropDownControl(Cell);

            if (dd != null)
            {

                // Finds the matching drop-down item by the cell's value first and falls back to
                // matching its displayed text. The AuxValue is left unchanged when neither lookup
                // finds an item.
                object item = dd.GetItemByValue(Cell.Value, false);

                if (item == null)
                    item = dd.GetItemByText(Cell.Text);

                if (item != null)
                {
                    if (dd.GetItemImageIndex(item) == -1)
                    {
                        int imageIndex = Cell.ImageIndex;//This is to make sure that an image index is set for the cell if we cannot find an item's imageIndex.
                    }
                    Cell.AuxValue = item;
                }
            }
        }

        public static void SetCellValue<T>(iGCell cell, T value, Func<T, T, bool> equalityComparison)
        {
            // The value is always written, even when no drop-down item matches it.
            cell.Value = value;

            // Only iGDropDownList controls have their items searched; any other drop-down type
            // yields null from the cast and is skipped.
            iGDropDownList dropdown = GetCellDropDownControl(cell) as iGDropDownList;

            if (dropdown != null)
            {
                foreach (iGDropDownListItem item in dropdown.Items)
                {
                    // Items whose Value is not a T are skipped. The first item that the caller's
                    // comparison accepts supplies both AuxValue and the cell image, and the search
                    // ends there.
                    if (item.Value is T && equalityComparison((T)value, (T)item.Value))
                    {
                        cell.AuxValue = item;
                        cell.ImageIndex = item.ImageIndex;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Highlights unlocked cells with blank values and returns false if any are found, otherwise true
        /// </summary>
        /// <param name="column">The column.</param>
        public static bool CheckForBlankValues(StringBuilder errorBuilder, iGCol column, string colName)
        {
            // Every blank unlocked cell is painted, but the message is appended only once per
            // call, on the first blank cell. Locked cells are not checked at all.
            bool ret = true;
            foreach (iGCell c in column.Cells)
            {
                if (IsCellUnlocked(c))
                {
                    // Null, DBNull and values whose text is empty all count as blank.
                    if (c.Value == null || c.Value == DBNull.Value || c.Value.ToString().Length == 0)
                    {
                        //Set Red high light

                        c.BackColor = InvalidCellBackColor;
                        if (ret == true)
                        {
                            ret = false;
                            // Separates this message from earlier ones already in the builder with
                            // a blank line.
                            if (errorBuilder.Length != 0)
                                errorBuilder.AppendLine();
                            errorBuilder.AppendLine(String.Format(Strings.YouMustEnterAThingValueForAllRows, colName));
                        }
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// This checks cells in the column for max string length
        /// </summary>
        /// <param name="column">The column.</param>
        /// <param name="maxLength">Length of the max.</param>
        public static bool CheckForMaxLength(StringBuilder errorBuilder, iGCol column, int maxLength, string colName)
        {
            // Null values pass this check; only unlocked cells whose text is longer than maxLength
            // are painted, and as with blanks only one message is added per call.
            bool ret = true;
            foreach (iGCell c in column.Cells)
            {
                if (IsCellUnlocked(c))
                {
                    if (c.Value != null && c.Value.ToString().Length > maxLength)
                    {
                        //Set Red high light

                        c.BackColor = InvalidCellBackColor;
                        if (ret == true)
                        {
                            ret = false;
                            if (errorBuilder.Length != 0)
                                errorBuilder.AppendLine();

                            errorBuilder.AppendLine(String.Format(Strings.TheThingValuesMustBeLessThanOrEqualToThingCharactersLong, colName, maxLength.ToString()));
                        }
                    }
                }
            }

            return ret;
        }
        
        public static bool CheckForUniqueText(StringBuilder errorsBuilder, string messageFormat, Color highlightColor, iGCol column, iGCol defaultColumn, bool skipEmptyCells)
        {
            // Keys are compared case-insensitively in the current culture, so "Abc" and " abc "
            // (after trimming) are treated as the same text.
            Dictionary<string, List<int>> nameCells = new Dictionary<string, List<int>>(StringComparer.CurrentCultureIgnoreCase);

            foreach (iGCell c in column.Cells)
            {
                string value = c.Text;
                // A blank cell borrows the text of the same row in defaultColumn, so a row's
                // fallback value also takes part in the uniqueness check.
                if (string.IsNullOrWhiteSpace(value) && defaultColumn != null)
                {
                    value = defaultColumn.Cells[c.RowIndex].Text;
                }
                if (string.IsNullOrWhiteSpace(value))
                {
                    // When blanks are not skipped they all share the empty-string key, so two or
                    // more blank rows are reported as duplicates of each other.
                    if (skipEmptyCells)
                        continue;
                    else
                        value = string.Empty;
                }
                else
                {
                    value = value.Trim();
                }

                List<int> matchingCells;
                if (!nameCells.TryGetValue(value, out matchingCells))
                {
                    matchingCells = new List<int>();
                    nameCells.Add(value, matchingCells);
                }
                matchingCells.Add(c.RowIndex);
            }


            bool foundDuplicateText = false;

            if (nameCells != null)
                foreach (string name in nameCells.Keys)
                {
                    // Each duplicated text adds one message, formatted with the trimmed key, and
                    // every row holding that text is painted with highlightColor. Lock state is
                    // not checked here.
                    if (nameCells[name].Count > 1)
                    {
                        foundDuplicateText = true;

                        errorsBuilder.AppendLine(String.Format(messageFormat, name));

                        foreach (int rowNum in nameCells[name])
                        {
                            column.Cells[rowNum].BackColor = highlightColor;
                        }
                    }
                }

            // True means no duplicates were found.
            return (!foundDuplicateText);
        }

        public static string CreateOrientedHeaderString(string originalString, bool useVerticalTextForColumnHeaders)
        {
            if (useVerticalTextForColumnHeaders)
            {
                // Puts each character on its own line for a vertical header, so "AB" becomes
                // "A\r\nB\r\n", including the trailing line break.
                string vertical = "";
                foreach (var c in originalString)
                {
                    vertical = vertical + c + "\r\n";
                }
                return vertical;
            }
            else return originalString;
        }

        #region grid methods for moving selected rows
        public static bool MoveSelectedRowsDown(iGrid grid)
        {
            grid.CommitEditCurCell();//In case some cell combo box or text editor has focus
            List<int> rowNums = GetSelectedRowNumbers(grid);

            if (rowNums.Count == 0)
            {
                return false;
            }

            // Rows are processed bottom-up so that moving a lower row does not shift the indices
            // of the selected rows above it that are still waiting to move.
            rowNums.Sort(delegate(int x, int y) { return y.CompareTo(x); });

            foreach (int rowNum in rowNums)
            {
                int newRowNumber = rowNum + 1;//We want to set initial new row number to just one after the current number which means it is the next index + 1.

                // Hidden rows are stepped over, so the row moves past the next visible row rather
                // than only swapping with a hidden one.
                while (newRowNumber < grid.Rows.Count && grid.Rows[newRowNumber].Visible == false)
                {//We want to keep moving this down until we find a visible row and then we can move this row after it.
            #pragma warning disable
                    newRowNumber += 1;
            #pragma warning restore
                }

                // No visible row lies below this one, so the method stops here. Rows already moved
                // in this loop stay where they were moved.
                if (newRowNumber > grid.Rows.Count - 1)
                {//We need to move this row into a space off the grid, since it is below the last visible row on the grid, but this isn't possible so we cannot move this row.
                    return false;
                }

                grid.Rows[rowNum].Move(newRowNumber + 1);//We increment newrowNumber by 1 because now we want to move it after the last row we found.

                // After the descending sort rowNums[0] is the lowest selected row, and the grid
                // scrolls to keep its destination in view.
                if (rowNum == rowNums[0])
                {
                    grid.Rows[newRowNumber].EnsureVisible();
                }
            }

            return true;
        }

        public static bool MoveSelectedRowsUp(iGrid grid)
        {
            grid.CommitEditCurCell();//In case some cell combo box or text editor has focus
            List<int> rowNums = GetSelectedRowNumbers(grid);

            if (rowNums.Count == 0)
            {
                return false;
            }

            // Rows are processed top-down, the mirror of moving down, so earlier moves do not
            // disturb the indices of the rows still to move.
            rowNums.Sort(delegate(int x, int y) { return x.CompareTo(y); });

            foreach (int rowNum in rowNums)
            {
                int newRowNumber = rowNum - 1;//We want to set initial new row number to just one before the current number.

                while (newRowNumber >= 0 && grid.Rows[newRowNumber].Visible == false )
                {//We want to keep moving this up until we find a visible row and then we can move this row before it.
            #pragma warning disable
                    newRowNumber -= 1;
            #pragma warning restore
                }

                // No visible row lies above this one; as when moving down, rows already moved in
                // this loop keep their new place.
                if (newRowNumber < 0)
                {//We need to move this row into a space off the grid, since it is above the first visible row on the grid, but this isn't possible so we cannot move this row.
                    return false;
                }

                grid.Rows[rowNum].Move(newRowNumber);

                // After the ascending sort rowNums[0] is the topmost selected row, and its
                // destination is scrolled into view.
                if (rowNum == rowNums[0])
                {
                    grid.Rows[newRowNumber].EnsureVisible();
                }
            }

            return true;
        }
        #endregion

        public static bool CancelIfNoChange(iGrid grid, iGBeforeCommitEditEventArgs e)
        {
            bool noChange = false;

            // Intended for use from a before-commit handler. It compares the grid's current value
            // with the proposed one and cancels the commit when they are the same.
            object oldValue = grid.Cells[e.RowIndex, e.ColIndex].Value;
            // This is reference equality on objects, so it catches null against null. Boxed values
            // such as two separate 5s fail it and fall to the text comparison below, where "5"
            // equals "5".
            if (e.NewValue == oldValue)
            {
                noChange = true;
            }
            else if (e.NewValue != null && oldValue != null)
            {
                noChange = e.NewValue.ToString().Equals(oldValue.ToString());
            }


            if (noChange)
            {
                // Cancelling stops the grid from committing the edit; the return value tells the
                // caller that it happened.
                e.Result = iGEditResult.Cancel;
                return true;
            }

            return false;
        }

        public static void DeleteKeyDown(iGrid grid, iGBeforeCommitEditEventHandler beforeCellValueEdited, iGAfterCommitEditEventHandler afterCellValueEdited)
        {
            foreach (iGCell c in grid.SelectedCells)
            {
                // Only non-empty, unlocked cells in visible rows are cleared, so locked, hidden or
                // already empty cells never raise edit events.
                if (c.Value != null && IsCellUnlocked(c) && c.Row.Visible)
                {
                    object newVal = null;

                    // Boolean cells are cleared to false instead of null.
                    if (GetCellValueType(c) == typeof(bool))
                    {
                        newVal = false;
                    }

                    // Builds the same event arguments the grid would pass for a typed edit, so the
                    // caller's before-commit handler can inspect NewValue or set Result for a
                    // Delete-key clear.
                    iGBeforeCommitEditEventArgs eArgs = new iGBeforeCommitEditEventArgs(c.RowIndex, c.ColIndex, string.Empty, newVal, -1, null, null);

                    if (beforeCellValueEdited != null)
                        beforeCellValueEdited(grid, eArgs);

                    // The value is written and the after-commit handler is raised only if Result
                    // is still Proceed once the before-commit handler has run.
                    if (eArgs.Result == iGEditResult.Proceed)
                    {
                        c.Value = eArgs.NewValue;

                        if (afterCellValueEdited != null)
                            afterCellValueEdited(grid, new iGAfterCommitEditEventArgs(c.RowIndex, c.ColIndex));
                    }
                }
            }
        }

        public static void SpaceBarKeyDown(iGrid grid, iGBeforeCommitEditEventHandler beforeCellValueEdited, iGAfterCommitEditEventHandler afterCellValueEdited)
        {
            int curCellCol = -1, curCellRow = -1;
            // The current cell is remembered so it can be excluded below; only the other selected
            // cells are toggled here.
            if (grid.CurCell != null)
            {
                curCellCol = grid.CurCell.ColIndex;
                curCellRow = grid.CurCell.RowIndex;
            }

            foreach (iGCell c in grid.SelectedCells)
            {
                // A cell counts as boolean when it is a check cell or declares bool as its value
                // type, and it must also be unlocked.
                if (c.ColIndex != curCellCol || c.RowIndex != curCellRow)
                    if (GetCellType(c) == iGCellType.Check || GetCellValueType(c) == typeof(bool))
                    {
                        if (IsCellUnlocked(c))
                        {
                            // Toggles the value: null or false becomes true, and true becomes
                            // false.
                            bool newVal = (c.Value != null && ((bool)c.Value)) ? false : true;

                            iGBeforeCommitEditEventArgs eArgs = new iGBeforeCommitEditEventArgs(c.RowIndex, c.ColIndex, newVal.ToString(), newVal, -1, null, null);

                            if (beforeCellValueEdited != null)
                                beforeCellValueEdited(grid, eArgs);

                            // As in DeleteKeyDown, the new value and the after-commit handler
                            // apply only when Result is still Proceed once the before-commit
                            // handler has run.
                            if (eArgs.Result == iGEditResult.Proceed)
                            {
                                c.Value = eArgs.NewValue;

                                if (afterCellValueEdited != null)
                                    afterCellValueEdited(grid, new iGAfterCommitEditEventArgs(c.RowIndex, c.ColIndex));
                            }
                        }
                    }
            }
        }

        public static void KeyDown(iGrid grid, KeyEventArgs e, bool allowRowCopy, string rowTypeForAllRows, Func<iGRow, string> getRowType, iGBeforeCommitEditEventHandler beforeCellValueEdited, iGAfterCommitEditEventHandler afterCellValueEdited)
        {
            // Ctrl+C and Ctrl+V go to iGridCopyPasteManager, passing the row-copy settings and the
            // edit handlers through. Space and Delete are matched on the key alone, with any
            // modifiers.
            if (e.Modifiers == Keys.Control && e.KeyCode == Keys.C)
            {
                iGridCopyPasteManager.DoCopy(grid, allowRowCopy, rowTypeForAllRows, getRowType);
            }
            else if (e.Modifiers == Keys.Control && e.KeyCode == Keys.V)
            {
                iGridCopyPasteManager.DoPaste(false, grid, allowRowCopy, null, beforeCellValueEdited, afterCellValueEdited, null, null);
            }
            else if (e.KeyCode == Keys.Space)
            {
                SpaceBarKeyDown(grid, beforeCellValueEdited, afterCellValueEdited);
            }
            else if (e.KeyCode == Keys.Delete)
            {
                DeleteKeyDown(grid, beforeCellValueEdited, afterCellValueEdited);
            }
            else if (e.Modifiers == Keys.Control && e.KeyCode == Keys.A)
            {
                // Ctrl+A does anything only in the multi-selection modes. If rows are already
                // selected and several rows may be selected in cell mode, it selects all rows;
                // otherwise it selects all cells.
                if (grid.SelectionMode == iGSelectionMode.MultiExtended || grid.SelectionMode == iGSelectionMode.MultiSimple)
                {//If we can select rows, then mimick what ctrl+a does normally when cell highlighting is enabled, let's highlight all rows.
                    if (grid.SelectedRows.Count != 0 && grid.RowSelectionInCellMode == iGRowSelectionInCellModeTypes.MultipleRows)
                        grid.PerformAction(iGActions.SelectRowsSelectAll);
                    else
                        grid.PerformAction(iGActions.SelectCellsSelectAll);
                }
            }
        }
    }
}
