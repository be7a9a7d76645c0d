// Members of the iGrid stand-in's column header style (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColHdrStyle
    {
        public iGContentAlignment TextAlign { get; set; }
    }
}
