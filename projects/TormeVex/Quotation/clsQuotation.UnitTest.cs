namespace TormeVex.Quotation
{
    public partial class clsQuotation
    {
        /// <summary>The number of decimals a quotation's gross margin is rounded to; RunUnitTestTemplate's unit-test run sets it from the application's configuration.</summary>
        public static int GrossMarginRoundingPrecision { get; set; }
    }
}
