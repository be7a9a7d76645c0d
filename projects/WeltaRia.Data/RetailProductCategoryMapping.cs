namespace WeltaRia.Data
{
    /// <summary>A window set's retail product category.</summary>
    public class RetailProductCategoryMapping
    {
    }
}
