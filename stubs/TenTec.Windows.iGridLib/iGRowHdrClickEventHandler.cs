// Stand-in for 10Tec iGrid's RowHdrClick handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGRowHdrClickEventHandler(object sender, iGRowHdrClickEventArgs e);
}
