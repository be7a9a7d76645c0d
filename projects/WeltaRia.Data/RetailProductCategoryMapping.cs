namespace WeltaRia.Data
{
    /// <summary>A window set's retail product category.</summary>
    public class RetailProductCategoryMapping
    {

        public int CategoryID { get; set; }

        public int TreeID { get; set; }

        public int WindowSetID { get; set; }
    }
}
