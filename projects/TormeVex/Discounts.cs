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

        public Dictionary<string, string> TranslatedNames { get; set; } = new Dictionary<string, string>();
        public Dictionary<string, string> TranslatedDescriptions { get; set; } = new Dictionary<string, string>();

        public Guid DiscountID { get; set; }

    }
}
