// Stand-in for 10Tec iGrid's cell (see iGrid.cs).
using System.Windows.Forms;

namespace TenTec.Windows.iGridLib
{
    public partial class iGCell
    {
        private readonly iGrid m_oOwner;
        private readonly DataGridViewCell m_oCell;

        internal iGCell(iGrid owner, DataGridViewCell cell)
        {
            m_oOwner = owner;
            m_oCell = cell;
        }

        /// <summary>The key of the cell's column.</summary>
        public string ColKey
        {
            get { return m_oCell.OwningColumn.Name; }
        }

        /// <summary>Setting it from code raises no AfterCommitEdit.</summary>
        public object Value
        {
            get { return m_oCell.Value; }
            set { m_oOwner.SetCellValue(m_oCell, value); }
        }
    }
}
