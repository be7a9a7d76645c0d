// Members of the iGrid stand-in's column pattern (see iGrid.cs) that WeltaRiaEditor.Screens's entry door question
// assignment and nomenclature mapping report set.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColPattern
    {
        /// <summary>Whether the user may resize the column (a look setting the stand-in keeps).</summary>
        public bool AllowSizing { get; set; }
    }
}
