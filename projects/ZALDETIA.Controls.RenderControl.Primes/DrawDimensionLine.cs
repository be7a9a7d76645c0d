/*
 * Holds a dimension between two points, with its offset, text and font settings. The constructor
 * sets every field, and the covered area comes from the two points alone. The class's other parts
 * read these same fields for the DXF entity and for the binary copy, which writes them in a fixed
 * order.
 */
using System;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A dimension from (X1,Y1) to (X2,Y2): its text in the given font, size and color, laid out by
    /// its orientation, with or without its extension lines.
    /// </summary>
    [Serializable]
    public partial class DrawDimensionLine : ADrawItems
    {
        public float X1;
        public float Y1;
        public float X2;
        public float Y2;
        public float Offset;
        public string DimensionText;
        public float Size;
        public Color FontColor;
        public string FontName;
        public int FontStyle;
        public DimensionOrientation Orientation;
        public bool ShowLines;

        /// <summary>
        /// ShowLines may be left out, and then it defaults to true.
        /// </summary>
        public DrawDimensionLine(float X1, float Y1, float X2, float Y2, float Offset, string DimensionText, float Size, Color FontColor, string FontName, int FontStyle, DimensionOrientation Orientation, bool ShowLines = true)
        {
            this.X1 = X1;
            this.Y1 = Y1;
            this.X2 = X2;
            this.Y2 = Y2;
            this.Offset = Offset;
            this.DimensionText = DimensionText;
            this.Size = Size;
            this.FontColor = FontColor;
            this.FontName = FontName;
            this.FontStyle = FontStyle;
            this.Orientation = Orientation;
            this.ShowLines = ShowLines;
        }

        public override RectangleF GetThisPrimeBounds()
        {
            // Min and Max order the ends, so (5,2)-(1,7) gives left 1, top 2, right 5 and bottom
            // 7.
            return RectangleF.FromLTRB(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Max(X1, X2), Math.Max(Y1, Y2));
        }
    }
}
