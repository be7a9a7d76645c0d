namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The setting the unit-test run (RunUnitTestTemplate) hands to the quotation.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The number of decimals a quotation's gross margin is rounded to.</summary>
        public int GrossMarginRoundingPrecision { get; private set; }
    }
}
