namespace WeltaRia.Data
{
    /// <summary>A cache of values by key that keeps the most recently used.</summary>
    public class LRUCache<T>
    {
    }
}
