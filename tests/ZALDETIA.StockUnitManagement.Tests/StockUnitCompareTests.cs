/*
 * Tests SKUCompareResults.Compare between two configurator runs. Run builds each run: a successful
 * result with a one-byte saved configuration, the given hash code and check digit, and an empty
 * line list. Each test fills two runs, calls Compare with one option switched on, and then checks
 * the difference flags, the Summary text and the price total.
 */
using TormeVex.StockUnits;
using Xunit;

namespace ZALDETIA.StockUnitManagement.Tests
{
    public class StockUnitCompareTests
    {
        private static SKURunConfiguratorResults Run(string hashCode, int checkDigit)
        {
            return new SKURunConfiguratorResults
            {
                Success = true,
                ConversionResult = new PKConversionResult { ShortMessage = "OK" },
                MasterSKU = new StockUnit { UnitConfigurationComp = new byte[] { 1 }, UnitConfigHashCode = hashCode, UnitConfigHashCodeCheckDigit = checkDigit },
                LineSKUs = new LineItemSKUList()
            };
        }

        [Fact]
        public void UnitConfigurationDiffersWhenTheHashCodeOrItsCheckDigitDiffers()
        {
            var options = new StockUnitCompareOptions { CompareUnitConfiguration = true };
            // The hash codes differ while the check digits match, and that alone is enough to mark
            // the configuration as changed.
            var sameDigit = new SKUCompareResults { Version1 = Run("A1", 0), Version2 = Run("B2", 0) };
            sameDigit.Compare(options);
            Assert.True(sameDigit.UnitConfigDiffers);
            Assert.Contains("Changed", sameDigit.Summary);

            // Identical hash and digit leave AnyDiffer false, and the summary says "No change".
            var same = new SKUCompareResults { Version1 = Run("A1", 0), Version2 = Run("A1", 0) };
            same.Compare(options);
            Assert.False(same.AnyDiffer);
            Assert.Contains("No change", same.Summary);
        }

        /// <summary>
        /// Builds a line with a single "Base" price whose text is read as a number when totals are
        /// compared.
        /// </summary>
        private static LineItemSKU Line(int number, string price)
        {
            var prices = new TormeVex.NameValue.clsNameValueVisibleList();
            prices.Add(new TormeVex.NameValue.clsNameValueVisible("Base", price));
            return new LineItemSKU { LineNumber = number, OriginalDescription = "", StandardPrices = prices };
        }

        [Fact]
        public void StandardPricingReportsEachLinesTotalChangeAndSumsThem()
        {
            var v1 = Run("A1", 0);
            v1.LineSKUs.AddRange(new[] { Line(1, "100"), Line(2, "50") });
            var v2 = Run("A1", 0);
            v2.LineSKUs.AddRange(new[] { Line(3, "10"), Line(2, "47.5"), Line(1, "102.5") });
            var compare = new SKUCompareResults { Version1 = v1, Version2 = v2 };
            compare.Compare(new StockUnitCompareOptions { CompareStandardPricing = true });

            Assert.True(compare.StandardPricingDiffers);
            Assert.Contains("Line 1\tIncreased by 2.50", compare.Summary);
            Assert.Contains("Line 2\tDecreased by 2.50", compare.Summary);
            Assert.Contains("Line 3\tMissing", compare.Summary);
            // The totals are 160 (10 + 47.5 + 102.5) against 150 (100 + 50), so the difference is
            // 10.
            Assert.Equal(10, compare.GetTotalPriceDifference(false), 6);
        }
    }
}
