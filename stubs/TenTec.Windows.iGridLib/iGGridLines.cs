// Stand-in for 10Tec iGrid's grid lines (see iGrid.cs); the stand-in draws the grid's own lines.
namespace TenTec.Windows.iGridLib
{
    public class iGGridLines
    {
        public iGPenStyle GroupRows { get; set; }

        public iGPenStyle Horizontal { get; set; }

        public iGPenStyle HorizontalExtended { get; set; }

        public iGPenStyle HorizontalLastRow { get; set; }

        public iGPenStyle Vertical { get; set; }

        public iGPenStyle VerticalLastCol { get; set; }
    }
}
