// Members of the iGrid stand-in's columns (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question assignment
// and nomenclature mapping report call.
using System;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGColCollection
    {
        /// <summary>Adds the number of text columns made from the grid's default column: its sorting
        /// and a copy of its cell style each, its header alignment; their cell styles then take part
        /// in editing (see iGrid.Editor.cs).</summary>
        public void AddRange(int count)
        {
            iGColPattern pattern = m_oOwner.DefaultCol;
            for (int i = 0; i < count; i++)
            {
                DataGridViewColumn column = NewTextColumn(null, null);
                if (pattern.ColHdrStyle != null)
                    column.HeaderCell.Style.Alignment = (DataGridViewContentAlignment)Enum.Parse(typeof(DataGridViewContentAlignment), pattern.ColHdrStyle.TextAlign.ToString());
                m_oOwner.Grid.Columns.Add(column);
                iGCol col = iGCol.Of(m_oOwner, column);
                col.ApplyPattern(pattern);
                col.CellStyle = pattern.CellStyle == null ? new iGCellStyle(false) : pattern.CellStyle.Clone();
            }
            m_oOwner.Header.Owner = m_oOwner;
            m_oOwner.HookColStyles();
            m_oOwner.ApplyAutoWidth();
        }
    }
}
