using System.Drawing;

namespace WeltaRia.PKLibrary
{
    public partial class NonCS_DrawingLogic
    {
        /// <summary>
        /// How one kind of dimension line (tip to tip, overall, individual, miscellaneous, dimension
        /// detail) is drawn: whether at all, which directions, and its font and color.
        /// </summary>
        public class DimensionDrawingDetail
        {
            public bool Draw { get; set; } = true;
            public bool ShowWidth { get; set; } = true;
            public bool ShowHeight { get; set; } = true;
            public int FontSize { get; set; } = 8;
            public string FontFamily { get; set; } = "Arial";
            public Color Color { get; set; } = Color.Black;
        }
    }
}
