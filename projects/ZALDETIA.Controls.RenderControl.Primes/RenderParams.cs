// The renderer's drawing settings (ZALDETIA.Controls.RenderControl.Primes), which no given file holds: the
// members TalsaVel's PDF export sets. RenderDrawing's stand-in keeps them and draws nothing.
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>How a drawing fills its windows.</summary>
    public enum WindowFillOptions
    {
        WhiteWithShading,
        ColorBothSidesDouble
    }

    public class RenderParams
    {
        /// <summary>Its one caller passes -1 for the sizes and margin, the origin, and true three times; what each sets is not shown.</summary>
        public RenderParams(float Zoom, float Width, float Height, int Margin, PointF Offset, bool FitToSize, bool AntiAlias, bool ShowDimensions)
        {
        }

        public WindowFillOptions WindowFillOption { get; set; }
        public Color WindowFillOuterColor { get; set; }
        public Color WindowFillInnerColor { get; set; }
        public Color BackgroundColor { get; set; }
        public Color LineColorInsteadOfWhite { get; set; }
    }
}
