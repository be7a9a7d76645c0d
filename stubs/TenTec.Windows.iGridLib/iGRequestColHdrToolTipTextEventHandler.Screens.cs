// Stand-in for 10Tec iGrid's RequestColHdrToolTipText handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGRequestColHdrToolTipTextEventHandler(object sender, iGRequestColHdrToolTipTextEventArgs e);
}
