// Stand-in for 10Tec iGrid's row pattern (see iGrid.cs): the heights new rows take.
namespace TenTec.Windows.iGridLib
{
    public partial class iGRowPattern
    {
        public int Height { get; set; }

        public int NormalCellHeight { get; set; }
    }
}
