/*
 * Holds ORDER_NOT_SET, zero, as a compile-time constant copied into callers.
 */
namespace WeltaRiaEditor
{
    public static class WrappingQAGroup
    {
        public const int ORDER_NOT_SET = 0;
    }
}
