namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class DrawDimensionLine
    {
        /// <summary>A line whose ends, text and look the caller sets field by field.</summary>
        public DrawDimensionLine()
        {
        }
    }
}
