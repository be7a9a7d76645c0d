// Members of the iGrid stand-in's row (see iGrid.cs) that TorraTo's workflow tasks tab uses: a group
// row made by iGrid.Group, its text and whether its group's rows are shown.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRow
    {
        private bool m_bExpanded = true;

        internal bool IsGroupRow { get; set; }

        /// <summary>A group row's text: the cell of the grid's row text column.</summary>
        public iGCell RowTextCell
        {
            get { return new iGCell(Grid, m_oRow.Cells[Grid.RowTextCol.Index]); }
        }

        /// <summary>A group row collapsed hides the rows of its group.</summary>
        public bool Expanded
        {
            get { return m_bExpanded; }
            set
            {
                m_bExpanded = value;
                DataGridView grid = m_oRow.DataGridView;
                for (int i = m_oRow.Index + 1; i < grid.Rows.Count && ((iGRow)grid.Rows[i].Tag).Level > Level; i++)
                {
                    grid.Rows[i].Visible = value;
                }
            }
        }
    }
}
