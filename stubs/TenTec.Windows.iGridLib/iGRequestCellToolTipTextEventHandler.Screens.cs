// Stand-in for 10Tec iGrid's RequestCellToolTipText handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGRequestCellToolTipTextEventHandler(object sender, iGRequestCellToolTipTextEventArgs e);
}
