// Members of the iGrid stand-in's column pattern (see iGrid.cs) that WeltaRiaEditor.Screens's stacking breakout calls.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColPattern
    {
        /// <summary>A pattern comes with its own header style, which its callers set.</summary>
        public iGColPattern()
        {
            ColHdrStyle = new iGColHdrStyle(false);
        }

        public bool AllowMoving { get; set; }
    }
}
