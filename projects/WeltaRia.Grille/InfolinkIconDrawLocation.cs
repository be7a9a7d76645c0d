/*
 * Two icon draw positions; BottomRight is implicitly zero, the default value.
 */
namespace WeltaRia
{
    public enum InfolinkIconDrawLocation
    {
        BottomRight,
        Side
    }
}
