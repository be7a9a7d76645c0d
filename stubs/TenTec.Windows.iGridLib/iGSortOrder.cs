// Stand-in for 10Tec iGrid's sort orders (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGSortOrder
    {
        Ascending,
        Descending
    }
}
