using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Discounts
    {
        public Discounts()
        {
        }

        /// <summary>A discount from its row of the Discounts table (columns named as the properties).</summary>
        public Discounts(System.Data.DataRow row)
        {
            ModelData.Fill(this, row);
        }

        public Dictionary<int, string> TranslatedNames { get; set; } = new Dictionary<int, string>();
        public Dictionary<int, string> TranslatedDescriptions { get; set; } = new Dictionary<int, string>();

        public Guid DiscountID { get; set; }
        public string Description { get; set; }

    }
}
