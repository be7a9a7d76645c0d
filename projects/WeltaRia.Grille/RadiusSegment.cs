namespace WeltaRia
{
    /// <summary>An arc about (CenterX, CenterY), from StartAngle through EndAngle more.</summary>
    public class RadiusSegment
    {
        public float Radius { get; set; }
        public float CenterX { get; set; }
        public float CenterY { get; set; }
        public float StartAngle { get; set; }
        public float EndAngle { get; set; }

        public RadiusSegment(float Radius, float CenterX, float CenterY, float StartAngle, float EndAngle)
        {
            this.Radius = Radius;
            this.CenterX = CenterX;
            this.CenterY = CenterY;
            this.StartAngle = StartAngle;
            this.EndAngle = EndAngle;
        }
    }
}
