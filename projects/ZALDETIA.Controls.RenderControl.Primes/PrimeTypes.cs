namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>The kinds of drawing primitive, as a DXF export tells them apart.</summary>
    public enum PrimeTypes
    {
        Arc,
        Connection_point,
        Dimension_line,
        Ellipse,
        Elliptical_Arc,
        Grid,
        Image,
        Line,
        Rectangle,
        Region,
        Text
    }
}
