// Members of the iGrid stand-in's cells (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question assignment calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGCellCollection
    {
        /// <summary>The cell of the row in the column of the key.</summary>
        public iGCell this[int rowIndex, string colKey]
        {
            get { return new iGCell(m_oOwner, m_oOwner.Grid.Rows[rowIndex].Cells[colKey]); }
        }
    }
}
