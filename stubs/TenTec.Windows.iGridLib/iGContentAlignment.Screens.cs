// Stand-in for 10Tec iGrid's content alignment (see iGrid.cs): the values its callers name, each
// a DataGridViewContentAlignment of the same name.
namespace TenTec.Windows.iGridLib
{
    public enum iGContentAlignment
    {
        MiddleCenter,
        MiddleLeft,
        BottomCenter,
        MiddleRight
    }
}
