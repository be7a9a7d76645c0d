/*
 * Indicator positions; NotDisplayed is zero, so it is the default value.
 */
namespace WeltaRia
{
    public enum CallSizeGridEgressIndicatorLocations
    {
        NotDisplayed = 0,
        LowerLeft = 1,
        LowerRight = 2
    }
}
