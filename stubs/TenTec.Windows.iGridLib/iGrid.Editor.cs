// Members of the iGrid stand-in (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question assignment and
// nomenclature mapping report call: the current cell's change, the row header, and the settings
// of a column's cell style that a typed text meets (the drop-down's item of that text, the cell's
// own drop-down first, the value type, what an empty text stands for); a drop-down value shows as
// its item's text; a check cell's edit toggles its value.
using System;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGrid
    {
        private EventHandler m_oCurCellChanged;
        private iGRowHeader m_oRowHeader;
        private bool m_bColStylesHooked;

        /// <summary>Raised when another cell becomes current.</summary>
        public event EventHandler CurCellChanged
        {
            add
            {
                if (m_oCurCellChanged == null)
                    m_oGrid.CurrentCellChanged += OnGridCurrentCellChanged;
                m_oCurCellChanged += value;
            }
            remove { m_oCurCellChanged -= value; }
        }

        public iGRowHeader RowHeader
        {
            get { return m_oRowHeader ?? (m_oRowHeader = new iGRowHeader(m_oGrid)); }
        }

        private void OnGridCurrentCellChanged(object sender, EventArgs e)
        {
            m_oCurCellChanged?.Invoke(this, e);
        }

        /// <summary>Once: the columns' cell styles take part in parsing and showing their cells' values.</summary>
        internal void HookColStyles()
        {
            if (m_bColStylesHooked)
                return;
            m_bColStylesHooked = true;
            m_oGrid.CellParsing += OnGridCellParsing;
            m_oGrid.CellFormatting += OnGridCellFormatting;
            m_oGrid.CellBeginEdit += OnGridCellBeginEdit;
        }

        /// <summary>A check cell (its own style's type) is not typed in: the edit that begins toggles it, as a click on a box does.</summary>
        private void OnGridCellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            DataGridViewCell cell = m_oGrid.Rows[e.RowIndex].Cells[e.ColumnIndex];
            if (new iGCell(this, cell).Type != iGCellType.Check)
                return;
            e.Cancel = true;
            cell.Value = !(cell.Value is bool && (bool)cell.Value);
        }

        private void OnGridCellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            iGCellStyle style = iGCol.Of(this, m_oGrid.Columns[e.ColumnIndex]).CellStyle;
            string text = Convert.ToString(e.Value);
            if (style == null)
                return;
            if (text.Length == 0)
            {
                if (style.EmptyStringAs == iGEmptyStringAs.NotSet)
                    return;
                e.Value = style.EmptyStringAs == iGEmptyStringAs.DBNull ? DBNull.Value : null;
            }
            else if (new iGCell(this, m_oGrid.Rows[e.RowIndex].Cells[e.ColumnIndex]).DropDownList() is iGDropDownList list)
            {
                iGDropDownListItem item = list.GetItemByText(text) as iGDropDownListItem;
                if (item == null)
                    return;
                e.Value = item.Value;
            }
            else if (style.ValueType != null && style.ValueType != typeof(string))
            {
                try
                {
                    e.Value = Convert.ChangeType(text, style.ValueType);
                }
                catch (FormatException)
                {
                    return;
                }
                catch (OverflowException)
                {
                    return;
                }
            }
            else
                return;
            e.ParsingApplied = true;
        }

        private void OnGridCellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || e.Value == null)
                return;
            iGDropDownListItem item = !(new iGCell(this, m_oGrid.Rows[e.RowIndex].Cells[e.ColumnIndex]).DropDownList() is iGDropDownList list) ? null : list.GetItemByValue(e.Value, false) as iGDropDownListItem;
            if (item != null)
            {
                e.Value = item.Text;
                e.FormattingApplied = true;
            }
        }

        /// <summary>
        /// The stand-in's text cell: a commit's text is parsed as the grid's column styles say (Mono's grid
        /// parses it through the cell alone and raises no CellParsing), else as a text cell parses it.
        /// </summary>
        internal class TextCell : DataGridViewTextBoxCell
        {
            public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, System.ComponentModel.TypeConverter formattedValueTypeConverter, System.ComponentModel.TypeConverter valueTypeConverter)
            {
                DataGridViewCellParsingEventArgs e = new DataGridViewCellParsingEventArgs(RowIndex, ColumnIndex, formattedValue, ValueType, cellStyle);
                iGrid grid = DataGridView == null ? null : DataGridView.Parent as iGrid;
                if (grid != null && grid.m_bColStylesHooked)
                    grid.OnGridCellParsing(DataGridView, e);
                return e.ParsingApplied ? e.Value : base.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter);
            }
        }
    }

    /// <summary>The row headers at the grid's left, whose click is RowHdrClick.</summary>
    public class iGRowHeader
    {
        private readonly DataGridView m_oGrid;

        internal iGRowHeader(DataGridView grid)
        {
            m_oGrid = grid;
        }

        public bool Visible
        {
            get { return m_oGrid.RowHeadersVisible; }
            set { m_oGrid.RowHeadersVisible = value; }
        }
    }

    /// <summary>What a cell's empty text is stored as; NotSet keeps the text.</summary>
    public enum iGEmptyStringAs
    {
        NotSet,
        Null,
        DBNull,
        NullText
    }

    /// <summary>Which header parts light up under the mouse; the stand-in's headers never do.</summary>
    public enum iGHdrHotTrackFlags
    {
        None
    }

    /// <summary>When a row shows the button that expands or collapses the rows below it.</summary>
    public enum iGTreeButtonState
    {
        Hidden,
        VisibleWhenAppropriate,
        Visible,
        Expanded,
        Collapsed
    }
}
