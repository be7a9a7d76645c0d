// Stand-in for 10Tec iGrid's grid actions (see iGrid.cs): the selection actions its callers perform.
namespace TenTec.Windows.iGridLib
{
    public enum iGActions
    {
        SelectRowsSelectAll,
        SelectRowsUnselectAll,
        SelectCellsSelectAll,
        SelectCellsUnselectAll
    }
}
