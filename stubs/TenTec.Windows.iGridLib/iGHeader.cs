// Stand-in for 10Tec iGrid's column header area (see iGrid.cs).
namespace TenTec.Windows.iGridLib
{
    public partial class iGHeader
    {
        public int Height { get; set; }
    }
}
