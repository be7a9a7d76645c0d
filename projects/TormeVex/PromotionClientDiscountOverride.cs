/*
 * Plain record of a float discount percentage keyed by promotion ID, client Guid and discount
 * Guid.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PromotionClientDiscountOverride
    {
        public int PromotionID { get; set; }
        public Guid ClientID { get; set; }
        public Guid DiscountID { get; set; }
        public float DiscountPercentage { get; set; }

    }
}
