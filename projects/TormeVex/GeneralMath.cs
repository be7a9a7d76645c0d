using System;
using System.Globalization;

namespace TormeVex
{
    /// <summary>Arithmetic on the measurements users type.</summary>
    public static class GeneralMath
    {
        /// <summary>
        /// The value of a fraction as users write it: "1/64", "2 1/2", "2-1/2", or a plain number
        /// ("1.5"). Text that is none of these gives 0.
        /// </summary>
        public static float ConvertFractionToDecimal(string fraction)
        {
            if (string.IsNullOrEmpty(fraction))
                return 0f;
            string text = fraction.Trim();
            float whole = 0f;
            int slash = text.IndexOf('/');
            if (slash < 0)
            {
                float number;
                return float.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number) ? number : 0f;
            }
            int split = text.LastIndexOfAny(new[] { ' ', '-' }, slash);
            if (split > 0)
            {
                if (!float.TryParse(text.Substring(0, split), NumberStyles.Float, CultureInfo.InvariantCulture, out whole))
                    return 0f;
            }
            float numerator, denominator;
            string numeratorText = text.Substring(split + 1, slash - split - 1);
            if (!float.TryParse(numeratorText, NumberStyles.Float, CultureInfo.InvariantCulture, out numerator)
                || !float.TryParse(text.Substring(slash + 1), NumberStyles.Float, CultureInfo.InvariantCulture, out denominator)
                || denominator == 0f)
                return 0f;
            return whole < 0f ? whole - numerator / denominator : whole + numerator / denominator;
        }

        /// <summary>
        /// "(###)###-####" from the first ten characters of a number that includes its area code;
        /// a shorter number is kept as it is and null gives "".
        /// </summary>
        public static string FormatPhoneNumber(string PhoneNumber)
        {
            if (PhoneNumber == null)
                return "";
            if (PhoneNumber.Length < 10)
                return PhoneNumber;
            return "(" + PhoneNumber.Substring(0, 3) + ")" + PhoneNumber.Substring(3, 3) + "-" + PhoneNumber.Substring(6, 4);
        }

        /// <summary>The amount as currency text in the current culture (e.g. "$1,234.50").</summary>
        public static string FormatCurrencyValue(double Value)
        {
            return Value.ToString("C");
        }
    }
}
