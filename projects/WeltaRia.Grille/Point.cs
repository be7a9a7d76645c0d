namespace WeltaRia
{
    /// <summary>A point of the drawing model, in the model's single-precision units.</summary>
    public class Point
    {
        public float X { get; set; }
        public float Y { get; set; }

        public Point()
        {
        }

        public Point(float X, float Y)
        {
            this.X = X;
            this.Y = Y;
        }
    }
}
