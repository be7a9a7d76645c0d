namespace TormeVex
{
    public static partial class GeneralMath
    {
        /// <summary>The value of a fraction as users write it, rounded to the tolerance in that direction.</summary>
        public static float ConvertFractionToDecimal(string fraction, float tolerance, RoundDirection direction)
        {
            return Round(ConvertFractionToDecimal(fraction), tolerance, direction);
        }
    }
}
