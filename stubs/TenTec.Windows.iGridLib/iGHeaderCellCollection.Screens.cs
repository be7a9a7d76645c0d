// Stand-in for 10Tec iGrid's header cells (see iGrid.cs): the header cell of a column, by header
// row (one row here) and column index.
namespace TenTec.Windows.iGridLib
{
    public class iGHeaderCellCollection
    {
        private readonly iGrid m_oOwner;

        internal iGHeaderCellCollection(iGrid owner)
        {
            m_oOwner = owner;
        }

        public iGCell this[int rowIndex, int colIndex]
        {
            get { return new iGCell(m_oOwner, m_oOwner.Grid.Columns[colIndex].HeaderCell); }
        }
    }
}
