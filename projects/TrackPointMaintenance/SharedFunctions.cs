using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    /// <summary>
    /// Helpers shared by the maintenance grids: enum lookup tables, numeric checks, row error
    /// handling, row colouring and clipboard copy and paste.
    /// </summary>
    public static class SharedFunctions
    {
        /// <summary>
        /// Overload that types the value column by the enum's underlying type.
        /// </summary>
        public static DataTable ConvertEnumIntoDataTable(Type enumType, string DisplayMember, string ValueMember, bool AddBlankEntry)
        {
            return ConvertEnumIntoDataTable(enumType, DisplayMember, ValueMember, AddBlankEntry, null);
        }

        /// <summary>
        /// Converts the passed in enum into a DataTable object.
        /// </summary>
        /// <param name="enumType">The Enum to convert, in the form of Type. This can be determined from the typeof() function.</param>
        /// <param name="DisplayMember">The name of the column that will be used as the Display Member.</param>
        /// <param name="ValueMember">The name of the column that will be used as the Value Member.</param>
        /// <param name="AddBlankEntry">Determines if a blank row should be added to the data table.</param>
        /// <returns>A DataTable object consisting of a column for display, and a column for values. The DisplayMember and ValueMember are 
        /// required for the control to know what to set as the display and the value.</returns>
        public static DataTable ConvertEnumIntoDataTable(Type enumType, string DisplayMember, string ValueMember, bool AddBlankEntry, Type oOptionalType)
        {
            // oOptionalType, when given, replaces the enum's underlying type as the value column
            // type.
            DataTable dtTemp = new DataTable();
            dtTemp.Columns.Add(DisplayMember, typeof(String));

            if (oOptionalType != null)
            {
                dtTemp.Columns.Add(ValueMember, oOptionalType);
            }
            else
            {
                dtTemp.Columns.Add(ValueMember, Enum.GetUnderlyingType(enumType));
            }

            foreach (var val in Enum.GetNames(enumType))
            {
                //Cover the condition where this was an enum like AccountingInterfaceAction
                //which had a Unknown member with a value of -1. This will keep it from
                //throwing an exception because of an overflow.
                if (Convert.ToInt32(Enum.Parse(enumType, val)) < 0)                
                    dtTemp.Rows.Add(new object[] { val, DBNull.Value });                
                else
                    dtTemp.Rows.Add(new object[] { val, Enum.Parse(enumType, val) });                
            }

            // The blank row goes at index 0 so it is the first choice, with DBNull as its value.
            if (AddBlankEntry)
            {
                DataRow dr = dtTemp.NewRow();
                dr[ValueMember] = DBNull.Value;
                dr[DisplayMember] = "";

                dtTemp.Rows.InsertAt(dr, 0);
            }

            return dtTemp;
        }

        /// <summary>
        /// Function to test if a string passed in is a decimal greater than or equal to 0.
        /// </summary>
        /// <param name="sDecimal">The string to check.</param>
        /// <returns>Returns whether or not the string is a decimal greater than or equal to 0.</returns>
        public static bool IsDecimalGreaterThanOrEqualTo0(string sDecimal)
        {
            decimal dParsed;

            // TryParse uses the current culture, so group and decimal separators follow the user's
            // locale; null or empty input gives false.
            return (decimal.TryParse(sDecimal, out dParsed) && dParsed >= 0);
        }

        /// <summary>
        /// Function to test if a string passed in is an integer greater than or equal to 0.
        /// </summary>
        /// <param name="sInt">The string to check.</param>
        /// <returns>Returns whether or not the string is an integer greater than or equal to 0.</returns>
        public static bool IsIntGreaterThanOrEqualTo0(string sInt)
        {
            int iParsed = 0;

            // Accepts only values from 0 to Int32.MaxValue; larger numbers fail the parse and give
            // false.
            return (int.TryParse(sInt, out iParsed) && iParsed >= 0);
        }

        /// <summary>
        /// Checks the passed in row for error text. Clears the row error text if the row does not have any errors.
        /// </summary>
        /// <param name="dgvCheck">The DataGridView that has the row.</param>
        /// <param name="iRowIndex">The index of the row that should be checked.</param>
        public static void CheckRowErrorText(DataGridView dgvCheck, int iRowIndex)
        {
            bool bRowHasError = false;

            // iRowIndex must be a valid row index, or the indexer throws.
            for (int i = 0; i < dgvCheck.Columns.Count; i++)
            {
                if (!String.IsNullOrEmpty(dgvCheck.Rows[iRowIndex].Cells[i].ErrorText))
                {
                    bRowHasError = true;
                    break;
                }
            }

            // The row error is cleared only when no cell in the row has error text; otherwise it
            // is left as it was.
            if (!bRowHasError)
            {
                dgvCheck.Rows[iRowIndex].ErrorText = "";
            }
        }

        /// <summary>
        /// Checks the passed DataGridView for any rows with error text.
        /// </summary>
        /// <param name="dgvCheckForError">The DataGridView to check.</param>
        /// <returns>Returns whether or not any rows in the passed in DataGridView have error text.</returns>
        public static bool GridHasErrorText(DataGridView dgvCheckForError)
        {
            bool bHasError = false;

            //Check for existing errors that prevent us from saving. Some errors, such as 
            //the CAS already in use aren't critical errors that would prevent us from 
            //saving, so we need some way to force the error to remain in that case.
            if (dgvCheckForError.Rows != null && dgvCheckForError.Rows.Count > 0)
            {
                for (int i = 0; i < dgvCheckForError.Rows.Count; i++)
                {
                    // Rows with no bound item, such as the new-row placeholder, are ignored even
                    // if they carry error text.
                    if (((DataRowView)dgvCheckForError.Rows[i].DataBoundItem) != null &&
                        !String.IsNullOrEmpty(dgvCheckForError.Rows[i].ErrorText))
                    {
                        bHasError = true;
                        break;
                    }
                }
            }

            return bHasError;
        }

        /// <summary>
        /// Utility function to copy the data in a selected Data Grid View.
        /// </summary>
        /// <param name="dgvToCopyFrom">Data grid to copy the data from.</param>
        public static void CopyFromDataGrid(DataGridView dgvToCopyFrom)
        {
            // GetClipboardContent returns null when nothing is selected, and the clipboard is then
            // left unchanged.
            DataObject oDataObject = dgvToCopyFrom.GetClipboardContent();

            // Mono's GetClipboardContent copies the hidden columns' cells too (Windows leaves them out), which
            // PasteToDataGrid puts into the shown columns: the text is the selected block's shown cells.
            TormeVex.DataGridViewCopyPasteManager.SetShownCellsText(dgvToCopyFrom, oDataObject);

            if (oDataObject != null)
                Clipboard.SetDataObject(oDataObject);
        }

        /// <summary>
        /// Utility function to paste the content in the current clipboard into the passed in data grid view.
        /// </summary>
        /// <param name="dgvToPasteTo">Data grid to paste the clipboard data to.</param>
        public static void PasteToDataGrid(DataGridView dgvToPasteTo, DataTable dtUnderlying)
        {
            PasteToDataGrid(dgvToPasteTo, dtUnderlying, false);

        }

        /// <summary>
        /// Utility function to paste the content in the current clipboard into the passed in data grid view.
        /// </summary>
        /// <param name="dgvToPasteTo">Data grid to paste the clipboard data to.</param>
        public static void PasteToDataGrid(DataGridView dgvToPasteTo, DataTable dtUnderlying, bool PasteReadOnlyCellsForNewRows)
        {
            // Any failure while pasting, such as a value that cannot convert to a column type,
            // stops the paste and shows one generic message; rows already written stay written.
            try
            {
                // Get a strongly-typed list of visible columns
                List<DataGridViewColumn> columns = new List<DataGridViewColumn>();
                DataGridViewColumnCollection gridColumns = dgvToPasteTo.Columns;
                Dictionary<int, int> visibleColumnMap = new Dictionary<int, int>();

                // Clipboard columns map onto visible columns only, so hidden columns are skipped
                // when spreading a row across the grid.
                for (int i = 0; i < gridColumns.Count; i++)
                {
                    DataGridViewColumn column = gridColumns[i];
                    if (column.Visible)
                    {
                        int newIndex = columns.Count;
                        visibleColumnMap[i] = newIndex;
                        columns.Add(column);
                    }
                }

                // Splitting on both CR and LF and removing empty entries turns CRLF lines into
                // single rows, but blank lines in the copied data are dropped as well.
                string[] clipboardRows =
                    Clipboard.GetText().Split(new[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries);

                Point currentCellAddress = dgvToPasteTo.CurrentCellAddress;
                DataGridViewCell currentCell = dgvToPasteTo.CurrentCell;

                if ((currentCell != null) && (clipboardRows != null) && clipboardRows.Length > 0)
                {
                    int expectedColumnCount = int.MinValue;
                    List<string[]> clipboardData = new List<string[]>();

                    foreach (string clipboardRow in clipboardRows)
                    {
                        string[] rowCells = clipboardRow == null ? new[] { String.Empty } : clipboardRow.Split('\t');
                        // The widest clipboard row sets the expected column count, so ragged rows
                        // are padded by skipping their missing cells.
                        expectedColumnCount = Math.Max(expectedColumnCount, rowCells.Length);
                        clipboardData.Add(rowCells);
                    }

                    // remember which rows paste data in which order
                    int expectedRowCount = clipboardData.Count;

                    // build the list of selected cells (or use a single cell if there is no selection)
                    List<Point> selectedCellAddresses = new List<Point>();
                    int adjustedColumnIndex;

                    // With no selection, only the current cell is used as the paste anchor, and
                    // only when it is visible.
                    if (dgvToPasteTo.SelectedCells.Count == 0)
                    {
                        // use the current cell
                        if (visibleColumnMap.TryGetValue(currentCell.ColumnIndex, out adjustedColumnIndex) &&
                            currentCell.Visible)
                        {
                            selectedCellAddresses.Add(new Point(adjustedColumnIndex, currentCell.RowIndex));
                        }
                    }
                    else
                    {
                        // use the selected cells
                        foreach (DataGridViewCell cell in dgvToPasteTo.SelectedCells)
                        {
                            if (visibleColumnMap.TryGetValue(cell.ColumnIndex, out adjustedColumnIndex) &&
                                cell.Visible)
                            {
                                selectedCellAddresses.Add(new Point(adjustedColumnIndex, cell.RowIndex));
                            }
                        }
                    }

                    // obtain boundaries from the list of selected cells
                    int minRow = Int32.MaxValue;
                    int maxRow = Int32.MinValue;
                    int minColumn = Int32.MaxValue;
                    int maxColumn = Int32.MinValue;
                    bool repeatKeysAcrossMultipleCells = false;
                    int columnIndex, rowIndex;

                    // A single anchor cell grows to a block the size of the clipboard; for example
                    // a 2x3 clip at (1,5) fills columns 1 to 3 of rows 5 and 6.
                    if (selectedCellAddresses.Count == 1)
                    {
                        // choose boundaries based on clipboard size
                        Point cell = selectedCellAddresses[0];
                        selectedCellAddresses.Clear();

                        for (int cbRowIndex = 0; cbRowIndex < clipboardData.Count; cbRowIndex++)
                        {
                            string[] cbRow = clipboardData[cbRowIndex];
                            if (cbRow != null)
                                for (int cbColumnIndex = 0; cbColumnIndex < cbRow.Length; cbColumnIndex++)
                                {
                                    columnIndex = cell.X + cbColumnIndex;
                                    rowIndex = cell.Y + cbRowIndex;
                                    minRow = Math.Min(minRow, rowIndex);
                                    maxRow = Math.Max(maxRow, rowIndex);
                                    minColumn = Math.Min(minColumn, columnIndex);
                                    maxColumn = Math.Max(maxColumn, columnIndex);
                                    selectedCellAddresses.Add(new Point(columnIndex, rowIndex));
                                }
                        }
                    }
                    else
                    {
                        // calculate boundaries from available selected cells
                        int selectedCellCount = selectedCellAddresses.Count;

                        for (int i = 0; i < selectedCellCount; i++)
                        {
                            Point cell = selectedCellAddresses[i];
                            columnIndex = cell.X;
                            rowIndex = cell.Y;
                            minRow = Math.Min(minRow, rowIndex);
                            maxRow = Math.Max(maxRow, rowIndex);
                            minColumn = Math.Min(minColumn, columnIndex);
                            maxColumn = Math.Max(maxColumn, columnIndex);
                        }

                        // A single value copied into a multi-cell selection is repeated into every
                        // selected cell.
                        if (expectedRowCount == 1 && expectedColumnCount == 1)
                        {
                            // repeat content to full available selection size
                            repeatKeysAcrossMultipleCells = true;
                        }
                        else
                        {
                            // validate size of available selected cell region
                            int selectedColumnSize = maxColumn - minColumn + 1;
                            int selectedRowSize = maxRow - minRow + 1;
                            // Tiling is allowed only for a full rectangle whose sides are whole
                            // multiples of the clip size; for example a 4x2 selection takes a 2x1
                            // clip, but an L-shaped one does not.
                            repeatKeysAcrossMultipleCells = (selectedColumnSize * selectedRowSize) == selectedCellCount &&
                                                     selectedColumnSize % expectedColumnCount == 0 &&
                                                     selectedRowSize % expectedRowCount == 0;
                        }
                    }

                    // order selected cells by their column
                    selectedCellAddresses.Sort((p1, p2) => p1.X.CompareTo(p2.X));

                    // group cells per row
                    Dictionary<int, List<Point>> selectedCellByRow = new Dictionary<int, List<Point>>();

                    foreach (Point selectedCell in selectedCellAddresses)
                    {
                        int rowIndex2 = selectedCell.Y;
                        List<Point> selectedCellsInRow;
                        if (!selectedCellByRow.TryGetValue(rowIndex2, out selectedCellsInRow))
                        {
                            selectedCellsInRow = new List<Point>();
                            selectedCellByRow[rowIndex2] = selectedCellsInRow;
                        }
                        selectedCellsInRow.Add(selectedCell);
                    }

                    // A single full-width row pasted over whole selected rows is repeated into
                    // each of those rows.
                    if (!repeatKeysAcrossMultipleCells)
                    {
                        // ensure rows have enough cells to contain clipboard data
                        if (expectedRowCount == 1 &&
                            expectedColumnCount == columns.Count &&
                            clipboardData[0].Length == expectedColumnCount)
                        {
                            // let simple pastes that 'overwrite' entire rows get the proper indices as part of the paste
                            bool isOverwritePaste = true;
                            foreach (KeyValuePair<int, List<Point>> rowInfo in selectedCellByRow)
                            {
                                if (rowInfo.Value.Count != expectedColumnCount)
                                {
                                    isOverwritePaste = false;
                                    break;
                                }
                            }
                            if (isOverwritePaste)
                            {
                                repeatKeysAcrossMultipleCells = true;
                            }
                        }
                    }

                    for (int rowInfo = minRow; rowInfo <= maxRow; rowInfo++)
                    {
                        DataRow currentDataRow = null;

                        List<Point> selectedCellsInRow;
                        if (selectedCellByRow.TryGetValue(rowInfo, out selectedCellsInRow))
                        {
                            // The last grid row counts as the new-row placeholder, so a paste onto
                            // or past it builds a fresh DataRow instead of editing a bound one.
                            bool hasNewRow = (rowInfo >= dgvToPasteTo.Rows.Count - 1 ||
                                              (dgvToPasteTo.Rows[rowInfo] != null && dgvToPasteTo.Rows[rowInfo].IsNewRow));

                            if (hasNewRow)
                            {
                                currentDataRow = dtUnderlying.NewRow();

                                // Leaving edit mode on the placeholder row before adding to the
                                // table keeps the grid from adding a second, uncommitted row.
                                dgvToPasteTo.CancelEdit();
                                dgvToPasteTo.EndEdit();
                                dgvToPasteTo.CurrentCell = null;
                            }
                            else
                                currentDataRow = ((DataRowView)dgvToPasteTo.Rows[rowInfo].DataBoundItem).Row;

                            foreach (Point selectedCell in selectedCellsInRow)
                            {
                                // Without tiling, cells past the clip's rows or columns are left
                                // untouched; with tiling, the clip indices wrap by modulo.
                                int clipboardRowIndex = selectedCell.Y - minRow;
                                if (clipboardRowIndex >= expectedRowCount)
                                {
                                    if (repeatKeysAcrossMultipleCells)
                                        clipboardRowIndex = clipboardRowIndex % expectedRowCount;
                                    else
                                        continue;
                                }

                                int columnIndex2 = selectedCell.X;

                                // skip a column beyond the visible columns
                                if (columnIndex2 >= columns.Count)
                                {
                                    continue;
                                }

                                int cellFromColumnIndex = columns[columnIndex2].Index;

                                int clipboardColumnIndex = columnIndex2 - minColumn;
                                if (clipboardColumnIndex >= expectedColumnCount)
                                {
                                    if (repeatKeysAcrossMultipleCells)
                                        clipboardColumnIndex = clipboardColumnIndex % expectedColumnCount;
                                    else
                                        continue;
                                }

                                string nextValue;
                                if (clipboardRowIndex >= clipboardData.Count ||
                                    clipboardColumnIndex >= clipboardData[clipboardRowIndex].Length)
                                {
                                    continue;
                                }

                                nextValue = clipboardData[clipboardRowIndex][clipboardColumnIndex];

                                DataGridViewColumn gridColumn = columns[columnIndex2];
                                if (gridColumn.ReadOnly)
                                {
                                    if (!hasNewRow || !PasteReadOnlyCellsForNewRows)
                                        continue;
                                }

                                // Key columns are never pasted into, so existing rows keep their
                                // identity and new rows rely on the table to supply their keys.
                                if (!gridColumn.Visible ||
                                    dtUnderlying.PrimaryKey.Contains(dtUnderlying.Columns[gridColumn.DataPropertyName]))
                                {
                                    continue;
                                }

                                object newValue = null;
                                bool base64Error = false;

                                // validate and convert cells with our controlled value formats
                                if (gridColumn is DataGridViewComboBoxColumn)
                                {
                                    DataGridViewComboBoxColumn combo = (DataGridViewComboBoxColumn)gridColumn;
                                    DataTable sourceDataTable = null;
                                    Dictionary<byte, string> sourceTextMap = null;

                                    if (combo.DataSource is DataTable)
                                        sourceDataTable = (DataTable)combo.DataSource;
                                    else if (combo.DataSource is BindingSource)
                                    {
                                        BindingSource sourceBinding = (BindingSource)combo.DataSource;
                                        if (sourceBinding.DataSource is DataTable)
                                            sourceDataTable = (DataTable)((BindingSource)combo.DataSource).DataSource;
                                        else if(sourceBinding.DataSource is DataView)
                                            sourceDataTable = ((DataView)(sourceBinding.DataSource)).Table;    
                                        else if(sourceBinding.DataSource is DataSet)
                                            sourceDataTable = ((DataSet)(sourceBinding.DataSource)).Tables[sourceBinding.DataMember];
                                        else if (sourceBinding.DataSource is Dictionary<byte, string>)
                                        {
                                            sourceTextMap = (Dictionary<byte, string>)sourceBinding.DataSource;
                                        }
                                    }
                                    if (sourceDataTable != null)
                                    {
                                        // Combo values are matched by display text; single quotes
                                        // are doubled so the text cannot break the Select filter.
                                        DataRow[] sourceRow =
                                            sourceDataTable.Select(combo.DisplayMember + "='" + nextValue.Replace("'", "''") + "'");

                                        // A display text not found in the lookup leaves that cell
                                        // unchanged rather than stopping the paste.
                                        if (sourceRow == null || sourceRow.Length == 0)
                                            base64Error = true;
                                        else if (sourceRow[0][combo.ValueMember] == DBNull.Value)
                                            newValue = DBNull.Value;
                                        else
                                            newValue =
                                                Convert.ChangeType(sourceRow[0][combo.ValueMember],
                                                    dgvToPasteTo[cellFromColumnIndex, rowInfo].ValueType);
                                    }
                                    else if (sourceTextMap != null)
                                    {
                                        if (nextValue == SharedConstants.PART_UNITOFMEASURE_SOURCE_CUT_LENGTH)
                                            newValue = (byte)2;
                                        else if (nextValue == SharedConstants.PART_UNITOFMEASURE_SOURCE_RESELL)
                                            newValue = (byte)1;
                                        else
                                            base64Error = true;
                                    }
                                }
                                else if (nextValue.Length > 0)
                                {
                                    // ChangeType on a boolean column accepts only text such as
                                    // "True" or "False"; other text throws and ends the paste.
                                    newValue =
                                        Convert.ChangeType(nextValue,
                                            dgvToPasteTo[cellFromColumnIndex, rowInfo].ValueType);

                                    // handle checkbox case
                                    if (gridColumn is DataGridViewCheckBoxColumn && newValue is Boolean)
                                    {
                                        DataGridViewCheckBoxColumn combo = (DataGridViewCheckBoxColumn)gridColumn;
                                        // The checkbox's TrueValue or FalseValue is used when set,
                                        // so columns bound to non-boolean data receive their own
                                        // representation.
                                        object checkPlaceholder = ((Boolean)newValue) ? combo.TrueValue : combo.FalseValue;
                                        if (checkPlaceholder != null)
                                            newValue = checkPlaceholder;
                                    }
                                }
                                else
                                {
                                    newValue = DBNull.Value;
                                }

                                // An empty value goes only into nullable columns that are not
                                // checkboxes; otherwise the cell is skipped.
                                if (!base64Error && newValue == DBNull.Value)
                                {
                                    // cannot set null values for some cell types
                                    if (gridColumn is DataGridViewCheckBoxColumn ||
                                        !dtUnderlying.Columns[gridColumn.DataPropertyName].AllowDBNull)
                                    {
                                        base64Error = true;
                                    }
                                }

                                if (!base64Error)
                                    currentDataRow[gridColumn.DataPropertyName] = newValue;
                            }

                            if (hasNewRow)
                            {
                                // The new DataRow is added only after all of its cells are filled,
                                // so a conversion failure part way through leaves no half-filled
                                // row in the table.
                                dtUnderlying.Rows.Add(currentDataRow);

                                // wipe the current selection
                                dgvToPasteTo.CurrentCell = dgvToPasteTo[currentCellAddress.X, dgvToPasteTo.Rows.Count - 2];

                                dgvToPasteTo.BeginEdit(false);
                            }
                        }
                    }
                }
            }
            catch
            {
                MessageBox.Show("There was a problem pasting the data. Make sure it is formatted correctly.", SharedConstants.MESSAGE_BOX_TITLE, MessageBoxButtons.OK);
            }
        }


        /// <summary>
        /// Utility function to paste the content in the current clipboard into the passed in data grid view.
        /// </summary>
        /// <param name="dgvToPasteTo">Data grid to paste the clipboard data to.</param>
        /// <param name="alColumnsToSkip">List of the columns to skip.</param>
        public static void PasteToIndependantDataGridView(DataGridView dgvToPasteTo, List<string> alColumnsToSkip, bool PasteReadOnlyCellsForNewRows)
        {
            try
            {
                // Blank lines in the clipboard are dropped, so they do not produce empty grid
                // rows.
                string[] clipboardRows = Clipboard.GetText().Split(new[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries);

                Point point = dgvToPasteTo.CurrentCellAddress;
                if (dgvToPasteTo.CurrentCell != null && clipboardRows != null && clipboardRows.Length > 0)
                {
                    int iCurrRow = dgvToPasteTo.CurrentCell.RowIndex;
                    int iCurrRowAddColumn = dgvToPasteTo.CurrentCell.ColumnIndex;

                    for (int i = 0; i < clipboardRows.Length; i++)
                    {
                        int iCurrPasteColumn = iCurrRowAddColumn;
                        bool bNewRowWasAdded = false;

                        string[] theseRowColumns = clipboardRows[i].Split('\t');

                        DataGridViewRow dgvrRowToPasteTo = null;

                        if (iCurrRow >= dgvToPasteTo.Rows.Count - 1 ||
                            (dgvToPasteTo.Rows[iCurrRow] != null && dgvToPasteTo.Rows[iCurrRow].IsNewRow))
                        {
                            int iNewRowIndex = dgvToPasteTo.Rows.Add();
                            dgvrRowToPasteTo = dgvToPasteTo.Rows[iNewRowIndex];
                            bNewRowWasAdded = true;

                            dgvToPasteTo.CancelEdit();
                            dgvToPasteTo.EndEdit();
                            dgvToPasteTo.CurrentCell = null;
                        }
                        else
                        {
                            dgvrRowToPasteTo = dgvToPasteTo.Rows[iCurrRow];
                        }

                        if (theseRowColumns != null && theseRowColumns.Length > 0)
                        {
                            // j moves only on visible columns, so hidden columns take no clipboard
                            // value; read-only and skipped columns still use one up.
                            for (int j = 0; j < theseRowColumns.Length; )
                            {
                                // Values beyond the last grid column are dropped.
                                if (dgvToPasteTo.Columns.Count <= iCurrPasteColumn)
                                    break;

                                if (!dgvToPasteTo.Columns[iCurrPasteColumn].ReadOnly ||
                                    (bNewRowWasAdded && PasteReadOnlyCellsForNewRows))
                                {
                                    //Skip the column if it is not visible or if it is in the list of columns to skip
                                    if (dgvToPasteTo.Columns[iCurrPasteColumn].Visible &&
                                        !alColumnsToSkip.Contains(dgvToPasteTo.Columns[iCurrPasteColumn].DataPropertyName))
                                    {
                                        if (theseRowColumns[j].Length > 0)
                                        {
                                            dgvrRowToPasteTo.Cells[dgvToPasteTo.Columns[iCurrPasteColumn].Name].Value = theseRowColumns[j];
                                        }
                                        else
                                        {
                                            dgvrRowToPasteTo.Cells[dgvToPasteTo.Columns[iCurrPasteColumn].Name].Value = "";
                                        }
                                    }
                                }
                                if (dgvToPasteTo.Columns[iCurrPasteColumn].Visible)
                                    j++;
                                iCurrPasteColumn++;
                            }
                        }

                        if (bNewRowWasAdded)
                        {
                            // wipe the current selection
                            dgvToPasteTo.CurrentCell = dgvToPasteTo[point.X, dgvToPasteTo.Rows.Count - 2];
                            dgvToPasteTo.BeginEdit(false);
                        }

                        iCurrRow++;
                    }
                }
            }
            catch
            {
                MessageBox.Show("There was a problem pasting the data. Make sure it is formatted correctly.", SharedConstants.MESSAGE_BOX_TITLE, MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Added or modified bound rows are coloured; all others fall back to the grid's default
        /// back colour.
        /// </summary>
        public static void FormatModifiedRows(DataGridView dgvToFormat, int iRowIndex)
        {
            DataGridViewRow dgvr = dgvToFormat.Rows[iRowIndex];

            if (dgvr != null)
            {
                DataRowView drv = (DataRowView)dgvr.DataBoundItem;
                if (drv != null)
                {
                    if (drv.Row.RowState == DataRowState.Added || drv.Row.RowState == DataRowState.Modified)
                    {
                        dgvr.DefaultCellStyle.BackColor = SharedConstants.MODIFIED_ROW_COLOR;
                    }
                    else
                    {
                        dgvr.DefaultCellStyle.BackColor = dgvToFormat.DefaultCellStyle.BackColor;
                    }
                }
                else
                {
                    dgvr.DefaultCellStyle.BackColor = dgvToFormat.DefaultCellStyle.BackColor;
                }
            }
        }

        /// <summary>
        /// Creates a data table that can be used to save errors that are found in the data.
        /// </summary>
        /// <returns>A DataTable with error information.</returns>
        public static DataTable CreateErrorDataTable()
        {
            DataTable dt = new DataTable("Errors");
            dt.Columns.Add("Identifier", typeof(String));
            dt.Columns.Add("FieldName", typeof(String));
            dt.Columns.Add("ErrorMessage", typeof(String));
            // The key on Identifier and FieldName allows one message per field per record; adding
            // a second throws a constraint exception.
            dt.PrimaryKey = new DataColumn[] { (DataColumn)dt.Columns["Identifier"], (DataColumn)dt.Columns["FieldName"] };
            dt.DefaultView.Sort = "Identifier ASC";

            return dt;
        }

        /// <summary>
        /// Debugging function that enumerates the contents (including original and current data) of the passed in dataset.
        /// </summary>
        /// <param name="oDs">The dataset to enumerate.</param>
        public static void DisplayDataSet(DataSet oDs, string sTitle)
        {
            foreach (DataTable dt in oDs.Tables)
            {
                foreach (DataRow dr in dt.Rows)
                {
                    if (dr.HasVersion(DataRowVersion.Original))
                    {
                        foreach (DataColumn dc in dt.Columns)
                        {
                        }
                    }

                    if (dr.HasVersion(DataRowVersion.Current))
                    {
                        foreach (DataColumn dc in dt.Columns)
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Debugging function that enumerates the contents (including original and current data) of the passed in datatable.
        /// </summary>
        /// <param name="oDt">The datatable to enumerate.</param>
        public static void DisplayDataTable(DataTable oDt, string sTitle)
        {
            foreach (DataRow dr in oDt.Rows)
            {
                if (dr.HasVersion(DataRowVersion.Original))
                {
                    foreach (DataColumn dc in oDt.Columns)
                    {
                    }
                }

                if (dr.HasVersion(DataRowVersion.Current))
                {
                    foreach (DataColumn dc in oDt.Columns)
                    {
                    }
                }
            }
        }

        public static void UpdateDataGridRowChanged(DataGridView dataGrid)
        {
            dataGrid.Invalidate();
        }
    }
}
