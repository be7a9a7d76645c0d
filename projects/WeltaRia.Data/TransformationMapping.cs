namespace WeltaRia.Data
{
    /// <summary>A mapping of one window set to another.</summary>
    public class TransformationMapping
    {
    }
}
