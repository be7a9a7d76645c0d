namespace TormeVex.NameValue
{
    /// <summary>The price mod helpers ModGroup calls.</summary>
    public static class Pricing
    {
        /// <summary>The name of the discount made for a group that had none, e.g. "Custom Discount (Trim)".</summary>
        public static string ModNameCustom(string Grouper)
        {
            return string.IsNullOrEmpty(Grouper) ? "Custom Discount" : "Custom Discount (" + Grouper + ")";
        }

        /// <summary>
        /// The first overridden discount that belongs to no group (it overrides the whole price),
        /// or null. Discounts ModGroup overrides keep their group and are not returned.
        /// </summary>
        public static clsNameValueVisible FindOverriddenDiscount(clsNameValueVisibleList Discounts)
        {
            foreach (clsNameValueVisible discount in Discounts)
            {
                if (discount.Override && string.IsNullOrEmpty(discount.Grouper))
                {
                    return discount;
                }
            }
            return null;
        }
    }
}
