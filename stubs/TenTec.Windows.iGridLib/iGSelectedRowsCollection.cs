// Stand-in for 10Tec iGrid's selected rows (see iGrid.cs).
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGSelectedRowsCollection
    {
        private readonly iGrid m_oOwner;

        internal iGSelectedRowsCollection(iGrid owner)
        {
            m_oOwner = owner;
        }

        /// <summary>The rows that are selected, or in row mode hold a selected cell (in cell mode
        /// selected cells select no row, as the callers' copy and delete expect).</summary>
        public int Count
        {
            get
            {
                int nCount = 0;
                foreach (DataGridViewRow row in m_oOwner.Grid.Rows)
                {
                    if (row.Selected || (m_oOwner.RowMode && IsAnyCellSelected(row)))
                    {
                        nCount++;
                    }
                }
                return nCount;
            }
        }

        private static bool IsAnyCellSelected(DataGridViewRow row)
        {
            foreach (DataGridViewCell cell in row.Cells)
            {
                if (cell.Selected)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
