namespace TormeVex
{
    public static partial class CommonFunctions
    {
        /// <summary>
        /// A number the user typed, as ParseFreeNumeric reads it; false, with Value 0, when the
        /// text is no number.
        /// </summary>
        public static bool TryParseFreeNumeric(out float Value, string Text, bool IsMeasurement, bool ConvertMeasurementValues,
            ManufacturerMeasurementTypes DisplayMeasurementType, ManufacturerMeasurementTypes BackendMeasurementType)
        {
            if (!TryParseNumber(Text, out Value))
                return false;
            if (IsMeasurement && ConvertMeasurementValues)
                Value = GeneralMath.ConvertMeasurement(Value, DisplayMeasurementType, BackendMeasurementType);
            return true;
        }
    }
}
