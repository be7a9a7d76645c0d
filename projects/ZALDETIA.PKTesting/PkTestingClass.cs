namespace ZALDETIA.PKTesting
{
    /// <summary>
    /// A PK test run's comparison settings: whether the two PK versions are compared, and the pricing
    /// tolerances the price and price mod checks apply (an absolute amount, a percentage, or a
    /// percentage range from Lo to Hi).
    /// </summary>
    public class PkTestingClass
    {
        public bool ComparePKVersions { get; set; }

        public bool UsePercentages { get; set; }

        public bool UsePercentagesRange { get; set; }

        public double PricingTolerancePriceMod { get; set; }

        public double PricingToleranceTotalPrice { get; set; }

        public double PricingTolTgtModLo { get; set; }

        public double PricingTolTgtModHi { get; set; }

        public double PricingTolTgtPriceLo { get; set; }

        public double PricingTolTgtPriceHi { get; set; }
    }
}
