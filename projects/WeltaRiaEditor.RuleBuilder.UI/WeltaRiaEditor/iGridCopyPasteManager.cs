using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using WeltaRiaEditor.Common.Resources;
using WeltaRiaEditor.Common.User.RuleBuilderCore.BusinessLogic.DataModels;
using WeltaRiaEditor.Common.User.RuleBuilderCore.BusinessLogic.DataModels.SearchHelpers;
using WeltaRiaEditor.TemplatesLogicCore;
using TenTec.Windows.iGridLib;

namespace WeltaRiaEditor
{
    public class iGridCopyPasteManager
    {
        /// <summary>
        /// Parses a text to paste into a replacement value.
        /// </summary>
        public class ParseTextToPasteEventArgs : System.EventArgs
        {
            public enum ParseResult { 
                /// <summary>
                /// Replacement value has not been set. Default logic will be used.
                /// </summary>
                NotHandled,  
                /// <summary>
                /// Replacement value has been set.
                /// </summary>
                Handled, 
                /// <summary>
                /// The value of this cell must not be changed.
                /// </summary>
                DoNotPaste 
            };

            private int m_iRowIndex;
            private int m_iColIndex;
            private string m_sTextToPaste;
            private object m_oNewValue;
            private object m_oNewDropDownItem;
            private int m_iNewImageIndex;
            private ParseResult m_eResult;
            public int RowIndex
            {
                get { return m_iRowIndex; }
            }

            public int ColIndex
            {
                get { return m_iColIndex; }
            }

            /// <summary>
            /// Provide a text to paste.
            /// </summary>
            public string TextToPaste
            {
                get { return m_sTextToPaste; }
                set { m_sTextToPaste = value; }
            }

            public object NewValue
            {
                get { return m_oNewValue; }
                set { m_oNewValue = value; }
            }

            /// <summary>
            /// For use with drop-down cell controls, this will be the actual item,
            /// not the value.
            /// </summary>
            public object NewDropDownItem
            {
                get { return m_oNewDropDownItem; }
                set { m_oNewDropDownItem = value; }
            }

            public int NewImageIndex
            {
                get { return m_iNewImageIndex; }
                set { m_iNewImageIndex = value; }
            }

            public ParseResult Result
            {
                get { return m_eResult; }
                set { m_eResult = value; }
            }

            public ParseTextToPasteEventArgs(int RowIndex, int ColIndex, string Text)
            {
                m_iRowIndex = RowIndex;
                m_iColIndex = ColIndex;
                m_sTextToPaste = Text;

                m_eResult = ParseResult.NotHandled;
            }
        }

        public delegate void ParseTextToPasteHandler(object sender, ParseTextToPasteEventArgs e);

        public class RequestRowForPasteEventArgs : System.EventArgs
        {
            private string m_sRowType;
            private int m_iRowIndex;
            private int m_iPrevRowIndex;
            private iGrid m_oGrid;
            private bool m_Halt;

            public RequestRowForPasteEventArgs(
                string RowType,
                int PrevRowIndex,
                iGrid Grid)
            {
                m_oGrid = Grid;
                m_sRowType = RowType;
                m_iPrevRowIndex = PrevRowIndex;
                m_iRowIndex = -1;
                m_Halt = false;
            }

            public int RowIndex
            {
                get
                {
                    return m_iRowIndex;
                }
                set
                {
                    m_iRowIndex = value;
                }
            }

            public string RowType
            {
                get
                {
                    return m_sRowType;
                }
            }

            public int PrevRowIndex
            {
                get
                {
                    return m_iPrevRowIndex;
                }
            }

            public iGrid Grid
            {
                get
                {
                    return m_oGrid;
                }
            }

            public bool Halt
            {
                get
                {
                    return m_Halt;
                }
                set
                {
                    m_Halt = value;
                }
            }
        }

        /// <summary>
        /// RequestRowForPaste event handler. No row is added; It is up to the
        /// receiver of this event to add a row.
        /// </summary>
        public delegate void RequestRowForPasteHandler(object sender, RequestRowForPasteEventArgs ea);

        public class AfterInsertCopiedRowEventArgs : EventArgs
        {
            public AfterInsertCopiedRowEventArgs(iGRow newRow)
            {
                NewRow = newRow;
            }

            public iGRow NewRow { get; private set; }
        }

        public delegate void AfterInsertCopiedRowHandler(object sender, AfterInsertCopiedRowEventArgs e);

        public event iGBeforeCommitEditEventHandler BeforeCommitPaste;

        public event iGAfterCommitEditEventHandler AfterCommitPaste;

        public event ParseTextToPasteHandler ParseTextToPaste;

        /// <summary>
        /// This occurs for every row type being pasted when rows are inserted.
        /// The method called here should insert a row for the row type
        /// and set e.RowIndex to the index of that row, or set e.Halt
        /// to stop pasting. e.PrevRowIndex is the index of the previously
        /// requested row (-1 for the first row).
        /// </summary>
        public event RequestRowForPasteHandler RequestRowForPaste;

        /// <summary>
        /// This occurs after RequestRowForPaste() and after new row data
        /// has been pasted into the new row.
        /// </summary>
        public event AfterInsertCopiedRowHandler AfterInsertCopiedRow;

        private const string ROWTYPE_PREFIX = "RowType=";

        public void CopyRowsToClipboard(List<iGRow> Rows, List<string> RowTypes)
        {
            if (Rows == null || RowTypes == null)
                return;

            if (Rows.Count > 0)
                Rows[0].Grid.CommitEditCurCell();

            CopiedRowList CopCells = new CopiedRowList(Rows.Count);
            for (int i = 0; i < Rows.Count; i++)
            {
                CopCells.Add(new CopiedRow(RowTypes[i], Rows[i]));
            }

            IDataObject data = new DataObject();
            data.SetData(CopiedRowList.DataFormat.Name, CopCells);
            data.SetData(DataFormats.StringFormat, CopCells.ToString());
            data.SetData(DataFormats.CommaSeparatedValue, CopCells.ToCSV());

            try
            {
                // The second argument keeps the data on the clipboard after the application exits.
                // A clipboard held open by another process raises ExternalException, and the copy
                // is then silently lost.
                Clipboard.SetDataObject(data, true);
            }
            catch (System.Runtime.InteropServices.ExternalException)
            {
            }
        }

