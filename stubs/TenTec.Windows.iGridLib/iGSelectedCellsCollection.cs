// Stand-in for 10Tec iGrid's selected cells (see iGrid.cs), in row then column order.
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    /// <summary>
    /// Count reads the grid's own selected-cell count, while the indexer and enumeration rebuild a
    /// list on each call by scanning every row's cells.
    /// </summary>
    public class iGSelectedCellsCollection : IEnumerable<iGCell>
    {
        private readonly iGrid m_oOwner;

        internal iGSelectedCellsCollection(iGrid owner)
        {
            m_oOwner = owner;
        }

        public int Count
        {
            get { return m_oOwner.Grid.SelectedCells.Count; }
        }

        public iGCell this[int index]
        {
            get { return List()[index]; }
        }

        public IEnumerator<iGCell> GetEnumerator()
        {
            return List().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        private List<iGCell> List()
        {
            List<iGCell> cells = new List<iGCell>();
            foreach (DataGridViewRow row in m_oOwner.Grid.Rows)
            {
                foreach (DataGridViewCell cell in row.Cells)
                {
                    if (cell.Selected)
                    {
                        cells.Add(new iGCell(m_oOwner, cell));
                    }
                }
            }
            return cells;
        }
    }
}
