namespace WeltaRia
{
    public partial class Point
    {
        /// <summary>A point at the same place.</summary>
        public Point CloneMe()
        {
            return new Point(X, Y);
        }
    }
}
