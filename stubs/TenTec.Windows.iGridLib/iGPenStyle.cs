// Stand-in for 10Tec iGrid's pen of a grid line (see iGrid.cs): its colour, width and dashes.
using System.Drawing;
using System.Drawing.Drawing2D;

namespace TenTec.Windows.iGridLib
{
    public class iGPenStyle
    {
        public iGPenStyle(Color color, int width, DashStyle dashStyle)
        {
            Color = color;
            Width = width;
            DashStyle = dashStyle;
        }

        public Color Color { get; private set; }

        public int Width { get; set; }

        public DashStyle DashStyle { get; private set; }
    }
}
