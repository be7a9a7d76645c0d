namespace WeltaRia
{
    /// <summary>The kinds of ratio of a look.</summary>
    public enum RatioTypes
    {
    }
}
