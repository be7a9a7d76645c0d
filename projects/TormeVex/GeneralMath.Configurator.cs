using System.Globalization;

namespace TormeVex
{
    public static partial class GeneralMath
    {
        /// <summary>
        /// A backend value as the user sees it: converted to the display measurement type when
        /// ConvertMeasurementValues is set and the value is a measurement, then shown in inches as
        /// a fraction rounded to FractionTolerance (or as a decimal), in millimetres as a decimal.
        /// </summary>
        public static string DoFrontEndConversion(bool ConvertMeasurementValues, ManufacturerMeasurementTypes BackendMeasurementType,
            ManufacturerMeasurementTypes DisplayMeasurementType, bool IsMeasurement, float FractionTolerance, float Value, bool ShowFractions = true)
        {
            if (!IsMeasurement)
                return Value.ToString("0.####", CultureInfo.InvariantCulture);
            ManufacturerMeasurementTypes shownIn = BackendMeasurementType;
            if (ConvertMeasurementValues)
            {
                Value = ConvertMeasurement(Value, BackendMeasurementType, DisplayMeasurementType);
                shownIn = DisplayMeasurementType;
            }
            if (shownIn == ManufacturerMeasurementTypes.Metric || !ShowFractions)
                return Value.ToString("0.##", CultureInfo.InvariantCulture);
            return ConvertDecimalToFraction(Value, FractionTolerance, RoundDirection.Nearest);
        }

        /// <summary>
        /// Text that may hold a measurement (an answer's display name): a number is shown as the
        /// float form shows it, any other text is returned as it is.
        /// </summary>
        public static string DoFrontEndConversion(bool ConvertMeasurementValues, ManufacturerMeasurementTypes BackendMeasurementType,
            ManufacturerMeasurementTypes DisplayMeasurementType, bool IsMeasurement, float FractionTolerance, string Value)
        {
            float number;
            if (!IsMeasurement || !CommonFunctions.TryParseNumber(Value, out number))
                return Value;
            return DoFrontEndConversion(ConvertMeasurementValues, BackendMeasurementType, DisplayMeasurementType, true, FractionTolerance, number);
        }

        /// <summary>A length from one measurement type to another: inches or millimetres.</summary>
        public static float ConvertMeasurement(float Value, ManufacturerMeasurementTypes From, ManufacturerMeasurementTypes To)
        {
            bool fromMetric = From == ManufacturerMeasurementTypes.Metric;
            bool toMetric = To == ManufacturerMeasurementTypes.Metric;
            if (From == ManufacturerMeasurementTypes.Undefined || To == ManufacturerMeasurementTypes.Undefined || fromMetric == toMetric)
                return Value;
            return toMetric ? Value * 25.4f : Value / 25.4f;
        }
    }
}
