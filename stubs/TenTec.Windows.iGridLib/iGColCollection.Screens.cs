// Members of the iGrid stand-in's columns (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
using System;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGColCollection
    {
        /// <summary>A text column headed by the text; the header learns its grid here, as its cells are the columns' header cells.</summary>
        public iGCol Add(string text)
        {
            return Add(text, m_oOwner.DefaultCol);
        }

        /// <summary>A text column headed by the text, its header aligned as the pattern's header style says; the frozen area holds it where its index falls.</summary>
        public iGCol Add(string text, iGColPattern pattern)
        {
            DataGridViewColumn column = NewTextColumn(pattern.Key, text);
            if (pattern.ColHdrStyle != null)
                column.HeaderCell.Style.Alignment = (DataGridViewContentAlignment)Enum.Parse(typeof(DataGridViewContentAlignment), pattern.ColHdrStyle.TextAlign.ToString());
            m_oOwner.Grid.Columns.Add(column);
            m_oOwner.FrozenArea.Freeze(column);
            m_oOwner.Header.Owner = m_oOwner;
            return iGCol.Of(m_oOwner, column);
        }

        public void Clear()
        {
            m_oOwner.Grid.Columns.Clear();
        }

        /// <summary>Each column as wide as its widest cell's or header's text.</summary>
        public void AutoWidth()
        {
            m_oOwner.Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        }
    }
}
