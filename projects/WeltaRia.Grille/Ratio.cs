namespace WeltaRia
{
    /// <summary>A ratio of a look.</summary>
    public class Ratio
    {
    }
}
