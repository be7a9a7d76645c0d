using System;
using System.Globalization;

namespace TormeVex
{
    /// <summary>Arithmetic on the measurements users type.</summary>
    public static partial class GeneralMath
    {
        /// <summary>
        /// Which way Round moves a value that is not a whole multiple of its tolerance: Nearest
        /// (halves away from zero), Up or Down; the other names the PK libraries use round to the
        /// nearest, save those that say up or down, and Away, which moves away from zero (the bill of materials' cut
        /// stock: "3 pieces of 3.333, stored as 3.375"). As a number, 1 is down and 2 up, as Pricing_RH_2021's
        /// rounding samples pair them (the PK classes' bare Round reads the number).
        /// </summary>
        public enum RoundDirection
        {
            Nearest,
            Down,
            Up,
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
            WithinFivePercent,
            Away,
            HalfUp,
            High,
            roundHalfUp
    }

        /// <summary>The value rounded to a multiple of tolerance (a tolerance of 0 or less rounds to a whole number).</summary>
        public static double Round(double value, double tolerance = 1, RoundDirection direction = RoundDirection.Nearest)
        {
            if (tolerance <= 0)
                tolerance = 1;
            double steps = value / tolerance;
            // A value within five decimals of a multiple is on it (a price or size held in a single sits a hair off).
            if (EqualWithinFiveDecimals(Math.Round(steps) * tolerance, value))
                steps = Math.Round(steps);
            double rounded;
            switch (direction == RoundDirection.Away ? (steps < 0 ? -1 : 1) : Towards(direction))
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

        /// <summary>Round with the direction as the PK libraries number it: 0 nearest, 1 down, 2 up.</summary>
        public static double Round(double value, double tolerance, int direction)
        {
            return Round(value, tolerance, direction == 1 ? RoundDirection.Down : direction == 2 ? RoundDirection.Up : RoundDirection.Nearest);
        }

        /// <summary>Round for single values, as the libraries that hold sizes in singles call it.</summary>
        public static float Round(float value, float tolerance, RoundDirection direction)
        {
            return (float)Round((double)value, tolerance, direction);
        }

        /// <summary>1 for the directions that round up, -1 for those that round down, 0 for nearest.</summary>
        private static int Towards(RoundDirection direction)
        {
            string name = direction.ToString().ToLowerInvariant();
            if (name.Contains("nearest") || name.Contains("closest") || name.Contains("halfup"))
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

        /// <summary>
        /// A value as users write it: rounded to a multiple of tolerance (1/64 by default), then the
        /// whole number and the reduced fraction ("36 1/2", "1/4", "36"; "-2 1/2" below zero).
        /// </summary>
        public static string ConvertDecimalToFraction(double value, double tolerance = 0.015625, RoundDirection direction = RoundDirection.Nearest)
        {
            if (tolerance <= 0)
                tolerance = 0.015625;
            double rounded = Round(value, tolerance, direction);
            bool negative = rounded < 0;
            double magnitude = Math.Abs(rounded);
            long whole = (long)Math.Floor(magnitude + 1e-9);
            double rest = magnitude - whole;
            // The fraction in the smallest power-of-two denominator the tolerance allows.
            long denominator = 1;
            while (denominator < 1024 && Math.Abs(rest * denominator - Math.Round(rest * denominator)) > 1e-6)
                denominator *= 2;
            long numerator = (long)Math.Round(rest * denominator);
            if (numerator == denominator)
            {
                whole++;
                numerator = 0;
            }
            string text;
            if (numerator == 0)
                text = whole.ToString(CultureInfo.InvariantCulture);
            else if (whole == 0)
                text = numerator + "/" + denominator;
            else
                text = whole + " " + numerator + "/" + denominator;
            return negative && (whole != 0 || numerator != 0) ? "-" + text : text;
        }

        /// <summary>True when the two values differ by less than the tolerance.</summary>
        public static bool EqualWithinTolerance(double value1, double value2, double tolerance)
        {
            return Math.Abs(value1 - value2) < tolerance;
        }

        /// <summary>True when the two values agree to five decimals.</summary>
        public static bool EqualWithinFiveDecimals(double value1, double value2)
        {
            return EqualWithinTolerance(value1, value2, 0.00001);
        }

        /// <summary>True when value1 is greater than value2 or agrees with it to five decimals.</summary>
        public static bool GreaterThanOrEqualWithinFiveDecimals(double value1, double value2)
        {
            return value1 > value2 || EqualWithinFiveDecimals(value1, value2);
        }

        /// <summary>True when the ranges start1..end1 and start2..end2 share more than a point.</summary>
        public static bool RangesOverlap(double start1, double end1, double start2, double end2)
        {
            return RangesOverlap(start1, end1, start2, end2, 0);
        }

        /// <summary>True when the ranges share more than tolerance.</summary>
        public static bool RangesOverlap(double start1, double end1, double start2, double end2, double tolerance)
        {
            return Math.Min(start1, end1) + tolerance < Math.Max(start2, end2) && Math.Min(start2, end2) + tolerance < Math.Max(start1, end1);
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
