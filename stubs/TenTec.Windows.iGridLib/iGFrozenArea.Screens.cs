// Stand-in for 10Tec iGrid's frozen area (see iGrid.cs): the number of columns on the left that
// stay in place while the grid scrolls.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public class iGFrozenArea
    {
        private readonly iGrid m_oOwner;
        private int m_iColCount;

        internal iGFrozenArea(iGrid owner)
        {
            m_oOwner = owner;
        }

        public int ColCount
        {
            get { return m_iColCount; }
            set
            {
                m_iColCount = value;
                foreach (DataGridViewColumn column in m_oOwner.Grid.Columns)
                    Freeze(column);
            }
        }

        /// <summary>The line at the frozen columns' edge.</summary>
        public iGPenStyle ColsEdge { get; } = new iGPenStyle(System.Drawing.SystemColors.ControlDark, 1, System.Drawing.Drawing2D.DashStyle.Solid);

        internal void Freeze(DataGridViewColumn column)
        {
            column.Frozen = column.Index < m_iColCount;
        }
    }
}
