// Stand-in for 10Tec iGrid's sort direction of a column (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGSortOrder
    {
        Ascending,
        Descending
    }
}
