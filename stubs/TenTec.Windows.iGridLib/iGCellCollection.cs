// Stand-in for 10Tec iGrid's cells (see iGrid.cs), found by row and column index.
namespace TenTec.Windows.iGridLib
{
    public partial class iGCellCollection
    {
        private readonly iGrid m_oOwner;

        internal iGCellCollection(iGrid owner)
        {
            m_oOwner = owner;
        }

        public iGCell this[int rowIndex, int colIndex]
        {
            get { return new iGCell(m_oOwner, m_oOwner.Grid.Rows[rowIndex].Cells[colIndex]); }
        }
    }
}
