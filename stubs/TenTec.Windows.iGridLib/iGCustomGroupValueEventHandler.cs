// Stand-in for 10Tec iGrid's CustomGroupValue handler type (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public delegate void iGCustomGroupValueEventHandler(object sender, iGCustomGroupValueEventArgs e);
}
