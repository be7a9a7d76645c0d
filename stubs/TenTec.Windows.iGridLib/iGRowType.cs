// Stand-in for 10Tec iGrid's kind of row (see iGrid.cs): a data row or a group row the grid made.
namespace TenTec.Windows.iGridLib
{
    public enum iGRowType
    {
        Normal,
        AutoGroupRow,
        // WeltaRiaEditor.RuleBuilder.UI's condition control names a data row so.
        Data = Normal
    }
}
