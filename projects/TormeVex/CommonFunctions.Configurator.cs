using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace TormeVex
{
    public static partial class CommonFunctions
    {
        private static readonly Regex Number = new Regex(@"^(-?(\d+(\.\d*)?|\.\d+)|(\d+[ -])?\d+/\d*[1-9]\d*)$");

        /// <summary>
        /// A number the user typed (a decimal, or a fraction such as "36 1/2"), in the display
        /// measurement type, as the backend value; throws FormatException when it is no number.
        /// </summary>
        public static float ParseFreeNumeric(string Text, bool IsMeasurement, bool ConvertMeasurementValues,
            ManufacturerMeasurementTypes DisplayMeasurementType, ManufacturerMeasurementTypes BackendMeasurementType)
        {
            float value;
            if (!TryParseNumber(Text, out value))
                throw new FormatException("'" + Text + "' is not a number.");
            if (IsMeasurement && ConvertMeasurementValues)
                value = GeneralMath.ConvertMeasurement(value, DisplayMeasurementType, BackendMeasurementType);
            return value;
        }

        internal static bool TryParseNumber(string Text, out float Value)
        {
            Value = 0f;
            string text = (Text ?? "").Trim();
            if (!Number.IsMatch(text))
                return false;
            Value = text.Contains("/") ? GeneralMath.ConvertFractionToDecimal(text)
                : float.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);
            return true;
        }
    }
}
