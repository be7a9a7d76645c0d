// Stand-in for 10Tec iGrid's border style (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGBorderStyle
    {
        None,
        Flat
    }
}
