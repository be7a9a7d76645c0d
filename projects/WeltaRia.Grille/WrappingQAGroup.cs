namespace WeltaRia
{
    /// <summary>A wrapping question group of a window.</summary>
    public class WrappingQAGroup
    {
    }
}
