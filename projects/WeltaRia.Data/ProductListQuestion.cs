namespace WeltaRia.Data
{
    /// <summary>A question of a product list.</summary>
    public class ProductListQuestion
    {
    }
}
