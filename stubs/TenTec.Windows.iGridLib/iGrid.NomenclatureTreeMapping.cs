// Members of the iGrid stand-in (see iGrid.cs) that 239's nomenclature product tree mapping calls:
// header rows added above the columns' own (row 0), whose cells the header keeps (the stand-in
// draws row 0 only), a header cell spanning columns, cell text alignment and word wrap, columns
// made from a pattern and removed by index.
using System;
using System.Collections.Generic;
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

        /// <summary>The cell of an added header row over the column, made when first asked for.</summary>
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
            return cell;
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
