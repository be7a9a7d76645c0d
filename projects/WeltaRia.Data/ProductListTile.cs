namespace WeltaRia.Data
{
    /// <summary>A tile of a product list.</summary>
    public class ProductListTile
    {
    }
}
