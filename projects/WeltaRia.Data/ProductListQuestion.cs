/*
 * Holds one product list question's display data, ID and backend name, with its answers.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>A question of a product list.</summary>
    public class ProductListQuestion
    {

        /// <summary>
        /// Answers is null until assigned, not an empty list.
        /// </summary>
        public List<ProductListAnswer> Answers { get; set; }

        public int DisplayOrder { get; set; }

        public string DisplayName { get; set; }

        public string HelpText { get; set; }

        public string InfoLinkURL { get; set; }

        public Guid ID { get; set; }

        public string BackendName { get; set; }
    }
}
