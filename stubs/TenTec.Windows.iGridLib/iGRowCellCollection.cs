// Stand-in for 10Tec iGrid's cells of a row (see iGrid.cs), found by column key or index.
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGRowCellCollection
    {
        private readonly iGrid m_oOwner;
        private readonly DataGridViewRow m_oRow;

        internal iGRowCellCollection(iGrid owner, DataGridViewRow row)
        {
            m_oOwner = owner;
            m_oRow = row;
        }

        public iGCell this[string colKey]
        {
            get { return new iGCell(m_oOwner, m_oRow.Cells[colKey]); }
        }

        /// <summary>Index -1 is the row text cell, the row text column's.</summary>
        public iGCell this[int colIndex]
        {
            get { return new iGCell(m_oOwner, m_oRow.Cells[colIndex < 0 ? m_oOwner.RowTextCol.Index : colIndex]); }
        }
    }
}
