// Stand-in for 10Tec iGrid's header cells (see iGrid.cs): the header cell of a column, by header
// row and column index: row 0's are the columns' own, the rows above are kept by the header.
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
            get { return new iGCell(m_oOwner, rowIndex == 0 ? m_oOwner.Grid.Columns[colIndex].HeaderCell : m_oOwner.Header.UpperCell(rowIndex, colIndex)); }
        }
    }
}
