namespace TormeVex.PKConformanceRules
{
    /// <summary>The PK environment a rule runs against: its database and its images folder.</summary>
    public partial class PKEnvironment
    {
        public string ParadigmPlusConnectionString { get; set; }
        public string PKImagesPath { get; set; }
        public TormeVex.Brands.BrandList Brands { get; set; }
    }
}
