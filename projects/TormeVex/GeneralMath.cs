using System;
using System.Globalization;

namespace TormeVex
{
    /// <summary>Arithmetic on the measurements users type.</summary>
    public static class GeneralMath
    {
        /// <summary>
        /// Which way Round moves a value that is not a whole multiple of its tolerance: Nearest
        /// (halves away from zero), Up or Down; the other names the PK libraries use round to the
        /// nearest, save those that say up or down.
        /// </summary>
        public enum RoundDirection
        {
            Nearest,
            Up,
            Down,
            AlwaysUp,
            API,
            Auto,
            Away_From_Zero,
            AwayFromZero,
            CDIR_Nearest,
            Ceilings,
            Closest,
            eNearest,
            eRoundUp,
            Floor,
            NearestFraction,
            NearestOrPlusInfinity,
            NearestValue,
            NearestWhole,
            None,
            Normal,
            PlusInfinity,
            Round_Up,
            RoundDown,
            Rounded,
            roundNearest,
            RoundUp,
            RoundUpReal,
            SpecifiedDigits,
            ToHigherValue,
            ToNearest,
            ToNearestValue,
            Towards_Nearest,
            Towards_Positive,
            truncate_if_decimal_LE_Fuzz,
            UpNearest,
            UpOrClosest,
            vsaRound,
            WithinFivePercent
        }

        /// <summary>The value rounded to a multiple of tolerance (a tolerance of 0 or less rounds to a whole number).</summary>
        public static double Round(double value, double tolerance = 1, RoundDirection direction = RoundDirection.Nearest)
        {
            if (tolerance <= 0)
                tolerance = 1;
            double steps = value / tolerance;
            double rounded;
            switch (Towards(direction))
            {
                case 1:
                    rounded = Math.Ceiling(steps);
                    break;
                case -1:
                    rounded = Math.Floor(steps);
                    break;
                default:
                    rounded = Math.Round(steps, MidpointRounding.AwayFromZero);
                    break;
            }
            return rounded * tolerance;
        }

        /// <summary>1 for the directions that round up, -1 for those that round down, 0 for nearest.</summary>
        private static int Towards(RoundDirection direction)
        {
            string name = direction.ToString().ToLowerInvariant();
            if (name.Contains("nearest") || name.Contains("closest"))
                return 0;
            if (name.Contains("up") || name.Contains("ceiling") || name.Contains("higher") || name.Contains("plusinfinity") || name.Contains("positive"))
                return 1;
            if (name.Contains("down") || name.Contains("floor") || name.Contains("truncate"))
                return -1;
            return 0;
        }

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
    }
}
