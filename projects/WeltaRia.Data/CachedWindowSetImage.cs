namespace WeltaRia.Data
{
    /// <summary>A window set's images as cached.</summary>
    public class CachedWindowSetImage
    {
    }
}
