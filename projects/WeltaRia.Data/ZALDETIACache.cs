namespace WeltaRia.Data
{
    /// <summary>A cache of objects by integer key.</summary>
    public class ZALDETIACache
    {
    }
}
