namespace TormeVex.PKConformanceRules
{
    public partial class PKEnvironment
    {
        /// <summary>The brand the editor's conformance run is against (null: all brands).</summary>
        public TormeVex.Brands.Brand CurrentBrand { get; set; }
    }
}
