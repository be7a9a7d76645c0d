// Stand-in for 10Tec iGrid's CellClick handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGCellClickEventHandler(object sender, iGCellClickEventArgs e);
}
