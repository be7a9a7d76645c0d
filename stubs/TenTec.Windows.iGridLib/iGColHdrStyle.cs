// Stand-in for 10Tec iGrid's column header style (see iGrid.cs); the callers set none of its
// members, so the headers keep the grid's look.
namespace TenTec.Windows.iGridLib
{
    public partial class iGColHdrStyle
    {
        /// <summary>The designer passes a flag here; the stand-in makes no use of it.</summary>
        public iGColHdrStyle(bool flag)
        {
        }
    }
}