        /// <summary>
        /// Paste string or CopiedRowList from the Clipboard to the
        /// list of selected rows, in order.
        /// </summary>
        /// <param name="grid">The grid to whose selected cells the
        /// data in the Clipboard will be pasted.</param>
        /// <param name="InsertRows">If true, new rows will be
        /// inserted (dependent upon RequestRowForPaste event), and the theory
        /// is "upper left corner of grid + offsets". If false,
        /// the value in the Clipboard will be copied, one cell at a time,
        /// to each cell that is selected. If the value is multiple rows, each
        /// row in the value will be copied into a consecutive row in the
        /// grid. If the value is one row, each field in the value will be
        /// copied into a consecutive cell in the grid. None of the previous
        /// rows or columns will be altered, only those that have their corresponding
        /// cells currently selected.</param>
        public void PasteRowsFromClipboard(iGrid grid, bool InsertRows)
        {
            // Inserting rows depends on a RequestRowForPaste handler to create them, so with none
            // attached nothing is done.
            if (grid == null || (InsertRows && RequestRowForPaste == null))
                return;

            // Commit any pending edit first so the grid's current value is not lost or restored
            // over the pasted one.
            grid.CommitEditCurCell();

            CopiedRowList CopiedRows = GetRowsFromClipboard();
            if (CopiedRows != null)
            {
                // Pasted row data is anchored at the first visible column, because CopiedRow
                // offsets are measured from a row's first visible cell.
                iGCol visibleStartCol = iGridHelper.GetColumnFromVisibleOrder(grid, 0);
                if (visibleStartCol == null)
                    return;

                if (InsertRows)
                {
                    // Call RequestRowForPaste event for every new row, even if it already exists.
                    // Insert row where it needs to be, overwrite row where appropriate.
                    int PrevRowIndex = -1;
                    foreach (CopiedRow CopRow in CopiedRows)
                    {
                        RequestRowForPasteEventArgs ea
                            = new RequestRowForPasteEventArgs(CopRow.RowType, PrevRowIndex, grid);
                        // The handler owns row creation. A RowIndex left at -1 or out of range
                        // skips pasting for this row but still moves PrevRowIndex forward, and
                        // Halt stops all remaining rows.
                        RequestRowForPaste(this, ea);

                        if (ea.Halt)
                            break;

                        PrevRowIndex = ea.RowIndex;
                        if (PrevRowIndex >= 0 && PrevRowIndex < grid.Rows.Count)
                        {
                            // Row was inserted at this index. Start pasting into row.
                            PasteCopiedCells(CopRow.CopiedCells, visibleStartCol.Cells[PrevRowIndex], false);

                            if (AfterInsertCopiedRow != null)
                                AfterInsertCopiedRow(this, new AfterInsertCopiedRowEventArgs(grid.Rows[PrevRowIndex]));
                        }
                    }
                }
                else if (CopiedRows.Count == 1) {
                    // A single copied row is repeated into every selected visible row, each time
                    // anchored at that row's first visible column.
                    foreach (int RowNum in iGridHelper.GetSelectedRowNumbers(grid)) {
                        if (grid.Rows[RowNum].Visible) {
                            PasteCopiedCells(CopiedRows[0].CopiedCells, visibleStartCol.Cells[RowNum], false);
                        }
                    }
                }
                else
                {
                    int RowNum = iGridHelper.GetSelectedRowNumber(grid);
                    if (RowNum < 0)
                        return;

                    for (int i = 0; i < CopiedRows.Count; i++)
                    {
                        CopiedRow CopRow = CopiedRows[i];

                        // A hidden grid row takes no data; i-- makes the same copied row go into
                        // the next grid row. The loop still ends at the grid's last row, so
                        // leftover copied rows are dropped.
                        if (grid.Rows[RowNum].Visible)
                        {
                            PasteCopiedCells(CopRow.CopiedCells, visibleStartCol.Cells[RowNum], false);
                        }
                        else
                        {
                            i--; // Row is invisible; retry this copied row in the next grid row
                        }

                        RowNum++;
                        if (RowNum >= grid.Rows.Count)
                            break;
                    }
                }
            }
            else
            {
                string sValue = GetStringFromClipboard();
                if (!string.IsNullOrEmpty(sValue))
                {
                    List<iGCol> lVisCols = iGridHelper.GetVisibleColumnsInDisplayOrder(grid);
                    if (lVisCols.Count == 0)
                        return;

                    StringReader InputStream = new StringReader(sValue);
                    string sRow = InputStream.ReadLine();

                    if (InsertRows)
                    {
                        // Only insert rows with this method
                        int PrevRowIndex = -1;
                        // Text row-pasting accepts only lines that start with the row-type marker
                        // and stops at the first line that does not, so plain text is never
                        // inserted as rows.
                        while (sRow != null
                                && sRow.Length > 0
                                && sRow.StartsWith(ROWTYPE_PREFIX))
                        {
                            // The row type runs up to the first tab after the marker, or to the
                            // end of the line when the row has no cells. Example: "RowType=A\tx"
                            // gives type "A".
                            int iTabIndex = sRow.IndexOf('\t', ROWTYPE_PREFIX.Length);
                            string sType;
                            if (iTabIndex < 0)
                                sType = sRow.Substring(ROWTYPE_PREFIX.Length);
                            else
                                sType = sRow.Substring(ROWTYPE_PREFIX.Length, iTabIndex - ROWTYPE_PREFIX.Length);

                            RequestRowForPasteEventArgs ea
                                = new RequestRowForPasteEventArgs(sType, PrevRowIndex, grid);
                            RequestRowForPaste(this, ea);

                            if (ea.Halt)
                                break;

                            PrevRowIndex = ea.RowIndex;
                            if (PrevRowIndex >= 0 && PrevRowIndex < grid.Rows.Count)
                            {
                                // Row was inserted at this index. Start pasting into row.
                                PasteStringCells(sRow, PrevRowIndex, lVisCols, 0, true);

                                if (AfterInsertCopiedRow != null)
                                    AfterInsertCopiedRow(this, new AfterInsertCopiedRowEventArgs(grid.Rows[PrevRowIndex]));
                            }

                            sRow = InputStream.ReadLine();
                        }
                    }
                    else if (InputStream.Peek() == -1)
                    {
                        // This is a single row, no row type
                        // Set this row into each selected row's visible cells in turn
                        foreach (int RowNum in iGridHelper.GetSelectedRowNumbers(grid))
                        {
                            if (grid.Rows[RowNum].Visible)
                            {
                                PasteStringCells(sRow, RowNum, lVisCols, 0, true);
                            }
                        }
                    }
                    else
                    {
                        int RowNum = iGridHelper.GetSelectedRowNumber(grid);
                        if (RowNum < 0)
                            return;

                        while (sRow != null
                                && sRow.Length > 0
                                && sRow.StartsWith(ROWTYPE_PREFIX))
                        {
                            // Once RowNum passes the last grid row the remaining lines are read
                            // and discarded without pasting.
                            if (RowNum >= 0 && RowNum < grid.Rows.Count)
                            {
                                if (grid.Rows[RowNum].Visible)
                                {
                                    PasteStringCells(sRow, RowNum, lVisCols, 0, true);
                                }
                                else
                                {
                                    // A hidden row takes no data; the continue skips ReadLine, so
                                    // the same line is tried on the next grid row.
                                    RowNum++; // Row is invisible; retry this line in the next grid row
                                    continue;
                                }
                            }
                            RowNum++;

                            sRow = InputStream.ReadLine();
                        }
                    }
                    InputStream.Close();
                }
            }
        }

