// Members of the iGrid stand-in's column header style (see iGrid.cs) that WeltaRiaEditor.RuleBuilder.UI's forms set.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColHdrStyle
    {
        /// <summary>Whether the header shows the column's sort arrow.</summary>
        public iGBool SortInfoVisible { get; set; }
    }
}
