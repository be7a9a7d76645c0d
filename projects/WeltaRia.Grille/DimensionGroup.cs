namespace WeltaRia
{
    /// <summary>A window's dimension group.</summary>
    public class DimensionGroup
    {
    }
}
