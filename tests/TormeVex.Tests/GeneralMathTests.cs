using Xunit;

namespace TormeVex.Tests
{
    public class GeneralMathTests
    {
        [Fact]
        public void Round_Away_MovesAwayFromZero()
        {
            // WeltaRia.PKLibrary's cut stock: overall 10 in 3 pieces of 3.333 is stored as 3.375, and a
            // tongue-and-groove width of 3.703125 as 3.75.
            Assert.Equal(3.375f, GeneralMath.Round(10f / 3f, 0.0625f, GeneralMath.RoundDirection.Away));
            Assert.Equal(3.75f, GeneralMath.Round(3.703125f, 0.0625f, GeneralMath.RoundDirection.Away));
            Assert.Equal(3.25f, GeneralMath.Round(3.25f, 0.0625f, GeneralMath.RoundDirection.Away));
            Assert.Equal(-2f, GeneralMath.Round(-1.2, 1, GeneralMath.RoundDirection.Away));
        }

        [Fact]
        public void ConvertDecimalToFraction_WritesTheBomsFractionalInches()
        {
            // The PK libraries' "(Fractional Inches)" BOM instructions (1/64, nearest) and cut
            // lengths (1/16, down), and the scheduler's purchase order instruction values.
            Assert.Equal("23 63/64", GeneralMath.ConvertDecimalToFraction(23.99, 0.015625, GeneralMath.RoundDirection.Nearest));
            Assert.Equal("36", GeneralMath.ConvertDecimalToFraction(35.999, 0.015625, GeneralMath.RoundDirection.Nearest));
            Assert.Equal("10 1/4", GeneralMath.ConvertDecimalToFraction(10.30f, 0.0625f, GeneralMath.RoundDirection.Down));
            Assert.Equal("3/8", GeneralMath.ConvertDecimalToFraction(0.375));
        }

        [Fact]
        public void AnAnswerShownToTheUserReadsBackAsTheSameBackendValue()
        {
            // WeltaRia.BusinessLogic's question and dimension answers: shown with DoFrontEndConversion, typed back
            // through ParseFreeNumeric (inches at 1/8, or millimetres for a metric user).
            string inches = GeneralMath.DoFrontEndConversion(false, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, true, 0.125f, 36.5f);
            string millimetres = GeneralMath.DoFrontEndConversion(true, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Metric, true, 0.125f, 36f);

            Assert.Equal(("36 1/2", "914.4"), (inches, millimetres));
            Assert.Equal(36.5f, CommonFunctions.ParseFreeNumeric(inches, true, false, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial));
            Assert.Equal(36f, CommonFunctions.ParseFreeNumeric(millimetres, true, true, ManufacturerMeasurementTypes.Metric, ManufacturerMeasurementTypes.Imperial), 3);
        }
    }
}
