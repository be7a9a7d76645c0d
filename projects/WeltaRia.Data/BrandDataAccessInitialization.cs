/*
 * Carries what a brand's data access is opened with: brand and PK version, the PK data method,
 * working, PK, PK database and configurator image paths, two database strings, preferences,
 * client, the quote, and its discounts, promotions, applied promotions and warranties. Every
 * member is a plain settable property, so nothing is checked or defaulted here.
 */
using TormeVex;

namespace WeltaRia.Data
{
    /// <summary>What a brand's data access is opened with.</summary>
    public class BrandDataAccessInitialization
    {

        public int BrandID { get; set; }

        public string WorkingPath { get; set; }

        public string PPDatabaseString { get; set; }

        public TormeVex.Preferences.clsPreferencesList Preferences { get; set; }

        public string CPDatabaseString { get; set; }

        public ClientInfo Client { get; set; }

        public PKDataMethods PKDataMethod { get; set; }

        public int PKVersion { get; set; }

        public TormeVex.Quotation.clsQuotation Quote { get; set; }

        public DiscountInfoList Discounts { get; set; }

        public PromotionList Promotions { get; set; }

        public AppliedPromotionList AppliedPromotions { get; set; }

        public WarrantyList Warranties { get; set; }

        public string PKPath { get; set; }

        public string PKMDBPath { get; set; }

        public string ConfiguratorImagesPath { get; set; }
    }
}
