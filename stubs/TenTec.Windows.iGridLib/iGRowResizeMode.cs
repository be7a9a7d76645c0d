// Stand-in for 10Tec iGrid's row resize mode (see iGrid.cs): None keeps the user from resizing rows.
namespace TenTec.Windows.iGridLib
{
    public enum iGRowResizeMode
    {
        None
    }
}
