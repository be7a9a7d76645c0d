namespace WeltaRia.Data
{
    /// <summary>A window set a nomenclature search found.</summary>
    public class NomenclatureSearchResult
    {

        public string WindowSetName { get; set; }

        public int WindowSetID { get; set; }

        public string Description { get; set; }

        public int BrandID { get; set; }
    }
}
