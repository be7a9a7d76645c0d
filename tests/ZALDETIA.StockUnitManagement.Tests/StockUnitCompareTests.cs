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
            var sameDigit = new SKUCompareResults { Version1 = Run("A1", 0), Version2 = Run("B2", 0) };
            sameDigit.Compare(options);
            Assert.True(sameDigit.UnitConfigDiffers);
            Assert.Contains("Changed", sameDigit.Summary);

            var same = new SKUCompareResults { Version1 = Run("A1", 0), Version2 = Run("A1", 0) };
            same.Compare(options);
            Assert.False(same.AnyDiffer);
            Assert.Contains("No change", same.Summary);
        }
    }
}