        public void CopyCellsToClipboard(iGrid grid)
        {
            // Copying needs at least one selected cell in a visible column.
            if (!CanCopyCellsToClipboard(grid))
                return;

            grid.CommitEditCurCell();

            CopiedCellList CopCells = new CopiedCellList(grid.SelectedCells.Count);

            // Every copied cell is stored relative to this upper-left cell, so the pasted block
            // keeps its shape.
            iGCell CurCell = iGridHelper.GetUpperLeftSelectedCell(grid, true); // can't be null since we've verified there is at least one selected cell

            foreach (iGCell cell in grid.SelectedCells) {
                // Cells in hidden rows or columns are left out, so the copied block and its text
                // forms reflect only what the user sees.
                if (cell.Col.Visible && cell.Row.Visible) {
                    // Only copy cells that are visible
                    CopCells.Add(new CopiedCell(CurCell, cell));
                }
            }

            IDataObject data = new DataObject();
            data.SetData(CopiedCellList.DataFormat.Name, CopCells);
            data.SetData(DataFormats.StringFormat, CopCells.ToString());
            data.SetData(DataFormats.CommaSeparatedValue, CopCells.ToCSV());

            try
            {
                Clipboard.SetDataObject(data, true);
            }
            catch (System.Runtime.InteropServices.ExternalException)
            {
            }
        }

