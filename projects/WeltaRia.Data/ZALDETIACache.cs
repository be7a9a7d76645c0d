namespace WeltaRia.Data
{
    /// <summary>A data access's cache of objects (windows, parametrics) by integer key.</summary>
    public class ZALDETIACache : ZALDETIACacheGeneric<int, object>
    {
        public ZALDETIACache()
        {
        }

        public ZALDETIACache(ZALDETIACache other) : base(other)
        {
        }
    }
}
