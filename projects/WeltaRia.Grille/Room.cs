/*
 * The standard room: ARoom plus its pricing version, quote, available discounts, promotions and
 * warranties, markup date and a comment field, all plain settable properties.
 */
using System;
using TormeVex;

namespace WeltaRia
{
    /// <summary>The standard room.</summary>
    public class Room : ARoom
    {

        public PricingVersions PricingVersion { get; set; }

        public TormeVex.Quotation.clsQuotation Quote { get; set; }

        public DiscountInfoList AvailableDiscountInfos { get; set; }

        public PromotionList AvailablePromotions { get; set; }

        public WarrantyList WarrantiesAvailable { get; set; }

        public DateTime MarkupDate { get; set; }

        public string CommentRoomField { get; set; }
    }
}
