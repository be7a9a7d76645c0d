/*
 * Holds a product list's display data, its brand, its backend name, its image path and how its
 * tiles merge.
 */
namespace WeltaRia.Data
{
    /// <summary>A product list of a brand.</summary>
    public class ProductListInfo
    {

        public string Description { get; set; }

        public string DisplayName { get; set; }

        public string GroupName { get; set; }

        public string ImageLocation { get; set; }

        public int ID { get; set; }

        public int BrandId { get; set; }

        public string BackendName { get; set; }

        /// <summary>
        /// TileMergeMethod holds the enum's zero value until it is set.
        /// </summary>
        public ProductListTileMergeMethods TileMergeMethod { get; set; }

        public string ConfiguratorImagesRelativePath { get; set; }

        public int DisplayOrder { get; set; }
    }
}
