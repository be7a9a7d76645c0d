namespace WeltaRia.LineItemOptions
{
    /// <summary>The rectangle of one glass pane.</summary>
    public class GlassData
    {
        public int GlassNumber { get; set; }
        public double StartX { get; set; }
        public double StartY { get; set; }
        public double EndX { get; set; }
        public double EndY { get; set; }

        /// <summary>Whether the point (a grille bar's midpoint) lies inside the pane, edges included.</summary>
        public bool ContainsGrille(double x, double y)
        {
            return x >= StartX && x <= EndX && y >= StartY && y <= EndY;
        }
    }
}
