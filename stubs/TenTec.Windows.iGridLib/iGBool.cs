// Stand-in for 10Tec iGrid's three-state flag of a style (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGBool
    {
        NotSet,
        True,
        False
    }
}
