namespace WeltaRia.Data
{
    /// <summary>A cache of values by key.</summary>
    public class ZALDETIACacheGeneric<K, V>
    {
    }
}
