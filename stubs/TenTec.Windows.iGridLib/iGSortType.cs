// Stand-in for 10Tec iGrid's sort types (see iGrid.cs): what a column's rows are sorted by.
namespace TenTec.Windows.iGridLib
{
    public enum iGSortType
    {
        ByValue,
        ByAuxValue,
        None,
        // WeltaRiaEditor.RuleBuilder.UI's condition control names these; the stand-in sorts them by the cells' values, as ByValue.
        ByText,
        Custom
    }
}
