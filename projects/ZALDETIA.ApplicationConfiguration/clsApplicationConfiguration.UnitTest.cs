namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The setting 036's unit-test run hands to the quotation.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The number of decimals a quotation's gross margin is rounded to.</summary>
        public int GrossMarginRoundingPrecision { get; private set; }
    }
}
