/*
 * Turns a length the user typed into inches with one regular expression: optional feet marked by
 * an apostrophe, optional whole or decimal inches, an optional fraction and an optional trailing
 * inch mark. Each part that matched adds to the total, and feet count twelve inches each.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace TormeVex
{
    /// <summary>Reads a length typed by the user.</summary>
    public class NumberParser
    {
        /// <summary>
        /// The lookahead keeps the whole-inch group from taking a fraction's numerator, so "3/4"
        /// fills only num and den.
        /// </summary>
        private static readonly Regex Length = new Regex(
            @"^\s*(?:(?<feet>\d+(?:\.\d+)?)\s*'\s*-?\s*)?(?:(?<whole>\d+(?:\.\d+)?)(?![\d/])(?:\s+|\s*-\s*)?)?(?:(?<num>\d+)\s*/\s*(?<den>\d+))?\s*""?\s*$");

        /// <summary>
        /// Inches from "12", "12.5", "12 1/2", "12-1/2", "3/4", "2'" or "2' 6 1/2""; throws
        /// FormatException for anything else.
        /// </summary>
        public float ParseToInches(string value)
        {
            Match match = value == null ? Match.Empty : Length.Match(value);
            // Every part of the pattern is optional, so an empty or blank string still matches; a
            // match with no number is rejected as well.
            if (!match.Success || (!match.Groups["feet"].Success && !match.Groups["whole"].Success && !match.Groups["num"].Success))
                throw new FormatException("Not a length: " + value);
            double inches = 0;
            if (match.Groups["feet"].Success)
                inches += 12 * double.Parse(match.Groups["feet"].Value, CultureInfo.InvariantCulture);
            if (match.Groups["whole"].Success)
                inches += double.Parse(match.Groups["whole"].Value, CultureInfo.InvariantCulture);
            if (match.Groups["num"].Success)
            {
                // Example: for "2' 6 1/2" the result is 24 + 6 + 0.5 = 30.5. A zero denominator is
                // a format error here instead of becoming infinity in the double division.
                int denominator = int.Parse(match.Groups["den"].Value);
                if (denominator == 0)
                    throw new FormatException("Not a length: " + value);
                inches += double.Parse(match.Groups["num"].Value) / denominator;
            }
            // The sum stays a double until here and is narrowed to float only on return.
            return (float)inches;
        }
    }
}
