using System;

namespace WeltaRia
{
    /// <summary>
    /// The base of every PK library class in a PK library DLL; the class factory caches the classes
    /// that derive from it directly. Like every PK script object it reads the library object's
    /// data access, settings and property bag.
    /// </summary>
    public abstract class AVSAPKLibrary : AVSAObject
    {
        /// <summary>
        /// The value rounded to a multiple of tolerance (a tolerance of 0 or less rounds to a whole
        /// number): up or down when the direction says so, away from zero for Away and Away_From_Zero
        /// (WeltaRia.PKLibrary's rounded cut lengths: "30.3 becomes 31"), else to the nearest, halves away from zero.
        /// </summary>
        public static double Round(double Value, double Tolerance, RoundingDirections Direction)
        {
            if (Tolerance <= 0)
                Tolerance = 1;
            double steps = Value / Tolerance;
            // A value within five decimals of a multiple is on it (a price held in a single sits a hair off).
            if (TormeVex.GeneralMath.EqualWithinFiveDecimals(Math.Round(steps) * Tolerance, Value))
                steps = Math.Round(steps);
            string name = Direction.ToString().ToLowerInvariant();
            double rounded;
            if (name == "up" || name == "roundup" || name == "ralwaysup" || name == "kup" || (name.StartsWith("away") && steps > 0))
                rounded = Math.Ceiling(steps);
            else if (name == "down" || name.StartsWith("away"))
                rounded = Math.Floor(steps);
            else if (name == "norounding")
                return Value;
            else
                rounded = Math.Round(steps, MidpointRounding.AwayFromZero);
            return rounded * Tolerance;
        }

        /// <summary>The value rounded to the nearest multiple of tolerance.</summary>
        public static double Round(double Value, double Tolerance)
        {
            return Round(Value, Tolerance, RoundingDirections.Nearest);
        }

        /// <summary>The value to that many decimals (as Math.Round, which a PK class's Round hides).</summary>
        public static double Round(double Value, int Decimals = 0)
        {
            return Math.Round(Value, Decimals);
        }

        public static decimal Round(decimal Value, int Decimals = 0)
        {
            return Math.Round(Value, Decimals);
        }
    }
}
