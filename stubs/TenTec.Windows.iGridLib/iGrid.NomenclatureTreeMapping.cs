// Members of the iGrid stand-in (see iGrid.cs) that WeltaRiaEditor.Screens's nomenclature product tree mapping calls:
// header rows added above the columns' own (row 0), their cells kept by the header and drawn over
// the columns they span, the tree column's cells drawn indented by their row's level after the row's
// tree button, cell text alignment and word wrap, columns made from a pattern and removed by index.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    /// <summary>How a cell's text is laid out.</summary>
    [Flags]
    public enum iGStringFormatFlags
    {
        None = 0,
        WordWrap = 1
    }

    /// <summary>The header's rows, row 0 being the columns' own.</summary>
    public class iGHeaderRowCollection
    {
        private readonly iGHeader m_oHeader;
        private readonly List<iGHeaderRow> m_lRows = new List<iGHeaderRow>();

        internal iGHeaderRowCollection(iGHeader header)
        {
            m_oHeader = header;
            m_lRows.Add(new iGHeaderRow(header));
        }

        public int Count
        {
            get { return m_lRows.Count; }
        }

        public iGHeaderRow this[int index]
        {
            get { return m_lRows[index]; }
        }

        public iGHeaderRow Add()
        {
            iGHeaderRow row = new iGHeaderRow(m_oHeader);
            m_lRows.Add(row);
            return row;
        }
    }

    public partial class iGHeader
    {
        private readonly Dictionary<Tuple<int, int>, DataGridViewCell> m_dUpperCells = new Dictionary<Tuple<int, int>, DataGridViewCell>();

        private bool m_bPaintingHooked;

        /// <summary>The cell of an added header row over the column, made when first asked for; the grid's
        /// column headers then grow a line a header row and draw the added rows' cells.</summary>
        internal DataGridViewCell UpperCell(int rowIndex, int colIndex)
        {
            if (rowIndex >= Rows.Count)
                throw new ArgumentOutOfRangeException("rowIndex");
            Tuple<int, int> key = Tuple.Create(rowIndex, colIndex);
            DataGridViewCell cell;
            if (!m_dUpperCells.TryGetValue(key, out cell))
            {
                cell = new DataGridViewTextBoxCell();
                m_dUpperCells.Add(key, cell);
            }
            if (!m_bPaintingHooked)
            {
                m_bPaintingHooked = true;
                Owner.Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
                Owner.Grid.ColumnHeadersHeight = Owner.Grid.ColumnHeadersHeight * Rows.Count;
                Owner.Grid.CellPainting += OnGridCellPainting;
            }
            return cell;
        }

        /// <summary>A column's header: its own text in the bottom line; above it, each added row's cell that
        /// covers the column, its text centred over all the columns it spans.</summary>
        private void OnGridCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex != -1 || e.ColumnIndex < 0)
                return;
            DataGridView grid = Owner.Grid;
            Rectangle bounds = e.CellBounds;
            int lineHeight = bounds.Height / Rows.Count;
            e.PaintBackground(bounds, false);
            Rectangle own = new Rectangle(bounds.X, bounds.Bottom - lineHeight, bounds.Width, lineHeight);
            TextRenderer.DrawText(e.Graphics, Convert.ToString(e.FormattedValue), e.CellStyle.Font, own, e.CellStyle.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
            foreach (KeyValuePair<Tuple<int, int>, DataGridViewCell> upper in m_dUpperCells)
            {
                int start = upper.Key.Item2;
                iGCell cell = new iGCell(Owner, upper.Value);
                if (start > e.ColumnIndex || start + Math.Max(cell.SpanCols, 1) <= e.ColumnIndex || start >= grid.Columns.Count)
                    continue;
                int left = bounds.X, width = 0;
                for (int c = start; c < Math.Min(start + Math.Max(cell.SpanCols, 1), grid.Columns.Count); c++)
                {
                    if (c < e.ColumnIndex)
                        left -= grid.Columns[c].Width;
                    width += grid.Columns[c].Width;
                }
                Rectangle span = new Rectangle(left, bounds.Bottom - lineHeight * (upper.Key.Item1 + 1), width, lineHeight);
                e.Graphics.SetClip(bounds);
                TextRenderer.DrawText(e.Graphics, Convert.ToString(cell.Value), e.CellStyle.Font, span, e.CellStyle.ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                e.Graphics.DrawLine(SystemPens.ControlDark, bounds.X, span.Bottom - 1, bounds.Right, span.Bottom - 1);
                e.Graphics.ResetClip();
            }
            e.Handled = true;
        }
    }

    public partial class iGrid
    {
        /// <summary>A cell of the tree column: its text indented by its row's level, after a box showing + or -
        /// where the row's tree button shows (Visible, or VisibleWhenAppropriate over rows of a deeper level).</summary>
        private void OnGridTreeCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex < 0 || TreeCol == null || e.ColumnIndex != TreeCol.Index || !(m_oGrid.Rows[e.RowIndex].Tag is iGRow))
                return;
            iGRow row = Rows[e.RowIndex];
            bool selected = (e.State & DataGridViewElementStates.Selected) != 0;
            Rectangle bounds = e.CellBounds;
            e.PaintBackground(bounds, selected);
            if (selected)
            {
                using (Brush brush = new SolidBrush(e.CellStyle.SelectionBackColor))
                    e.Graphics.FillRectangle(brush, bounds.X, bounds.Y, bounds.Width - 1, bounds.Height - 1);
            }
            Rectangle box = new Rectangle(bounds.X + 4 + row.Level * 16, bounds.Y + (bounds.Height - 9) / 2, 8, 8);
            bool below = e.RowIndex + 1 < Rows.Count && Rows[e.RowIndex + 1].Level > row.Level;
            if (row.TreeButton == iGTreeButtonState.Visible || (row.TreeButton == iGTreeButtonState.VisibleWhenAppropriate && below))
            {
                e.Graphics.DrawRectangle(SystemPens.ControlDark, box);
                e.Graphics.DrawLine(SystemPens.ControlText, box.X + 2, box.Y + 4, box.Right - 2, box.Y + 4);
                if (!row.Expanded)
                    e.Graphics.DrawLine(SystemPens.ControlText, box.X + 4, box.Y + 2, box.X + 4, box.Bottom - 2);
            }
            Rectangle text = new Rectangle(box.Right + 4, bounds.Y, Math.Max(bounds.Right - box.Right - 4, 0), bounds.Height);
            TextRenderer.DrawText(e.Graphics, Convert.ToString(e.FormattedValue), e.CellStyle.Font, text, selected ? e.CellStyle.SelectionForeColor : e.CellStyle.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
            e.Handled = true;
        }
    }

    public partial class iGCell
    {
        /// <summary>The number of columns the cell covers, its own first.</summary>
        public int SpanCols
        {
            get { return State.SpanCols; }
            set { State.SpanCols = value; }
        }

        public iGContentAlignment TextAlign
        {
            get { iGContentAlignment eAlign; return Enum.TryParse(m_oCell.Style.Alignment.ToString(), out eAlign) ? eAlign : default(iGContentAlignment); }
            set { m_oCell.Style.Alignment = (DataGridViewContentAlignment)Enum.Parse(typeof(DataGridViewContentAlignment), value.ToString()); }
        }

        public iGStringFormatFlags TextFormatFlags
        {
            get { return m_oCell.Style.WrapMode == DataGridViewTriState.True ? iGStringFormatFlags.WordWrap : iGStringFormatFlags.None; }
            set { m_oCell.Style.WrapMode = (value & iGStringFormatFlags.WordWrap) != 0 ? DataGridViewTriState.True : DataGridViewTriState.NotSet; }
        }
    }

    public partial class iGCellStyle
    {
        /// <summary>Where the text stands in the cell; a column made from a pattern aligns its cells so.</summary>
        public iGContentAlignment TextAlign { get; set; }
    }

    public partial class iGColPattern
    {
        /// <summary>A copy with the same settings; its styles are the same objects until others are set.</summary>
        public iGColPattern Clone()
        {
            return (iGColPattern)MemberwiseClone();
        }
    }

    public partial class iGColCollection
    {
        /// <summary>A text column at the end made from the pattern: its key, header, width, a copy of its cell style, its cells aligned as that style says.</summary>
        public iGCol Add(iGColPattern pattern)
        {
            DataGridViewColumn column = NewTextColumn(pattern.Key, pattern.Text);
            if (pattern.Width > 0)
                column.Width = pattern.Width;
            m_oOwner.Grid.Columns.Add(column);
            m_oOwner.FrozenArea.Freeze(column);
            iGCol col = iGCol.Of(m_oOwner, column);
            col.ApplyPattern(pattern);
            col.CellStyle = pattern.CellStyle == null ? new iGCellStyle(false) : pattern.CellStyle.Clone();
            column.DefaultCellStyle.Alignment = (DataGridViewContentAlignment)Enum.Parse(typeof(DataGridViewContentAlignment), col.CellStyle.TextAlign.ToString());
            m_oOwner.Header.Owner = m_oOwner;
            m_oOwner.HookColStyles();
            return col;
        }

        public void RemoveAt(int index)
        {
            m_oOwner.Grid.Columns.RemoveAt(index);
        }
    }
}
