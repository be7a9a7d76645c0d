namespace WeltaRiaEditor.ManufacturerBrands
{
    /// <summary>A manufacturer brand, as IEditorDataAccess loads, edits and deletes it.</summary>
    public class ManufacturerBrand
    {
        public int ManufactuerBrandID;
        public string Name;
        public int BrandID;
        public int LivePriceBookID;
        public int TestPriceBookID;
        public bool UseManufacturerListPricing;
        public ManufacturerBrandDiscountMarkupType DiscountMarkupType;
        public decimal DiscountMarkupValue;
    }
}
