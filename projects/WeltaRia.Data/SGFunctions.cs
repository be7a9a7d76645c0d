/*
 * Turns a size written as a decimal, a fraction or a whole number plus a fraction into one number
 * by adding up its space-separated parts.
 */
using System;
using System.Globalization;

namespace WeltaRia.Data
{
    /// <summary>Helpers of the stained-glass lookups.</summary>
    internal static class SGFunctions
    {
        /// <summary>A size as text ("0.25", "1/4" or "1 1/4") as a number; 0 when it is not one.</summary>
        internal static decimal GetDecimal(string text)
        {
            decimal total = 0;
            // Null or blank text gives no parts, so the result is 0; for example, "1 1/4" splits
            // into "1" and "1/4", giving 1 + 0.25 = 1.25.
            foreach (string part in (text ?? string.Empty).Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] fraction = part.Split('/');
                decimal numerator, denominator;
                // A part with a zero denominator or unreadable halves falls to the plain parse,
                // which also fails for text such as "1/0", so that part adds nothing.
                if (fraction.Length == 2 && decimal.TryParse(fraction[0], NumberStyles.Number, CultureInfo.InvariantCulture, out numerator)
                    && decimal.TryParse(fraction[1], NumberStyles.Number, CultureInfo.InvariantCulture, out denominator) && denominator != 0)
                {
                    total += numerator / denominator;
                }
                else if (decimal.TryParse(part, NumberStyles.Number, CultureInfo.InvariantCulture, out numerator))
                {
                    total += numerator;
                }
            }
            return total;
        }
    }
}
