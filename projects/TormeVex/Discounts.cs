using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class Discounts
    {
        public Dictionary<string, string> TranslatedNames { get; set; } = new Dictionary<string, string>();
        public Dictionary<string, string> TranslatedDescriptions { get; set; } = new Dictionary<string, string>();

        public Guid DiscountID { get; set; }

    }
}