        /// <summary>
        /// Paste string or CopiedCellList from the Clipboard to the
        /// list of selected cells, in order.
        /// </summary>
        /// <param name="grid">The grid to whose selected cells the
        /// data in the Clipboard will be pasted.</param>
        public void PasteCellsFromClipboard(iGrid grid)
        {
            if (grid == null)
                return;

            // With no selected cell, the current cell is used as the paste anchor. With neither,
            // there is nowhere to paste.
            iGCell CurCell = iGridHelper.GetUpperLeftSelectedCell(grid, true);
            if (CurCell == null)
                CurCell = grid.CurCell;
            if (CurCell == null)
                return;

            grid.CommitEditCurCell();

            CopiedCellList CopiedCells = GetCellsFromClipboard();
            if (CopiedCells != null)
            {
                if (CopiedCells.Count == 0)
                    return;

                // One copied cell fills every selected visible cell, not only the anchor.
                if (CopiedCells.Count == 1)
                {
                    // Only one copied cell. Just paste it in each selected cell
                    for (int i = 0; i < grid.SelectedCells.Count; i++)
                    {
                        iGCell DestCell = grid.SelectedCells[i];
                        if (DestCell.Row.Visible)
                        {
                            PasteCopiedCells(CopiedCells, DestCell, false);
                        }
                    }
                }
                else if (CopiedCells.IsSingleRow())
                {
                    // Single row: copy row to multiple rows
                    List<int> PastedRows = new List<int>(grid.SelectedCells.Count);
                    for (int i = 0; i < grid.SelectedCells.Count; i++)
                    {
                        iGCell DestCell = grid.SelectedCells[i];
                        int iRowIndex = DestCell.RowIndex;
                        if (!PastedRows.Contains(iRowIndex))
                        {
                            // We only want to paste to a row one time
                            if (DestCell.Row.Visible)
                            {
                                PasteCopiedCells(CopiedCells, grid.Cells[iRowIndex, CurCell.ColIndex], false);
                            }
                            // The row is recorded even when it is hidden, so later selected cells
                            // in that row are skipped too.
                            PastedRows.Add(iRowIndex);
                        }
                    }
                }
                else if (CopiedCells.IsSingleColumn())
                {
                    // Single column: copy column to multiple colums
                    List<int> PastedCols = new List<int>(grid.SelectedCells.Count);
                    for (int i = 0; i < grid.SelectedCells.Count; i++)
                    {
                        int iColIndex = grid.SelectedCells[i].ColIndex;
                        if (!PastedCols.Contains(iColIndex))
                        {
                            PasteCopiedCells(CopiedCells, grid.Cells[CurCell.RowIndex, iColIndex], true);
                            PastedCols.Add(iColIndex);
                        }
                    }
                }
                else
                {
                    // A block spanning several rows and columns is pasted once, from the anchor,
                    // stepping over hidden rows.
                    PasteCopiedCells(CopiedCells, CurCell, true);
                }
            }
            else
            {
                string sValue = GetStringFromClipboard();
                if (!string.IsNullOrEmpty(sValue))
                {
                    int iStartVisCol = 0;
                    List<iGCol> lVisCols = iGridHelper.GetVisibleColumnsInDisplayOrder(grid);
                    // The anchor's position among the visible columns decides where field 0 of
                    // each text row lands. If the anchor is not visible, pasting starts at the
                    // first visible column.
                    for (int i = 0; i < lVisCols.Count; i++)
                        if (lVisCols[i].Index == CurCell.ColIndex)
                        {
                            iStartVisCol = i;
                            break;
                        }

                    StringReader InputStream = new StringReader(sValue);
                    int iCurRowOffset = 0;
                    string sRow = InputStream.ReadLine();
                    string sFirstRow = sRow; // for pasting multiple cells
                    // Pasting stops at the first empty line, which includes the trailing line
                    // break left by the grid's own text format.
                    while (sRow != null && sRow.Length > 0)
                    {
                        int iRowIndex = CurCell.RowIndex + iCurRowOffset;
                        if (grid.Rows.Count <= iRowIndex)
                            break; // Past the end of the grid
                        // Hidden rows use up a row offset without consuming a line, so the line
                        // goes to the next visible row.
                        if (!grid.Rows[iRowIndex].Visible)
                        {
                            iCurRowOffset++;
                            continue; // doesn't paste this row, skip to next row
                        }

                        PasteStringCells(sRow, iRowIndex, lVisCols, iStartVisCol, false);

                        sRow = InputStream.ReadLine();
                        iCurRowOffset++;
                    }
                    InputStream.Close();

                    // A single pasted line with several cells selected is spread further. A line
                    // with tabs is pasted into every other selected visible row, starting at the
                    // anchor column; a line without tabs goes into each other selected cell as a
                    // single value.
                    if (iCurRowOffset == 1 && grid.SelectedCells.Count > 1)
                    {
                        if (sFirstRow.Contains("\t")) {
                            List<int> PastedRows = new List<int>(grid.SelectedCells.Count);
                            // Only one row was pasted, but multiple cells selected
                            // Paste data consecutively into each selected row
                            PastedRows.Add(CurCell.RowIndex);
                            for (int i = 0; i < grid.SelectedCells.Count; i++) {
                                int iToRowIndex = grid.SelectedCells[i].RowIndex;
                                if (!PastedRows.Contains(iToRowIndex)
                                    && grid.Rows[iToRowIndex].Visible) // doesn't paste into invisible row
                                {
                                    PasteStringCells(sFirstRow, iToRowIndex, lVisCols, iStartVisCol, false);
                                    PastedRows.Add(iToRowIndex);
                                }
                            }
                        } else {
                            // Paste first row string into each individual selected cell
                            for (int i = 0; i < grid.SelectedCells.Count; i++) {
                                iGCell DestCell = grid.SelectedCells[i];
                                // The anchor cell already received the value in the loop above.
                                if (DestCell.RowIndex == CurCell.RowIndex
                                    && DestCell.ColIndex == CurCell.ColIndex)
                                    continue;
                                if (iGridHelper.IsCellUnlocked(DestCell) && DestCell.Row.Visible) {
                                    iGBeforeCommitEditEventArgs BEA = OnParseTextToPaste(DestCell, sFirstRow);
                                    TryCommitPaste(DestCell, BEA);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Each copied cell is placed by its own offset from StartPaste. Cells that fall outside
        /// the grid, on hidden columns or on locked targets are dropped one by one.
        /// </summary>
        private void PasteCopiedCells(CopiedCellList CopiedCells, iGCell StartPaste, bool SkipInvisibleRows)
        {
            foreach (CopiedCell CopCell in CopiedCells)
            {
                iGCell PasteCell = CopCell.GetCellToPaste(StartPaste, true, SkipInvisibleRows);
                if (PasteCell != null)
                {
                    iGBeforeCommitEditEventArgs BEA = GetValueToPaste(PasteCell, CopCell);
                    TryCommitPaste(PasteCell, BEA);
                }
            }
        }

        private void PasteStringCells(string sRow, int iRow, List<iGCol> lVisCols, int iStartVisCol, bool SkipFirstField)
        {
            // Fields are matched to visible columns by position starting at iStartVisCol. Extra
            // fields beyond the last visible column are dropped; fewer fields leave the remaining
            // cells alone.
            string[] fields = sRow.Split(new char[] { '\t' });
            int i = 0;
            // The first field holds the row-type marker, not data. Skipping it and lowering the
            // start column by one keeps field 1 mapped to visible column iStartVisCol. Example:
            // with iStartVisCol 0, field 1 goes to visible column 0.
            if (SkipFirstField)
            {
                i = 1;
                iStartVisCol--;
            }
            for (; i < fields.Length; i++)
            {
                int iVisCol = iStartVisCol + i;
                if (lVisCols.Count <= iVisCol)
                    break;
                iGCell cPaste = lVisCols[iVisCol].Cells[iRow];
                // Locked cells are skipped, but the field index still advances, so later fields
                // stay in their own columns.
                if (iGridHelper.IsCellUnlocked(cPaste))
                {
                    iGBeforeCommitEditEventArgs BEA = OnParseTextToPaste(cPaste, fields[i]);
                    TryCommitPaste(cPaste, BEA);
                }
            }
        }

        private void TryCommitPaste(iGCell PasteCell, iGBeforeCommitEditEventArgs BEA)
        {
            // A null args object means the text could not be turned into a value, or the parse
            // handler asked for DoNotPaste; the cell is then left unchanged.
            if (BEA != null)
            {
                // Proceed is preset as the "go ahead" state before the handler runs. The value is
                // written unless the result is Cancel or Reject afterwards, so a BeforeCommitPaste
                // handler that sets either vetoes this one cell.
                BEA.Result = iGEditResult.Proceed;
                if (BeforeCommitPaste != null)
                    BeforeCommitPaste(this, BEA);

                if (BEA.Result != iGEditResult.Cancel && BEA.Result != iGEditResult.Reject)
                {
                    // Value, AuxValue and ImageIndex are all written from the event args, so a
                    // handler can replace the value, drop-down item or image before it is applied.
                    // AfterCommitPaste is raised only for cells that were actually written.
                    PasteCell.Value = BEA.NewValue;
                    PasteCell.AuxValue = BEA.NewDropDownControlItem;
                    PasteCell.ImageIndex = BEA.NewImageIndex;
                    if (AfterCommitPaste != null)
                    {
                        AfterCommitPaste(this, new iGAfterCommitEditEventArgs(
                            PasteCell.RowIndex, PasteCell.ColIndex));
                    }
                }
            }
        }

        private iGBeforeCommitEditEventArgs GetValueToPaste(iGCell PasteCell, CopiedCell CopCell)
        {
            // A null source value becomes an empty text and a null value with no drop-down item,
            // so pasting a blank cell clears the destination instead of being skipped.
            if (CopCell.Value == null)
            {
                return new iGBeforeCommitEditEventArgs(PasteCell.RowIndex, PasteCell.ColIndex,
                    string.Empty, null, PasteCell.ImageIndex, null, null);
            }

            // No custom logic is needed if types are equal
            // No custom logic is needed if not dealing with a DropDownCell
            if (CopCell.ValueType == iGridHelper.GetCellValueType(PasteCell)
                && CopCell.ValueType != null
                && iGridHelper.GetCellDropDownControl(PasteCell) == null 
                && !CopCell.HasDropDown)
            {
                return new iGBeforeCommitEditEventArgs(PasteCell.RowIndex, PasteCell.ColIndex,
                    CopCell.Text, CopCell.Value, PasteCell.ImageIndex, null, null);
            }

            return OnParseTextToPaste(PasteCell, CopCell.Text);
        }

        private iGBeforeCommitEditEventArgs OnParseTextToPaste(iGCell PasteCell, string Text)
        {
            ParseTextToPasteEventArgs ea = new ParseTextToPasteEventArgs(PasteCell.RowIndex, PasteCell.ColIndex, Text);
            if (ParseTextToPaste != null)
            {
                ParseTextToPaste(this, ea);
            }

            // The standard parser runs only when no handler set a result. A handler that returns
            // Handled or DoNotPaste fully replaces it.
            if (ea.Result == ParseTextToPasteEventArgs.ParseResult.NotHandled)
                StandardParseTextToPaste(PasteCell, ea);

            if (ea.Result == ParseTextToPasteEventArgs.ParseResult.Handled)
                return new iGBeforeCommitEditEventArgs(
                        PasteCell.RowIndex, PasteCell.ColIndex,
                        ea.TextToPaste, ea.NewValue, ea.NewImageIndex, ea.NewDropDownItem, null);

            // NotHandled after the standard parser, meaning the text could not be parsed, and
            // DoNotPaste both end up here as null, which TryCommitPaste treats as "leave the
            // cell".
            return null;
        }

        /// <summary>
        /// Standard logic for parsing a Text value into a replacement/paste value.
        /// This is the logic that is executed if ParseTextToPaste does not handle
        /// this event and set Result.
        /// </summary>
        /// <param name="PasteCell">Cell into which data is being pasted.</param>
        /// <param name="ea">ParseTextToPasteEventArgs containing the Text to be
        /// pasted. If this logic has to deal with a drop-down cell, the NewValue and
        /// NewImageIndex will be set appropriately.</param>
        public static void StandardParseTextToPaste(iGCell PasteCell, ParseTextToPasteEventArgs ea)
        {
            // Reset first so the result does not depend on what the caller left in ea. A cell type
            // outside the list below, or text that fails to parse, leaves NotHandled.
            ea.Result = ParseTextToPasteEventArgs.ParseResult.NotHandled; // PasteEA.Result is assumed to be NotHandled for logic below

            // If the cell has a drop-down control, try to find the appropriate value and set the event args appropriately
            IiGDropDownControl DropDownControl = iGridHelper.GetCellDropDownControl(PasteCell);
            Type ValueType = iGridHelper.GetCellValueType(PasteCell);
            bool TryGeneralParse = true; // When true, will attempt best method to use the string value supplied to get "real" value
            if (DropDownControl != null)
            {
                // This cell has a drop-down
                // Will try to use the displayed value to get the actual value
                // by searching through the drop-down entries to find a match

                object DropDownItem = DropDownControl.GetItemByText(ea.TextToPaste);
                if (DropDownItem != null)
                {
                    ea.NewValue = DropDownControl.GetItemValue(DropDownItem);
                    ea.NewDropDownItem = DropDownItem;

                    ea.NewImageIndex = DropDownControl.GetItemImageIndex(DropDownItem);
                    // An item without its own image (-1) keeps the cell's current image instead of
                    // clearing it.
                    if (ea.NewImageIndex == -1)
                        ea.NewImageIndex = PasteCell.ImageIndex;

                    ea.Result = ParseTextToPasteEventArgs.ParseResult.Handled;

                    TryGeneralParse = false; // Found in drop-down list, no need for other logic
                }
                else
                    TryGeneralParse = ValueType == typeof(string) && !iGridHelper.HasCellTypeFlag(PasteCell, iGCellTypeFlags.NoTextEdit);
                // TryGeneralParse if
                //     value type is a string AND this is not a drop-down-only cell
                // (doesn't search for paste value based on drop-down control)
                // (possible for PasteCell to not have a drop-down, but to copy from a cell and paste
                // into a cell that DOES have a drop-down, so only TryGeneralParse for this if
                // the drop-down isn't forced)
            }

            if (TryGeneralParse)
            {
                // Not found in drop-down: this could be a string, a number, etc.
                // in which case the value can parsed from the Text
                // Find the destination value if this is one of the standard value types for iGrid.

                object NewValue = null;

                // Don't have to parse every standard value in grid
                if (ValueType == typeof(string))
                {
                    // String cells take the text as it is, so an empty field becomes an empty
                    // string rather than failing to parse.
                    NewValue = ea.TextToPaste;
                }
                else if (ValueType == typeof(bool))
                {
                    bool bValue;
                    // The TryParse calls use the current culture, so decimal separators and date
                    // formats follow the user's locale. A failed parse leaves NewValue null and
                    // the cell untouched.
                    if (bool.TryParse(ea.TextToPaste, out bValue))
                        NewValue = bValue;
                }
                else if (ValueType == typeof(int))
                {
                    int iValue;
                    if (int.TryParse(ea.TextToPaste, out iValue))
                        NewValue = iValue;
                }
                else if (ValueType == typeof(float))
                {
                    float fValue;
                    if (float.TryParse(ea.TextToPaste, out fValue))
                        NewValue = fValue;
                }
                else if (ValueType == typeof(double))
                {
                    double dValue;
                    if (double.TryParse(ea.TextToPaste, out dValue))
                        NewValue = dValue;
                }
                else if (ValueType == typeof(DateTime))
                {
                    DateTime DTValue;
                    if (DateTime.TryParse(ea.TextToPaste, out DTValue))
                        NewValue = DTValue;
                }

                // NewValue stays null when the type is not one of the listed types or parsing
                // failed, so Result remains NotHandled.
                if (NewValue != null)
                {
                    ea.NewDropDownItem = null;
                    ea.NewImageIndex = PasteCell.ImageIndex;
                    ea.NewValue = NewValue;
                    ea.Result = ParseTextToPasteEventArgs.ParseResult.Handled;
                }
            }
        }

        /// <summary>
        /// For determining if "Paste" button should be displayed in menu options.
        /// </summary>
        public bool CanPasteRowsFromClipboard(iGrid grid)
        {
            if (grid == null)
                return false;

            // Check for copied rows
            if (GetRowsFromClipboard() != null)
                return true;

            // Is this a string beginning with RowType=?
            string sValue = GetStringFromClipboard();

            // Row paste is offered only for clipboard text in the row-type format, so ordinary
            // text does not enable "paste rows".
            return sValue != null && sValue.StartsWith(ROWTYPE_PREFIX);
        }

        public bool CanCopyCellsToClipboard(iGrid grid)
        {
            if (grid == null)
                return false;
            if (grid.SelectedCells.Count == 0)
                return false;
            foreach (iGCell cell in grid.SelectedCells) {
                if (cell.Col.Visible) {
                    return true;
                }
            }
            return false;
        }

        public bool CanPasteCellsFromClipboard(iGrid grid)
        {
            if (grid == null)
                return false;

            // With neither a selection nor a current cell there is no anchor to paste to.
            if (grid.SelectedCells.Count == 0 && grid.CurCell == null)
                return false;

            // Check for copied cells
            if (GetCellsFromClipboard() != null)
                return true;

            // Check for a string
            return GetStringFromClipboard() != null;
        }

        private static CopiedRowList GetRowsFromClipboard()
        {
            try
            {
                IDataObject data = Clipboard.GetDataObject();
                // GetDataObject can return data from any application; a format mismatch or failed
                // cast gives null, and clipboard access errors are swallowed and also give null.
                if (data.GetDataPresent(CopiedRowList.DataFormat.Name))
                    return data.GetData(CopiedRowList.DataFormat.Name) as CopiedRowList;
            }
            catch (System.Runtime.InteropServices.ExternalException)
            {
            }
            return null;
        }

        private static CopiedCellList GetCellsFromClipboard()
        {
            try
            {
                IDataObject data = Clipboard.GetDataObject();
                if (data.GetDataPresent(CopiedCellList.DataFormat.Name))
                    return data.GetData(CopiedCellList.DataFormat.Name) as CopiedCellList;
            }
            catch (System.Runtime.InteropServices.ExternalException)
            {
            }
            return null;
        }

        private static string GetStringFromClipboard()
        {
            try
            {
                IDataObject data = Clipboard.GetDataObject();
                if (data.GetDataPresent(typeof(string)))
                    return data.GetData(typeof(string)) as string;
            }
            catch (System.Runtime.InteropServices.ExternalException)
            {
            }
            return null;
        }

        public static void DoCopy(iGrid grid, bool allowRowCopy, string rowTypeForAllRows, Func<iGRow, string> getRowType)
        {
            // Whole-row copy is used only when enabled and rows are selected; otherwise the copy
            // falls back to the selected cells.
            if (!allowRowCopy || grid.SelectedRows.Count == 0) {
                if (grid.SelectedCells.Count > 0) {
                    iGridCopyPasteManager copyPasteMan = new iGridCopyPasteManager();
                    if (copyPasteMan.CanCopyCellsToClipboard(grid)) {
                        copyPasteMan.CopyCellsToClipboard(grid);
                    }
                }
            } else {
                if ((rowTypeForAllRows == null) && (getRowType == null)) {
                    throw new ArgumentException(
                        "When allowRowCopy is true, you must provide either rowTypeForAllRows or getRowType.");
                }

                iGridCopyPasteManager copyPasteMan = new iGridCopyPasteManager();
                var rows = new List<iGRow>();
                var rowTypes = new List<string>();
                for (int iSelRow = 0; iSelRow < grid.SelectedRows.Count; iSelRow++) {
                    iGRow grow = grid.SelectedRows[iSelRow];

                    // rowTypeForAllRows takes priority over getRowType. Rows whose type resolves
                    // to null are left out of the copy.
                    string rowType = rowTypeForAllRows ?? (getRowType != null ? getRowType(grow) : null);
                    if (rowType != null) {
                        rows.Add(grow);
                        rowTypes.Add(rowType);
                    }
                }
                if (rows.Count > 0)
                    copyPasteMan.CopyRowsToClipboard(rows, rowTypes);
            }
        }

        public static void DoPaste(bool insertRows, iGrid grid, bool allowRowCopy, Form parentForm,
            iGBeforeCommitEditEventHandler beforeCommitPaste, iGAfterCommitEditEventHandler afterCommitPaste,
            RequestRowForPasteHandler requestRowForPaste, AfterInsertCopiedRowHandler afterInsertCopiedRow)
        {
            grid.CommitEditCurCell();

            iGridCopyPasteManager copyPasteMan = new iGridCopyPasteManager();
            // Row paste is used when enabled and the clipboard holds rows or row-type text.
            // Otherwise insert mode shows a message, and plain mode falls back to cell paste.
            if (allowRowCopy && copyPasteMan.CanPasteRowsFromClipboard(grid)) {
                if (requestRowForPaste != null) {
                    copyPasteMan.RequestRowForPaste += requestRowForPaste.Invoke;
                }
                if (beforeCommitPaste != null) {
                    copyPasteMan.BeforeCommitPaste += beforeCommitPaste.Invoke;
                }
                if (afterCommitPaste != null) {
                    copyPasteMan.AfterCommitPaste += afterCommitPaste.Invoke;
                }
                if (afterInsertCopiedRow != null) {
                    copyPasteMan.AfterInsertCopiedRow += afterInsertCopiedRow.Invoke;
                }
                copyPasteMan.PasteRowsFromClipboard(grid, insertRows);
                // The handlers are detached after use, although copyPasteMan is local and
                // discarded anyway.
                if (requestRowForPaste != null) {
                    copyPasteMan.RequestRowForPaste -= requestRowForPaste.Invoke;
                }
                if (beforeCommitPaste != null) {
                    copyPasteMan.BeforeCommitPaste -= beforeCommitPaste.Invoke;
                }
                if (afterCommitPaste != null) {
                    copyPasteMan.AfterCommitPaste -= afterCommitPaste.Invoke;
                }
                if (afterInsertCopiedRow != null) {
                    copyPasteMan.AfterInsertCopiedRow -= afterInsertCopiedRow.Invoke;
                }
            } else {
                if (insertRows) {
                    MessageBox.Show(parentForm, TemplatesLogicCore.Strings.NotCopiedAnyFullRows, parentForm.Text ?? string.Empty);
                    return;
                } else if (copyPasteMan.CanPasteCellsFromClipboard(grid)) {
                    if (beforeCommitPaste != null) {
                        copyPasteMan.BeforeCommitPaste += beforeCommitPaste.Invoke;
                    }
                    if (afterCommitPaste != null) {
                        copyPasteMan.AfterCommitPaste += afterCommitPaste.Invoke;
                    }

                    copyPasteMan.PasteCellsFromClipboard(grid);

                    if (beforeCommitPaste != null) {
                        copyPasteMan.BeforeCommitPaste -= beforeCommitPaste.Invoke;
                    }
                    if (afterCommitPaste != null) {
                        copyPasteMan.AfterCommitPaste -= afterCommitPaste.Invoke;
                    }
                }
            }
        }

        #region Nested Classes

        /// <summary>
        /// Stores a list of CopiedCell objects and has methods for converting
        /// the CopiedCells to text. Format is specifically set by
        /// CopiedCellList.DataFormat.
        /// </summary>
        [Serializable]
        private class CopiedCellList : List<CopiedCell>
        {
            /// <summary>
            /// Format to use when copying CopiedCellList objects to/from the Clipboard.
            /// </summary>
            public static DataFormats.Format DataFormat;

            static CopiedCellList() {
                DataFormat = DataFormats.GetFormat(typeof(CopiedCellList).FullName);
            }

            public CopiedCellList()
                : base()
            {
            }

            public CopiedCellList(int capacity)
                : base(capacity)
            {
            }

            public CopiedCellList(IEnumerable<CopiedCell> collection)
                : base(collection)
            {
            }

            /// <summary>
            /// Determines if all CopiedCell objects are in the same row.
            /// </summary>
            public bool IsSingleRow()
            {
                // Zero or one cell counts as a single row.
                if (this.Count > 1)
                {
                    int iFirstRow = this[0].RelativeRowIndex;
                    for (int iCell = 1; iCell < this.Count; iCell++)
                    {
                        if (iFirstRow != this[iCell].RelativeRowIndex)
                            return false;
                    }
                }
                return true;
            }

            /// <summary>
            /// Determines if all CopiedCell objects are in the same column.
            /// </summary>
            public bool IsSingleColumn()
            {
                if (this.Count > 1)
                {
                    int iFirstCol = this[0].RelativeVisColOrder;
                    for (int iCell = 1; iCell < this.Count; iCell++)
                    {
                        if (iFirstCol != this[iCell].RelativeVisColOrder)
                            return false;
                    }
                }
                return true;
            }

            /// <summary>
            /// Creates a string based on all of the CopiedCell objects, their text, and their
            /// relative positions.
            /// </summary>
            public override string ToString()
            {
                // The text form is a dense rectangle spanning the offset range. Gaps in the
                // selection become empty fields, so tabs keep positions. Example: cells at (0,0)
                // and (1,2) give 2 lines with 3 fields each.
                if (this.Count == 0)
                    return string.Empty;

                int iMinRow = this[0].RelativeRowIndex;
                int iMinCol = this[0].RelativeVisColOrder;
                int iMaxRow = iMinRow;
                int iMaxCol = iMinCol;
                // Determine corner coordinates of stored data
                for (int i = 1; i < this.Count; i++)
                {
                    if (this[i].RelativeRowIndex < iMinRow)
                        iMinRow = this[i].RelativeRowIndex;
                    if (this[i].RelativeVisColOrder < iMinCol)
                        iMinCol = this[i].RelativeVisColOrder;
                    if (this[i].RelativeRowIndex > iMaxRow)
                        iMaxRow = this[i].RelativeRowIndex;
                    if (this[i].RelativeVisColOrder > iMaxCol)
                        iMaxCol = this[i].RelativeVisColOrder;
                }
                int iRowCount = iMaxRow - iMinRow + 1;
                int iColCount = iMaxCol - iMinCol + 1;

                // Fill array, even if empty spots remain
                string[,] data = new string[iRowCount, iColCount];
                foreach (CopiedCell cc in this)
                {
                    data[cc.RelativeRowIndex - iMinRow, cc.RelativeVisColOrder - iMinCol] = cc.Text;
                }
                // Convert array to string using Tabs and line-breaks
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                for (int iRow = 0; iRow < iRowCount; iRow++)
                {
                    sb.Append(data[iRow, 0]);
                    for (int iCol = 1; iCol < iColCount; iCol++)
                    {
                        sb.Append('\t');
                        sb.Append(data[iRow, iCol]);
                    }
                    // Each row ends with a line break, including the last one. Row paste relies on
                    // this to end a row-type line.
                    sb.AppendLine();
                }
                return sb.ToString();
            }

            public string ToCSV()
            {
                if (this.Count == 0)
                    return string.Empty;

                int iMinRow = this[0].RelativeRowIndex;
                int iMinCol = this[0].RelativeVisColOrder;
                int iMaxRow = iMinRow;
                int iMaxCol = iMinCol;
                // Determine corner coordinates of stored data
                for (int i = 1; i < this.Count; i++)
                {
                    if (this[i].RelativeRowIndex < iMinRow)
                        iMinRow = this[i].RelativeRowIndex;
                    if (this[i].RelativeVisColOrder < iMinCol)
                        iMinCol = this[i].RelativeVisColOrder;
                    if (this[i].RelativeRowIndex > iMaxRow)
                        iMaxRow = this[i].RelativeRowIndex;
                    if (this[i].RelativeVisColOrder > iMaxCol)
                        iMaxCol = this[i].RelativeVisColOrder;
                }
                int iRowCount = iMaxRow - iMinRow + 1;
                int iColCount = iMaxCol - iMinCol + 1;

                // Fill array, even if empty spots remain
                string[,] data = new string[iRowCount, iColCount];
                foreach (CopiedCell cc in this)
                {
                    data[cc.RelativeRowIndex - iMinRow, cc.RelativeVisColOrder - iMinCol] = cc.Text;
                }
                // Convert array to string using commas and line-breaks
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                for (int iRow = 0; iRow < iRowCount; iRow++)
                {
                    // Every field is quoted but embedded quotes are not doubled, so text
                    // containing a quote produces CSV that other readers may split differently.
                    sb.Append("\"" + data[iRow, 0] + "\"");
                    for (int iCol = 1; iCol < iColCount; iCol++)
                    {
                        sb.Append(',');
                        sb.Append("\"" + data[iRow, iCol] + "\"");
                    }
                    sb.AppendLine();
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Stores relative row/col coordinate for the copied cell and some
        /// info about the copied cell for determining if conversion (IiGDropDownControl)
        /// is needed before pasting.
        /// </summary>
        [Serializable]
        private class CopiedCell
        {
            private int m_iRelativeRowIndex;
            private int m_iRelativeVisColOrder;
            private Type m_oValueType;
            private object m_oValue;
            private string m_sText;
            private bool m_bHasDropDown;

            public int RelativeRowIndex
            {
                get
                {
                    return m_iRelativeRowIndex;
                }
            }

            public int RelativeVisColOrder
            {
                get
                {
                    return m_iRelativeVisColOrder;
                }
            }

            public Type ValueType
            {
                get
                {
                    return m_oValueType;
                }
            }

            public object Value
            {
                get
                {
                    return m_oValue;
                }
            }

            public string Text
            {
                get
                {
                    return m_sText;
                }
            }

            public bool HasDropDown
            {
                get
                {
                    return m_bHasDropDown;
                }
            }

            public CopiedCell(iGCell CurrentCell, iGCell CellToCopy)
            {
                // Row offsets are taken in visible-row terms, so hidden rows between copied cells
                // do not widen the gap when it is pasted with SkipInvisibleRows.
                int iCurRow = iGridHelper.GetVisibleRowIndex(CurrentCell.Row);
                int iCopyRow = iGridHelper.GetVisibleRowIndex(CellToCopy.Row);
                // Relative to the anchor cell, which for a cell copy is the upper-left selected
                // cell. Offsets are therefore zero or more in normal use; negative values are
                // still handled by the min/max scan in ToString.
                m_iRelativeRowIndex = iCopyRow - iCurRow;

                m_oValueType = iGridHelper.GetCellValueType(CellToCopy);
                m_oValue = CellToCopy.Value;
                m_sText = CellToCopy.Text;
                m_bHasDropDown = iGridHelper.GetCellDropDownControl(CellToCopy) != null;

                // Column offsets use visible display order, so they match GetCellToPaste, which
                // turns the offset back into a column through the same ordering.
                int iCurCol = iGridHelper.GetColumnVisibleOrder(CurrentCell.Col);
                int iCopyCol = iGridHelper.GetColumnVisibleOrder(CellToCopy.Col);
                m_iRelativeVisColOrder = iCopyCol - iCurCol;
            }

            public iGCell GetCellToPaste(iGCell CurrentCell, bool CheckEditable, bool SkipInvisibleRows)
            {
                // The target column is found by visible display order plus the stored offset, not
                // by column index, so reordered or hidden columns still line up with the source
                // layout. A position outside the visible columns gives null and the cell is
                // skipped.
                int iStartCol = iGridHelper.GetColumnVisibleOrder(CurrentCell.Col) + m_iRelativeVisColOrder;
                iGCol startCol = iGridHelper.GetColumnFromVisibleOrder(CurrentCell.Grid, iStartCol);
                if (startCol == null)
                    return null;

                // With SkipInvisibleRows the walk starts at the anchor row itself and counts
                // m_iRelativeRowIndex visible rows forward below, so hidden rows are stepped over
                // instead of being hit by a fixed offset. Without it the raw offset is added, and
                // hidden rows in between still count.
                int iRow = (SkipInvisibleRows ? CurrentCell.RowIndex : CurrentCell.RowIndex + m_iRelativeRowIndex);
                if (iRow < 0 || CurrentCell.Grid.Rows.Count <= iRow)
                    return null;
                iGCell row = startCol.Cells[iRow];
                if (SkipInvisibleRows)
                {
                    bool foundRow = false;
                    // Each visible row passed before the target uses up one step of the offset; a
                    // hidden row moves iRow on but does not use one. Example: offset 2 with grid
                    // rows 5 visible, 6 hidden, 7 visible and 8 visible, starting at 5, ends on
                    // row 8.
                    int remainingRows = m_iRelativeRowIndex;
                    while (!foundRow) {
                        if (!row.Row.Visible) {
                            iRow += 1;
                        } else if (remainingRows > 0) {
                            remainingRows -= 1;
                            iRow += 1;
                        } else {
                            foundRow = true;
                        }
                        // Running past the last grid row while looking for a visible target gives
                        // null, so that copied cell is dropped rather than wrapped or clamped.
                        if (iRow >= CurrentCell.Grid.Rows.Count) {
                            return null;
                        }
                        row = startCol.Cells[iRow];
                    }
                }
                else
                    row = startCol.Cells[iRow];

                // Locked destination cells give null here, so the caller never commits a value to
                // them.
                if (CheckEditable)
                {
                    if (!iGridHelper.IsCellUnlocked(row))
                        return null;
                }

                return row;
            }
        }

        /// <summary>
        /// Stores a row type and list of CopiedCell objects.
        /// </summary>
        [Serializable]
        private class CopiedRow
        {
            private string m_sRowType;
            private CopiedCellList m_lCopiedCells;

            public CopiedRow(string RowType, iGRow Row)
            {
                m_sRowType = RowType;
                // A null row type becomes empty so the text form still writes a bare "RowType="
                // marker.
                if (m_sRowType == null)
                    m_sRowType = string.Empty;

                // Only visible cells are kept, each stored relative to the first visible one, so
                // offsets are 0, 1, 2... in display order.
                List<iGCell> lVisCells = iGridHelper.GetVisibleCellsInDisplayOrder(Row);
                m_lCopiedCells = new CopiedCellList(lVisCells.Count);
                if (lVisCells.Count > 0)
                {
                    iGCell CurCell = lVisCells[0];
                    foreach (iGCell cell in lVisCells)
                    {
                        m_lCopiedCells.Add(new CopiedCell(CurCell, cell));
                    }
                }
            }

            public string RowType
            {
                get
                {
                    return m_sRowType;
                }
            }

            public CopiedCellList CopiedCells
            {
                get
                {
                    return m_lCopiedCells;
                }
            }
        }

        [Serializable]
        private class CopiedRowList : List<CopiedRow>
        {
            public static DataFormats.Format DataFormat;

            static CopiedRowList() {
                DataFormat = DataFormats.GetFormat(typeof (CopiedRowList).FullName);
            }

            public CopiedRowList() : base()
            {
            }

            public CopiedRowList(int capacity) : base(capacity)
            {
            }

            public CopiedRowList(IEnumerable<CopiedRow> collection) : base(collection)
            {
            }

            /// <summary>
            /// Creates a string based on all of the CopiedRow objects, their type, and
            /// their CopiedCell objects.
            /// </summary>
            public override string ToString()
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                foreach (CopiedRow row in this)
                {
                    // Each row is written as "RowType=<type>", then a tab and the cells' text,
                    // which already ends in a line break; a row with no cells gets its line break
                    // here. Text row paste parses this layout back.
                    sb.Append(ROWTYPE_PREFIX + row.RowType);
                    if (row.CopiedCells.Count > 0)
                    {
                        sb.Append('\t');
                        sb.Append(row.CopiedCells.ToString());
                    }
                    else
                    {
                        sb.AppendLine();
                    }
                }
                return sb.ToString();
            }

            public string ToCSV()
            {
                System.Text.StringBuilder sb = new System.Text.StringBuilder();
                foreach (CopiedRow row in this)
                {
                    sb.Append("\"" + ROWTYPE_PREFIX + row.RowType + "\"");
                    if (row.CopiedCells.Count > 0)
                    {
                        sb.Append(',');
                        sb.Append(row.CopiedCells.ToCSV());
                    }
                    else
                    {
                        sb.AppendLine();
                    }
                }
                return sb.ToString();
            }
        }
        #endregion
    }
}
