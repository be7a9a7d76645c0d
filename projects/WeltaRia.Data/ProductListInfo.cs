namespace WeltaRia.Data
{
    /// <summary>A product list of a brand.</summary>
    public class ProductListInfo
    {
    }
}
