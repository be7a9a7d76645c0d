using System;
using System.Globalization;

namespace TormeVex
{
    public static partial class GeneralMath
    {
        /// <summary>A typed number cut (not rounded) to Places decimal places; text that is no number comes back as it is.</summary>
        public static string TruncateDecmial(string Value, float Places)
        {
            decimal number;
            if (!decimal.TryParse(Value, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                return Value;
            decimal scale = (decimal)Math.Pow(10, Math.Max(0, (int)Places));
            return (Math.Truncate(number * scale) / scale).ToString(CultureInfo.InvariantCulture);
        }
    }
}
