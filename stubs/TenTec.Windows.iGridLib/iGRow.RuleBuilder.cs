// Members of the iGrid stand-in's row (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's grid helpers call: its place,
// its level in a tree of rows, and moving it.
using System.Collections.Generic;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRow
    {
        public int Index
        {
            get { return m_oRow.Index; }
        }

        /// <summary>The row's depth in a tree of rows: 0 for a root row.</summary>
        public int Level { get; set; }

        public iGrid Grid
        {
            get { return (iGrid)m_oRow.DataGridView.Parent; }
        }

        /// <summary>Moves the row to stand before the row now at the given index (the row count
        /// puts it last); its selected cells stay selected.</summary>
        public void Move(int index)
        {
            DataGridView grid = m_oRow.DataGridView;
            int from = m_oRow.Index;
            List<int> selected = new List<int>();
            foreach (DataGridViewCell cell in m_oRow.Cells)
            {
                if (cell.Selected)
                {
                    selected.Add(cell.ColumnIndex);
                }
            }
            grid.Rows.RemoveAt(from);
            grid.Rows.Insert(index > from ? index - 1 : index, m_oRow);
            foreach (int col in selected)
            {
                m_oRow.Cells[col].Selected = true;
            }
        }

        /// <summary>Scrolls the grid so that the row is shown.</summary>
        public void EnsureVisible()
        {
            DataGridView grid = m_oRow.DataGridView;
            if (m_oRow.Visible && !m_oRow.Displayed && grid.DisplayedRowCount(false) > 0)
            {
                grid.FirstDisplayedScrollingRowIndex = m_oRow.Index;
            }
        }
    }
}
