/*
 * Only Unspecified (0) is declared, so it is every TouchTimePricing's default RateType.
 */
namespace TormeVex
{
    public enum TouchTimeRateType
    {
        Unspecified,

    }
}
