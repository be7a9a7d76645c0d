// Stand-in for 10Tec iGrid's kind of cell (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGCellType
    {
        Text,
        Check,
        NotSet
    }
}
