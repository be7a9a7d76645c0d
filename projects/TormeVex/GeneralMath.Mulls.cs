/*
 * Holds a float clamping helper.
 */
namespace TormeVex
{
    public static partial class GeneralMath
    {
        /// <summary>The value held within Min..Max.</summary>
        public static float BoundF(float Value, float Min, float Max)
        {
            // For example, BoundF(5, 0, 3) gives 3, while a NaN value fails both tests and comes
            // back as NaN.
            return Value < Min ? Min : (Value > Max ? Max : Value);
        }
    }
}
