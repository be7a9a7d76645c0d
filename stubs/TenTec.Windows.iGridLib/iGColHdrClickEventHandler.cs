// Stand-in for 10Tec iGrid's ColHdrClick handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGColHdrClickEventHandler(object sender, iGColHdrClickEventArgs e);
}
