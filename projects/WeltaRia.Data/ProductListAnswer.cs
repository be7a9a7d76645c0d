/*
 * Holds one product list answer's display data, ID, backend name and the IDs of the tiles it
 * matches.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>An answer of a product list question.</summary>
    public class ProductListAnswer
    {

        /// <summary>
        /// MatchingTileIds is null until assigned, not an empty list.
        /// </summary>
        public List<int> MatchingTileIds { get; set; }

        public int DisplayOrder { get; set; }

        public string DisplayName { get; set; }

        public string HelpImage { get; set; }

        public string HelpText { get; set; }

        public string InfoLinkURL { get; set; }

        public Guid ID { get; set; }

        public string BackendName { get; set; }
    }
}
