// Stand-in for 10Tec iGrid's column auto-width mode (see iGrid.cs): LastCol fills the grid's
// width with the last column; HeaderAndCells leaves the widths to Cols.AutoWidth, which fits
// each column to its header and cells.
namespace TenTec.Windows.iGridLib
{
    public enum iGAutoWidthColMode
    {
        None,
        LastCol,
        HeaderAndCells
    }
}
