/*
 * Holds one product list tile's display text, image locations, brand and the window sets it leads
 * to.
 */
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A tile of a product list.</summary>
    public class ProductListTile
    {

        /// <summary>
        /// WindowSetIds is null until assigned.
        /// </summary>
        public List<int> WindowSetIds { get; set; }

        public string ConfiguratorImagesRelativePath { get; set; }

        public int Id { get; set; }

        public int BrandId { get; set; }

        public string BackendName { get; set; }

        public string DisplayName { get; set; }

        public string ImageLocation { get; set; }

        public string Header { get; set; }

        public string Description { get; set; }

        public string InfoLinkURL { get; set; }

        public int GeneralDisplayOrder { get; set; }

        /// <summary>
        /// The general order and the list-specific order are kept apart, and both are zero until
        /// set.
        /// </summary>
        public int ListSpecificDisplayOrder { get; set; }
    }
}
