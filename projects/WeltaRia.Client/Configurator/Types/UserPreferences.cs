using WeltaRia;

namespace TormeVex
{
    /// <summary>The user's measurement preferences the configurator reads.</summary>
    public static class UserPreferences
    {
        /// <summary>The fraction, in inches, a measurement is rounded to for a fraction tolerance.</summary>
        public static float GetTolerance(MeasurementTypesFractionTolerance tolerance)
        {
            switch (tolerance)
            {
                case MeasurementTypesFractionTolerance.SixtyFourth:
                    return 1f / 64;
                case MeasurementTypesFractionTolerance.n16th:
                    return 1f / 16;
                default:
                    return 1f / 8;
            }
        }
    }
}
