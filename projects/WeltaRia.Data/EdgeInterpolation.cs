namespace WeltaRia.Data
{
    /// <summary>What an interpolated price lookup does at the edge of its table.</summary>
    public enum EdgeInterpolation
    {
        BestPrice,
        InterpolateAndWarn,
        Interpolate,
        Extrapolate,
        KillAll,
        BestFit
    }
}
