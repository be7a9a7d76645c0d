namespace WeltaRia.BusinessLogic
{
    /// <summary>A product list's selections as loaded for a session, with the parameters they were loaded from.</summary>
    public class ProductListSelections
    {
        public ProductListSelectionParameters InputParameters { get; set; }
    }
}
