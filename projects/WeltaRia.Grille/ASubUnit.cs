namespace WeltaRia
{
    /// <summary>A unit inside a window (a sub-unit).</summary>
    public abstract class ASubUnit : AWindow
    {
    }
}
