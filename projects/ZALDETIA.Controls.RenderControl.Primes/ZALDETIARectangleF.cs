namespace ZALDETIA.Controls.RenderControl
{
    /// <summary>A rectangle of the drawing, in the model's units, with its origin at the bottom left.</summary>
    public class ZALDETIARectangleF
    {
        public float X { get; set; }
        public float Y { get; set; }
        public float Width { get; set; }
        public float Height { get; set; }

        public ZALDETIARectangleF(float X, float Y, float Width, float Height)
        {
            this.X = X;
            this.Y = Y;
            this.Width = Width;
            this.Height = Height;
        }

        /// <summary>The rectangle between a left, bottom, right and top edge.</summary>
        public static ZALDETIARectangleF FromLBRT(float Left, float Bottom, float Right, float Top)
        {
            return new ZALDETIARectangleF(Left, Bottom, Right - Left, Top - Bottom);
        }
    }
}
