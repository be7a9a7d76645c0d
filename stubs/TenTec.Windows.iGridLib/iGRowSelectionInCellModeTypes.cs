// Stand-in for 10Tec iGrid's row selection in cell mode (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public enum iGRowSelectionInCellModeTypes
    {
        None,
        SingleRow,
        MultipleRows
    }
}
