// Stand-in for 10Tec iGrid's cells of a column (see iGrid.cs), found by row index.
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public class iGColCellCollection : IEnumerable<iGCell>
    {
        private readonly iGrid m_oOwner;
        private readonly DataGridViewColumn m_oColumn;

        internal iGColCellCollection(iGrid owner, DataGridViewColumn column)
        {
            m_oOwner = owner;
            m_oColumn = column;
        }

        public iGCell this[int rowIndex]
        {
            get { return new iGCell(m_oOwner, m_oOwner.Grid.Rows[rowIndex].Cells[m_oColumn.Index]); }
        }

        public IEnumerator<iGCell> GetEnumerator()
        {
            for (int i = 0; i < m_oOwner.Grid.Rows.Count; i++)
            {
                yield return this[i];
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
