/*
 * Checks OverrideDimensionText, which rounds numbers in dimension text to sixteenths and returns
 * an empty string for a zero result or text with no number.
 */
using Xunit;

namespace TalsaVel.Tests
{
    public class AlveVioExportCADHelperTests
    {
        [Fact]
        public void OverrideDimensionText_WritesDimensionsAsSixteenthFractions()
        {
            Assert.Equal("32 1/2", AlveVioExportCADHelper.OverrideDimensionText("32.5"));
            // 0.3 × 16 = 4.8, rounded to 5, gives "5/16".
            Assert.Equal("5/16", AlveVioExportCADHelper.OverrideDimensionText("0.3"));
            Assert.Equal("RO - 36", AlveVioExportCADHelper.OverrideDimensionText("RO - 36.03"));
            Assert.Equal("Frame Radius = 12 1/16", AlveVioExportCADHelper.OverrideDimensionText("Frame Radius = 12.0625"));
            Assert.Equal(string.Empty, AlveVioExportCADHelper.OverrideDimensionText("0.01"));
            Assert.Equal(string.Empty, AlveVioExportCADHelper.OverrideDimensionText("Width"));
        }
    }
}
